' Maps Active Directory objects onto instances of T by reflection: each public property tagged
' with an attribute whose type name is SysAdmin.Types.ADAttribute names the directory attribute
' copied into it. The list methods build a DirectorySearcher rooted at AD.GetDirectoryEntry(),
' bounded by the SearchSizeLimit read from Configuration, and turn every SearchResult into a new
' T. GetProperties fills a single T for an object found by its GUID. Tags named guid or path are
' read from the directory entry itself, and every other tag goes through AD.GetProperty. Count
' runs a filter and returns only the number of hits.
Imports System.DirectoryServices
Imports System.Reflection

''' <summary>
''' The New constraint lets Activator.CreateInstance(Of T) build a blank object for each result
''' before its tagged properties are filled.
''' </summary>
Public Class ADT(Of T As {New})


    ''' <summary>
    ''' A fresh Configuration is loaded on every call, so each search method reads the settings
    ''' once, at its start.
    ''' </summary>
    Private Shared Function Settings() As SettingItems
        Return New Configuration().Load
    End Function

    ''' <summary>
    ''' Searches the whole subtree below the root entry. With both filters left as Nothing, no
    ''' filter is assigned, so the searcher keeps its default of (objectClass=*).
    ''' </summary>
    Public Shared Function ListAll(Optional objectClass As String = Nothing, Optional objectCategory As String = Nothing, Optional PropertySort As String = Nothing) As List(Of T)
        Return List(objectClass, objectCategory, PropertySort, System.DirectoryServices.SearchScope.Subtree)
    End Function

    ''' <summary>
    ''' Only three filter shapes are built. A class alone gives (objectClass=x), a category alone
    ''' gives (objectCategory=y), and both give (&amp;(objectClass=x)(objectCategory=y)). Results
    ''' come back in ascending order of PropertySort.
    ''' </summary>
    Public Shared Function List(objectClass As String, objectCategory As String, PropertySort As String, SearchScope As System.DirectoryServices.SearchScope) As List(Of T)
        Dim Result As New List(Of T)
        Try
            Dim SearchSizeLimit As Integer = Settings.SearchSizeLimit

            Dim directoryEntry = AD.GetDirectoryEntry()
            Dim _directorySearcher As New DirectorySearcher(directoryEntry)
            ' SizeLimit caps how many entries come back, and PageSize asks the server to page at
            ' the same size.
            _directorySearcher.SizeLimit = SearchSizeLimit
            _directorySearcher.PageSize = SearchSizeLimit

            ' The three If tests cannot overlap, so at most one of them assigns the filter.
            If Not (IsNothing(objectClass)) And IsNothing(objectCategory) Then
                _directorySearcher.Filter = "(objectClass=" & objectClass & ")"
            End If

            If IsNothing(objectClass) And Not (IsNothing(objectCategory)) Then
                _directorySearcher.Filter = "(objectCategory=" & objectCategory & ")"
            End If

            If Not (IsNothing(objectClass)) And Not (IsNothing(objectCategory)) Then
                _directorySearcher.Filter = "(&(objectClass=" & objectClass & ")(objectCategory=" & objectCategory & "))"
            End If

            If Not (IsNothing(SearchScope)) Then _directorySearcher.SearchScope = SearchScope
            _directorySearcher.Sort = New SortOption(PropertySort, SortDirection.Ascending)


            ' Each result is mapped independently. A failure part way through jumps to the Catch,
            ' and the Result returned below holds only the objects added before it.
            For Each resultItem As SearchResult In _directorySearcher.FindAll()


                Dim MyObject As T = Activator.CreateInstance(Of T)()
                Dim objectType As Type = MyObject.GetType()
                Dim propertyName As String
                Dim attrs As Object()
                For Each prop As PropertyInfo In objectType.GetProperties()
                    propertyName = String.Empty


                    ' The attribute is matched by its full type name rather than by its type. Only
                    ' the first match on a property is used, and its Name is read late-bound from
                    ' an Object.
                    attrs = Attribute.GetCustomAttributes(prop)
                    For i As Integer = 0 To attrs.Length - 1
                        If attrs(i).GetType().ToString() = "SysAdmin.Types.ADAttribute" Then
                            propertyName = attrs(i).Name
                            Exit For
                        End If
                    Next i

                    ' Untagged properties are skipped, so they keep the values T's constructor gave them.
                    If propertyName = String.Empty Then Continue For

                    ' Matching is case-insensitive, so tags of GUID, Guid or guid all take the
                    ' first branch.
                    Select Case propertyName.ToLower

                        Case "guid"
                            ' The GUID comes from the entry's Guid property, turned into its
                            ' string form, not from the attributes the search loaded.
                            prop.SetValue(MyObject, resultItem.GetDirectoryEntry.Guid.ToString, Nothing)
                        Case "path"
                            prop.SetValue(MyObject, resultItem.GetDirectoryEntry.Path, Nothing)
                        Case Else
                            ' The value is written exactly as AD.GetProperty returns it. Unlike
                            ' GetProperties, this path does not wrap single strings for List(Of
                            ' String) properties.
                            prop.SetValue(MyObject, AD.GetProperty(resultItem, propertyName), Nothing)
                    End Select
                Next prop

                Result.Add(MyObject)
            Next resultItem
            Return Result
        Catch ex As Exception
        End Try
        Return Result
    End Function


    ''' <summary>
    ''' Value is used verbatim as the LDAP filter, so the caller must supply complete syntax such as
    ''' (&amp;(objectClass=user)(cn=a*)). The scope is always Subtree.
    ''' </summary>
    Public Shared Function List(Value As String, PropertySort As String) As List(Of T)
        Dim Result As New List(Of T)
        Try
            Dim SearchSizeLimit As Integer = Settings.SearchSizeLimit

            Dim directoryEntry = AD.GetDirectoryEntry()
            Dim _directorySearcher As New DirectorySearcher(directoryEntry)
            _directorySearcher.SizeLimit = SearchSizeLimit
            _directorySearcher.PageSize = SearchSizeLimit

            _directorySearcher.Filter = Value
            _directorySearcher.SearchScope = SearchScope.Subtree
            _directorySearcher.Sort = New SortOption(PropertySort, SortDirection.Ascending)


            For Each resultItem As SearchResult In _directorySearcher.FindAll()

                Dim MyObject As T = Activator.CreateInstance(Of T)()
                Dim objectType As Type = MyObject.GetType()
                Dim propertyName As String
                Dim attrs As Object()
                For Each prop As PropertyInfo In objectType.GetProperties()
                    propertyName = String.Empty


                    attrs = Attribute.GetCustomAttributes(prop)
                    For i As Integer = 0 To attrs.Length - 1
                        If attrs(i).GetType().ToString() = "SysAdmin.Types.ADAttribute" Then
                            propertyName = attrs(i).Name
                            Exit For
                        End If
                    Next i

                    If propertyName = String.Empty Then Continue For

                    Select Case propertyName.ToLower

                        Case "guid"
                            prop.SetValue(MyObject, resultItem.GetDirectoryEntry.Guid.ToString, Nothing)
                        Case "path"
                            prop.SetValue(MyObject, resultItem.GetDirectoryEntry.Path, Nothing)
                        Case Else
                            prop.SetValue(MyObject, AD.GetProperty(resultItem, propertyName), Nothing)
                    End Select
                Next prop
                Result.Add(MyObject)
            Next resultItem
            Return Result
        Catch ex As Exception
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Resolves the GUID to a path through AD.ConvertGuidToPath and fills one T from that entry.
    ''' There is no Try here, so errors reach the caller.
    ''' </summary>
    Public Shared Function GetProperties(Guid As String) As T

        Dim Path As String = AD.ConvertGuidToPath(Guid)

        Dim MyObject As T = Activator.CreateInstance(Of T)()
        Dim objectType As Type = MyObject.GetType()
        Dim propertyName As String
        Dim attrs As Object()


        For Each prop As PropertyInfo In objectType.GetProperties()
            propertyName = String.Empty


            attrs = Attribute.GetCustomAttributes(prop)
            For i As Integer = 0 To attrs.Length - 1
                If attrs(i).GetType().ToString() = "SysAdmin.Types.ADAttribute" Then
                    propertyName = attrs(i).Name
                    Exit For
                End If
            Next i

            If propertyName = String.Empty Then Continue For

            Select Case propertyName.ToLower

                Case "guid"
                    ' The entry is fetched by path for each tagged property instead of once for
                    ' the whole object.
                    prop.SetValue(MyObject, AD.GetDirectoryEntry(Path).Guid.ToString, Nothing)
                Case "path"
                    prop.SetValue(MyObject, AD.GetDirectoryEntry(Path).Path, Nothing)
                Case Else
                    Dim Value As Object = AD.GetProperty(AD.GetDirectoryEntry(Path), propertyName)
                    ' Properties typed List(Of String) are normalised. A lone String becomes a
                    ' one-item list, for example "Sales" becomes {"Sales"}. A Nothing value leaves
                    ' the property as the constructor set it, and any other value is assigned
                    ' unchanged.
                    If prop.PropertyType.ToString = "System.Collections.Generic.List`1[System.String]" Then
                        If Not (IsNothing(Value)) Then
                            If Value.GetType.ToString = "System.String" Then
                                Dim newList = New List(Of String)
                                newList.Add(CStr(Value))
                                prop.SetValue(MyObject, newList, Nothing)
                            Else
                                prop.SetValue(MyObject, Value, Nothing)
                            End If
                        End If
                    Else
                        prop.SetValue(MyObject, Value, Nothing)
                    End If

            End Select
        Next prop

        Return MyObject
    End Function


    ''' <summary>
    ''' Returns the number of entries matching Filter across the subtree, or 0 if any step throws.
    ''' When SearchSizeLimit is positive, the count cannot exceed it.
    ''' </summary>
    Public Shared Function Count(Filter As String) As Long


        Try
            Dim SearchSizeLimit As Integer = Settings.SearchSizeLimit

            Dim directoryEntry = AD.GetDirectoryEntry()
            Dim _directorySearcher As New DirectorySearcher(directoryEntry)
            _directorySearcher.SizeLimit = SearchSizeLimit
            _directorySearcher.PageSize = SearchSizeLimit

            _directorySearcher.Filter = Filter
            _directorySearcher.SearchScope = SearchScope.Subtree
            Dim searchResults = _directorySearcher.FindAll()
            ' The result is Integer-valued but widened to Long by the return type.
            Return searchResults.Count

        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Lists user objects that have any mailnickname value, sorted by CN. Each object is mapped
    ''' with the same tag rules as List.
    ''' </summary>
    Public Shared Function ListMails() As List(Of T)
        Dim Result As New List(Of T)
        Try
            Dim SearchSizeLimit As Integer = Settings.SearchSizeLimit

            Dim directoryEntry = AD.GetDirectoryEntry()
            Dim _directorySearcher As New DirectorySearcher(directoryEntry)
            _directorySearcher.SizeLimit = SearchSizeLimit
            _directorySearcher.PageSize = SearchSizeLimit

            ' The (mailnickname=*) test is a presence check, so users lacking that attribute are
            ' excluded.
            _directorySearcher.Filter = "(&(mailnickname=*)(objectClass=user))"
            _directorySearcher.SearchScope = SearchScope.Subtree
            _directorySearcher.Sort = New SortOption("CN", SortDirection.Ascending)


            For Each resultItem As SearchResult In _directorySearcher.FindAll()

                Dim MyObject As T = Activator.CreateInstance(Of T)()
                Dim objectType As Type = MyObject.GetType()
                Dim propertyName As String
                Dim attrs As Object()
                For Each prop As PropertyInfo In objectType.GetProperties()
                    propertyName = String.Empty


                    attrs = Attribute.GetCustomAttributes(prop)
                    For i As Integer = 0 To attrs.Length - 1
                        If attrs(i).GetType().ToString() = "SysAdmin.Types.ADAttribute" Then
                            propertyName = attrs(i).Name
                            Exit For
                        End If
                    Next i

                    If propertyName = String.Empty Then Continue For

                    Select Case propertyName.ToLower

                        Case "guid"
                            prop.SetValue(MyObject, resultItem.GetDirectoryEntry.Guid.ToString, Nothing)
                        Case "path"
                            prop.SetValue(MyObject, resultItem.GetDirectoryEntry.Path, Nothing)
                        Case Else
                            prop.SetValue(MyObject, AD.GetProperty(resultItem, propertyName), Nothing)
                    End Select
                Next prop
                Result.Add(MyObject)
            Next resultItem
            ' On success the full list is returned here. The return after the Catch only runs when
            ' an exception was swallowed.
            Return Result
        Catch ex As Exception
        End Try
        Return Result
    End Function

End Class
