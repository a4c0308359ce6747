''' <summary>
''' Represents one computer row in a list, holding a few identity and description fields. Each
''' string property is tagged with an ADAttribute name, so code reading these tags can fill it. The
''' raw account-control integer and the flag object are kept side by side. Nothing in this class
''' keeps the two in step, so whoever sets one must update the other.
''' </summary>
Public Class ComputersListItem

    ' Private
    Private _Name As String
    Private _Path As String
    Private _Guid As String
    Private _DNS As String
    Private _Description As String
    Private _OperatingSystem As String
    Private _UserAccountControlInt As Integer
    Private _UserAccountControl As UserAccountControl

    ' Constructor
    Sub New()
        ' Creates the flag object up front, so UserAccount is not Nothing on a new instance even
        ' before any flags are filled.
        _UserAccountControl = New UserAccountControl
    End Sub

    ' Public
    <ADAttribute("CN")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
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

    <ADAttribute("Guid")>
    Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property

    <ADAttribute("dNSHostName")>
    Public Property DNS() As String
        Get
            Return _DNS
        End Get
        Set(ByVal value As String)
            _DNS = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the attribute's integer as read. UserAccount is not derived from it here.
    ''' </summary>
    <ADAttribute("userAccountControl")>
    Public Property UserAccountInt() As Integer
        Get
            Return _UserAccountControlInt
        End Get
        Set(ByVal value As Integer)
            _UserAccountControlInt = value
        End Set
    End Property

    ''' <summary>
    ''' Carries no ADAttribute, so tag-driven filling skips it and it must be set or populated
    ''' separately.
    ''' </summary>
    Public Property UserAccount() As UserAccountControl
        Get
            Return _UserAccountControl
        End Get
        Set(ByVal value As UserAccountControl)
            _UserAccountControl = value
        End Set
    End Property

    <ADAttribute("description")>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    <ADAttribute("operatingSystem")>
    Public Property OperatingSystem() As String
        Get
            Return _OperatingSystem
        End Get
        Set(ByVal value As String)
            _OperatingSystem = value
        End Set
    End Property

End Class
