''' <summary>
''' Represents one container row in a list, with name, path and identifier each tagged with an
''' ADAttribute name. Type is plain data that code outside this class sets.
''' </summary>
Public Class ContainersListItem

    ' Private
    Private _Guid As String
    Private _Name As String
    Private _Type As String
    Private _Path As String

    ' Public
    <ADAttribute("Guid")>
    Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property

    <ADAttribute("CN")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Has no ADAttribute tag, so tag-driven filling leaves it Nothing unless assigned directly.
    ''' </summary>
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
        End Set
    End Property

    <ADAttribute("Path")>
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
        End Set
    End Property

End Class
