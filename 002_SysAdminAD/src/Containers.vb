' Lists the containers directly below a directory entry, merging three object categories into one
' list sorted by name. List calls ListByCategory once per category. Each call searches one level
' down from the given path, or from the entry AD.GetDirectoryEntry returns with no argument when
' the path is Nothing, and turns every hit into a ContainersListItem.
Imports System.DirectoryServices

Public Class Containers


    Public Function List() As List(Of ContainersListItem)
        Return List(Nothing)
    End Function

    Public Function List(ByVal Path As String) As List(Of ContainersListItem)
        Dim result As List(Of ContainersListItem) = ListByCategory(Path, "container")
        result.AddRange(ListByCategory(Path, "builtinDomain"))
        result.AddRange(ListByCategory(Path, "organizationalUnit"))
        ' Each category comes back sorted by CN, so the merged list needs one more sort by Name
        ' for the three sets to interleave.
        result.Sort(Function(n1 As ContainersListItem, n2 As ContainersListItem) n1.Name.CompareTo(n2.Name))
        Return result
    End Function

    Private Function ListByCategory(ByVal objectCategory As String) As List(Of ContainersListItem)
        Return ListByCategory(Nothing, objectCategory)
    End Function

    ''' <summary>
    ''' Any exception during the search is caught and the items gathered so far are returned, so a
    ''' bad path gives an empty or partial list rather than an error.
    ''' </summary>
    Private Function ListByCategory(ByVal Path As String, ByVal objectCategory As String) As List(Of ContainersListItem)
        Dim result As New List(Of ContainersListItem)
        Try
            Dim directoryObject As DirectoryEntry
            If IsNothing(Path) Then
                directoryObject = AD.GetDirectoryEntry()
            Else
                directoryObject = AD.GetDirectoryEntry(Path)
            End If
            Dim searcher As New DirectorySearcher(directoryObject)
            searcher.Filter = "(objectCategory=" & objectCategory & ")"
            searcher.SearchScope = SearchScope.OneLevel
            searcher.Sort = New SortOption("CN", SortDirection.Ascending)
            Dim found As SearchResult
            For Each found In searcher.FindAll()
                Dim item As New ContainersListItem
                item.Guid = found.GetDirectoryEntry.Guid.ToString
                item.Path = found.GetDirectoryEntry.Path
                item.Type = objectCategory
                ' Organizational units take their name from the OU attribute, and the other
                ' categories take theirs from CN.
                If objectCategory.ToLower = "organizationalunit" Then
                    item.Name = CStr(AD.GetProperty(found, "OU"))
                Else
                    item.Name = CStr(AD.GetProperty(found, "CN"))
                End If
                result.Add(item)
            Next found
        Catch ex As Exception
        End Try
        Return result
    End Function

End Class

Public Class ContainersListItem
    Private _Guid As String
    <ADAttribute("Guid")> Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property

    Private _Name As String
    <ADAttribute("CN")> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the category string the item was found under, for example organizationalUnit; it has
    ''' no tag.
    ''' </summary>
    Private _Type As String
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
        End Set
    End Property

    Private _Path As String
    <ADAttribute("Path")> Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
        End Set
    End Property

End Class
