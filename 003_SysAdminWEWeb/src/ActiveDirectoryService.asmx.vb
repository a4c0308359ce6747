Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports SysAdmin.AD
Imports System.DirectoryServices

''' <summary>
''' Each web method checks the caller with Authentication.IsValid before it hands the call to AD.
''' The methods that change the directory then call DirectoryCache.Clear; the read-only lookups
''' never clear it.
''' </summary>
<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ActiveDirectoryService
    Inherits System.Web.Services.WebService

    <WebMethod()> _
    Public Sub Invoke(Guid As String, MethodName As String, Value As Object)
        ' An unauthorised caller gets no error here: the Sub returns without touching the
        ' directory or the cache.
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.Invoke(Guid, MethodName, Value)
            ' The cache is cleared only after AD.Invoke returns normally; if AD.Invoke throws,
            ' this line is skipped and the cache is left as it was.
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Sub InvokeSet(ByRef Guid As String, propertyName As String, obj As Object)
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.InvokeSet(Guid, propertyName, obj)
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Sub InvokeSetListString(ByRef Guid As String, propertyName As String, lst As List(Of String))
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.InvokeSetListString(Guid, propertyName, lst)
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Sub InvokeSetBytes(ByRef Guid As String, propertyName As String, lst As Byte())
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.InvokeSetBytes(Guid, propertyName, lst)
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Function ConvertGuidToPath(Guid As String) As String
        ' A denied caller gets String.Empty, which is the same value a caller would see if AD
        ' returned an empty path.
        Dim result As String = String.Empty
        If Authentication.IsValid(HttpContext.Current.User) Then
            result = AD.ConvertGuidToPath(Guid)
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function ConvertPathToGuid(Path As String) As String
        Dim result As String = String.Empty
        If Authentication.IsValid(HttpContext.Current.User) Then
            result = AD.ConvertPathToGuid(Path)
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function FindObject(Name As String, objectCategory As String) As String
        Dim result As String = String.Empty
        If Authentication.IsValid(HttpContext.Current.User) Then
            result = AD.FindObject(Name, objectCategory)
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function CreateObject(Path As String, Name As String, objectCategory As String) As String
        Dim result As String = String.Empty
        If Authentication.IsValid(HttpContext.Current.User) Then
            ' This returns whatever AD.CreateObject gives back, and clears the cache only after
            ' the object has been created.
            result = AD.CreateObject(Path, Name, objectCategory)
            DirectoryCache.Clear()
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Sub Delete(Guid As String)
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.Delete(Guid)
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Function GetManageName(Path As String) As String
        Dim result As String = String.Empty
        If Authentication.IsValid(HttpContext.Current.User) Then
            result = AD.GetManageName(Path)
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function IsExists(Name As String, ObjectCategory As String, PropertyName As String) As Boolean
        ' A denied caller gets False, the same answer as a name that does not exist.
        Dim result As Boolean = False
        If Authentication.IsValid(HttpContext.Current.User) Then
            result = AD.IsExists(Name, ObjectCategory, PropertyName)
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function GetGroupPathByPrimaryGroupToken(Id As Integer) As String
        Dim result As String = String.Empty
        If Authentication.IsValid(HttpContext.Current.User) Then
            result = AD.GetGroupPathByPrimaryGroupToken(Id)
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Sub Move(MoveFrom As String, MoveTo As String)
        If Authentication.IsValid(HttpContext.Current.User) Then
            ' A move changes the path of an object, so the cache is cleared here just as it is
            ' after a create or a delete.
            AD.Move(MoveFrom, MoveTo)
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Sub MemberOfAdd(ObjectName As String, MemberOf As String)
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.MemberOfAdd(ObjectName, MemberOf)
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> _
    Public Sub MemberOfDelete(ObjectName As String, MemberOf As String)
        If Authentication.IsValid(HttpContext.Current.User) Then
            AD.MemberOfDelete(ObjectName, MemberOf)
            DirectoryCache.Clear()
        End If
    End Sub

    ''' <summary>
    ''' This method has no WebMethod attribute, so it cannot be called through the service. A denied
    ''' caller gets the empty list made on the next line.
    ''' </summary>
    Public Function List(objectClass As String, objectCategory As String, PropertySort As String) As List(Of Object)
        Dim result As New List(Of Object)
        If Authentication.IsValid(HttpContext.Current.User) Then
            ' The list made above is replaced here by the result of the subtree search over
            ' objectClass and objectCategory, sorted by PropertySort.
            result = ADT(Of Object).List(objectClass, objectCategory, PropertySort, SearchScope.Subtree)
        End If
        Return result
    End Function
End Class
