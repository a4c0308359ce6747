Imports System.DirectoryServices

''' <summary>
''' Directory access shared by ADT, Users, Computers, Groups and Containers. Objects are addressed
''' by their Guid string or by an LDAP path; the domain root is the default entry.
''' </summary>
Public Class AD

    ''' <summary>
    ''' Returns the domain root.
    ''' </summary>
    Public Shared Function GetDirectoryEntry() As DirectoryEntry
        Return New DirectoryEntry()
    End Function

    Public Shared Function GetDirectoryEntry(Path As String) As DirectoryEntry
        Return New DirectoryEntry(Path)
    End Function

    ''' <summary>
    ''' Nothing when the result has no such property, the value itself when it has one, and a
    ''' List(Of String) when it has several.
    ''' </summary>
    Public Shared Function GetProperty(Result As SearchResult, Name As String) As Object
        Return GetProperty(Result.Properties(Name))
    End Function

    ''' <summary>
    ''' Reads the property from the directory first, so constructed ones such as canonicalName
    ''' come back too.
    ''' </summary>
    Public Shared Function GetProperty(Entry As DirectoryEntry, Name As String) As Object
        Entry.RefreshCache(New String() {Name})
        Return GetProperty(Entry.Properties(Name))
    End Function

    Private Shared Function GetProperty(Values As IEnumerable) As Object
        Dim found As List(Of Object) = Values.Cast(Of Object).ToList
        Select Case found.Count
            Case 0
                Return Nothing
            Case 1
                Return found(0)
            Case Else
                Return found.Select(Function(value) CStr(value)).ToList
        End Select
    End Function

    Public Shared Function ConvertGuidToPath(Guid As String) As String
        Return "LDAP://<GUID=" & Guid & ">"
    End Function

    Public Shared Function ConvertPathToGuid(Path As String) As String
        Return GetDirectoryEntry(Path).Guid.ToString
    End Function

    ''' <summary>
    ''' Adds CN=Name of class objectCategory under the container at Path and returns its Guid.
    ''' </summary>
    Public Shared Function CreateObject(Path As String, Name As String, objectCategory As String) As String
        Dim newObject As DirectoryEntry = GetDirectoryEntry(Path).Children.Add("CN=" & Name, objectCategory)
        newObject.CommitChanges()
        Return newObject.Guid.ToString
    End Function

    ''' <summary>
    ''' Removes the object and everything it holds.
    ''' </summary>
    Public Shared Sub Delete(Guid As String)
        GetDirectoryEntry(ConvertGuidToPath(Guid)).DeleteTree()
    End Sub

    ''' <summary>
    ''' Writes one attribute. Nothing or an empty string clears it; an array writes all its values.
    ''' </summary>
    Public Shared Sub InvokeSet(Guid As String, Name As String, Value As Object)
        Dim entry As DirectoryEntry = GetDirectoryEntry(ConvertGuidToPath(Guid))
        If IsNothing(Value) OrElse Value.Equals(String.Empty) Then
            entry.Properties(Name).Clear()
        Else
            entry.Properties(Name).Value = Value
        End If
        entry.CommitChanges()
    End Sub

    ''' <summary>
    ''' Replaces all values of one attribute with the list; an empty list clears it.
    ''' </summary>
    Public Shared Sub InvokeSetListString(Guid As String, Name As String, Value As List(Of String))
        InvokeSet(Guid, Name, If(IsNothing(Value), Nothing, Value.ToArray))
    End Sub

    ''' <summary>
    ''' Writes a binary attribute; Nothing clears it.
    ''' </summary>
    Public Shared Sub InvokeSetBytes(Guid As String, Name As String, Value As Byte())
        InvokeSet(Guid, Name, Value)
    End Sub

    ''' <summary>
    ''' Calls an ADSI method of the object, such as SetPassword.
    ''' </summary>
    Public Shared Sub Invoke(Guid As String, MethodName As String, Value As Object)
        GetDirectoryEntry(ConvertGuidToPath(Guid)).Invoke(MethodName, Value)
    End Sub

    Public Shared Function IsExists(Name As String, ObjectCategory As String, PropertyName As String) As Boolean
        Dim searcher As New DirectorySearcher(GetDirectoryEntry())
        searcher.Filter = "(&(objectCategory=" & ObjectCategory & ")(" & PropertyName & "=" & Name & "))"
        Return searcher.FindAll().Count > 0
    End Function

    ''' <summary>
    ''' The path of the object of that category named Name, or String.Empty.
    ''' </summary>
    Public Shared Function FindObject(Name As String, objectCategory As String) As String
        Dim searcher As New DirectorySearcher(GetDirectoryEntry())
        searcher.Filter = "(&(objectCategory=" & objectCategory & ")(name=" & Name & "))"
        Dim found As SearchResult = searcher.FindOne()
        If IsNothing(found) Then Return String.Empty
        Return found.Path
    End Function

    ''' <summary>
    ''' The name of the object at Path, which may be a plain distinguished name such as a manager's.
    ''' </summary>
    Public Shared Function GetManageName(Path As String) As String
        If Not Path.StartsWith("LDAP://") Then Path = "LDAP://" & Path
        Return CStr(GetProperty(GetDirectoryEntry(Path), "name"))
    End Function

    ''' <summary>
    ''' The directory computes primaryGroupToken, so it cannot be searched for: each group's token
    ''' is read and compared instead.
    ''' </summary>
    Public Shared Function GetGroupPathByPrimaryGroupToken(Id As Integer) As String
        Dim searcher As New DirectorySearcher(GetDirectoryEntry())
        searcher.Filter = "(objectCategory=group)"
        For Each found As SearchResult In searcher.FindAll()
            Dim group As DirectoryEntry = found.GetDirectoryEntry
            If CInt(GetProperty(group, "primaryGroupToken")) = Id Then Return group.Path
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Moves the object at path MoveFrom into the container at path MoveTo.
    ''' </summary>
    Public Shared Sub Move(MoveFrom As String, MoveTo As String)
        GetDirectoryEntry(MoveFrom).MoveTo(GetDirectoryEntry(MoveTo))
    End Sub

    ''' <summary>
    ''' Adds the distinguished name ObjectName to the members of the group MemberOf.
    ''' </summary>
    Public Shared Sub MemberOfAdd(ObjectName As String, MemberOf As String)
        Dim group As DirectoryEntry = GetDirectoryEntry("LDAP://" & MemberOf)
        group.Properties("member").Add(ObjectName)
        group.CommitChanges()
    End Sub

    Public Shared Sub MemberOfDelete(ObjectName As String, MemberOf As String)
        Dim group As DirectoryEntry = GetDirectoryEntry("LDAP://" & MemberOf)
        group.Properties("member").Remove(ObjectName)
        group.CommitChanges()
    End Sub

End Class
