' Holds the program's user settings together with their defaults. Configuration.Load overwrites
' them from the registry, and Configuration.Save writes them back. The field initializers are the
' only defaults, so a fresh instance is what Load returns when the settings key cannot be opened.
Imports Microsoft.Win32

<Serializable()> Public Class SettingItems

    Private _FormWidth As Integer = 800
    Private _FormHeight As Integer = 600
    Private _Maximized As Boolean = False
    Private _SearchSizeLimit As Integer = 5000
    ''' <summary>
    ''' DisplayNameFormat and LoginPattern are .NET regular expressions with the named groups
    ''' FirstName and LastName. LoginFormat is a replacement string that refers to those groups.
    ''' With the default LoginPattern, Jane Doe gives FirstName J and LastName Doe, which the
    ''' default LoginFormat joins into JDoe.
    ''' </summary>
    Private _DisplayNameFormat As String = "(?<FirstName>\S+) (?<LastName>\S+)"
    Private _LoginPattern As String = "(?<FirstName>\S)\S+ (?<LastName>\S+)"
    Private _LoginFormat As String = "${FirstName}${LastName}"
    Private _TranslateLogin As Boolean = False
    Private _PerfomanceMonitorPoints As Integer = 25
    Private _ComputersPreset As Integer = 0
    Private _UsersPreset As Integer = 0
    Private _GroupsPreset As Integer = 0
    Private _MailboxesPreset As Integer = 0
    Private _PathInventory As String = ""

    Public Property SearchSizeLimit() As Integer
        Get
            Return _SearchSizeLimit
        End Get
        Set(ByVal value As Integer)
            _SearchSizeLimit = value
        End Set
    End Property

    Public Property DisplayNameFormat() As String
        Get
            Return _DisplayNameFormat
        End Get
        Set(ByVal value As String)
            _DisplayNameFormat = value
        End Set
    End Property

    Public Property LoginPattern() As String
        Get
            Return _LoginPattern
        End Get
        Set(ByVal value As String)
            _LoginPattern = value
        End Set
    End Property

    Public Property LoginFormat() As String
        Get
            Return _LoginFormat
        End Get
        Set(ByVal value As String)
            _LoginFormat = value
        End Set
    End Property

    Public Property TranslateLogin() As Boolean
        Get
            Return _TranslateLogin
        End Get
        Set(ByVal value As Boolean)
            _TranslateLogin = value
        End Set
    End Property

    Public Property PerfomanceMonitorPoints() As Integer
        Get
            Return _PerfomanceMonitorPoints
        End Get
        Set(ByVal value As Integer)
            _PerfomanceMonitorPoints = value
        End Set
    End Property

    ''' <summary>
    ''' FormWidth, FormHeight and Maximized have no declared type, so they are Object. Their setters
    ''' convert with CInt or CBool, so text such as 1024 or True is accepted, and a value that
    ''' cannot be converted throws InvalidCastException.
    ''' </summary>
    Public Property FormWidth()
        Get
            Return _FormWidth
        End Get
        Set(ByVal value)
            _FormWidth = CInt(value)
        End Set
    End Property

    Public Property FormHeight()
        Get
            Return _FormHeight
        End Get
        Set(ByVal value)
            _FormHeight = CInt(value)
        End Set
    End Property

    Public Property Maximized()
        Get
            Return _Maximized
        End Get
        Set(ByVal value)
            _Maximized = CBool(value)
        End Set
    End Property

    ''' <summary>
    ''' The four Preset values default to 0, and Configuration.Save stores each of them as an
    ''' integer.
    ''' </summary>
    Public Property ComputersPreset() As Integer
        Get
            Return _ComputersPreset
        End Get
        Set(ByVal value As Integer)
            _ComputersPreset = value
        End Set
    End Property

    Public Property UsersPreset() As Integer
        Get
            Return _UsersPreset
        End Get
        Set(ByVal value As Integer)
            _UsersPreset = value
        End Set
    End Property

    Public Property GroupsPreset() As Integer
        Get
            Return _GroupsPreset
        End Get
        Set(ByVal value As Integer)
            _GroupsPreset = value
        End Set
    End Property

    Public Property MailboxesPreset() As Integer
        Get
            Return _MailboxesPreset
        End Get
        Set(ByVal value As Integer)
            _MailboxesPreset = value
        End Set
    End Property

    Public Property PathInventory() As String
        Get
            Return _PathInventory
        End Get
        Set(ByVal value As String)
            _PathInventory = value
        End Set
    End Property

End Class
