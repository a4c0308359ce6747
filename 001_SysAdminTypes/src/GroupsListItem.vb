''' <summary>
''' Represents one group row in a list, each property tagged with an ADAttribute name.
''' </summary>
Public Class GroupsListItem

#Region "Properties"
    <ADAttribute("CN")>
    Public Property Name() As String

    <ADAttribute("Path")>
    Public Property Path() As String

    <ADAttribute("Guid")>
    Public Property Guid() As String

    <ADAttribute("description")>
    Public Property Description() As String
#End Region

End Class
