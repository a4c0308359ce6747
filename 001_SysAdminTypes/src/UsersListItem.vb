''' <summary>
''' Represents one user row in a list, holding identity, job and account-control fields. The
''' properties are backed by private fields and tagged with ADAttribute names, so code reading the
''' tags can fill them. The raw account-control integer and the Boolean flag object are stored
''' separately with no link between them in this class, so a caller that sets UserAccountInt must
''' fill UserAccount itself if the flags are needed. The constructor creates an empty flag object so
''' UserAccount is never Nothing on a new item.
''' </summary>
Public Class UsersListItem

#Region "Properties"
    ' Private
    Private _Name As String
    Private _Path As String
    Private _Guid As String
    Private _DisplayName As String
    Private _AccountName As String
    Private _Description As String
    Private _UserAccountControlInt As Integer
    Private _UserAccountControl As UserAccountControl
    Private _Manager As String
    Private _Title As String
    Private _Department As String

    ' Constructor
    Sub New()
        ' Gives every new item an all-False flag set, so reading UserAccount before it is filled
        ' does not fail.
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

    <ADAttribute("sAMAccountName")>
    Public Property AccountName() As String
        Get
            Return _AccountName
        End Get
        Set(ByVal value As String)
            _AccountName = value
        End Set
    End Property

    ''' <summary>
    ''' Tagged "Path", the same tag used by the computer, container and group list items, so the
    ''' same filling code can set a path on each of them.
    ''' </summary>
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

    <ADAttribute("displayName")>
    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(ByVal value As String)
            _DisplayName = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the integer exactly as set. UserAccount does not change when this changes.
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
    ''' Untagged, so tag-driven filling leaves the flags at their starting values. Assigning Nothing
    ''' here removes the object the constructor created.
    ''' </summary>
    Public Property UserAccount() As UserAccountControl
        Get
            Return _UserAccountControl
        End Get
        Set(ByVal value As UserAccountControl)
            _UserAccountControl = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the raw "manager" attribute value as a string, with no lookup or conversion done here.
    ''' </summary>
    <ADAttribute("manager")>
    Public Property Manager() As String
        Get
            Return _Manager
        End Get
        Set(ByVal value As String)
            _Manager = value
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

    <ADAttribute("title")>
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    <ADAttribute("department")>
    Public Property Department() As String
        Get
            Return _Department
        End Get
        Set(ByVal value As String)
            _Department = value
        End Set
    End Property
#End Region
End Class
