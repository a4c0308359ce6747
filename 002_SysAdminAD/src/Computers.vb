' Reads and edits computer objects in the directory and inspects the machines behind them.
' Computers drives the work: its list, detail, edit and delete methods hand a target type and an
' object Guid to the ADT and AD helpers. The item classes carry ADAttribute tags that name the
' directory attribute each property stands for. ListWithIP adds a DNS lookup for each computer,
' and SoftwareList reads a remote machine's registry. GetUserAccountControl and
' SetUserAccountControl convert between the userAccountControl integer and a UserAccountControl
' object of flags. The Guid carried by each list item is the key that Detail, Edit and Delete
' take.
Imports System.DirectoryServices
Imports Microsoft.Win32

''' <summary>
''' Full set of computer fields returned by Computers.Detail. Each tag names the directory attribute
''' a property stands for, so a property's name and its attribute can differ: PreWindows2000 is
''' tagged name while Name is tagged CN, and DNS is tagged dNSHostName. Only Description, Location
''' and ManagedBy are written back, by Computers.Edit.
''' </summary>
Public Class ComputerProperties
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
    Private _Description As String
    <ADAttribute("description")> Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _Location As String
    <ADAttribute("location")> Public Property Location() As String
        Get
            Return _Location
        End Get
        Set(ByVal value As String)
            _Location = value
        End Set
    End Property
    Private _ManagedBy As String
    <ADAttribute("managedBy")> Public Property ManagedBy() As String
        Get
            Return _ManagedBy
        End Get
        Set(ByVal value As String)
            _ManagedBy = value
        End Set
    End Property
    Private _OperatingSystem As String
    <ADAttribute("operatingSystem")> Public Property OperatingSystem() As String
        Get
            Return _OperatingSystem
        End Get
        Set(ByVal value As String)
            _OperatingSystem = value
        End Set
    End Property
    Private _OperatingSystemServicePack As String
    <ADAttribute("operatingSystemServicePack")> Public Property OperatingSystemServicePack() As String
        Get
            Return _OperatingSystemServicePack
        End Get
        Set(ByVal value As String)
            _OperatingSystemServicePack = value
        End Set
    End Property
    Private _OperatingSystemVersion As String
    <ADAttribute("operatingSystemVersion")> Public Property OperatingSystemVersion() As String
        Get
            Return _OperatingSystemVersion
        End Get
        Set(ByVal value As String)
            _OperatingSystemVersion = value
        End Set
    End Property
    Private _DistinguishedName As String
    <ADAttribute("distinguishedName")> Public Property DistinguishedName() As String
        Get
            Return _DistinguishedName
        End Get
        Set(ByVal value As String)
            _DistinguishedName = value
        End Set
    End Property
    Private _PreWindows2000 As String
    <ADAttribute("name")> Public Property PreWindows2000() As String
        Get
            Return _PreWindows2000
        End Get
        Set(ByVal value As String)
            _PreWindows2000 = value
        End Set
    End Property
    Private _DNS As String
    <ADAttribute("dNSHostName")> Public Property DNS() As String
        Get
            Return _DNS
        End Get
        Set(ByVal value As String)
            _DNS = value
        End Set
    End Property
    Private _CanonicalName As String
    <ADAttribute("canonicalName")> Public Property CanonicalName() As String
        Get
            Return _CanonicalName
        End Get
        Set(ByVal value As String)
            _CanonicalName = value
        End Set
    End Property
End Class

''' <summary>
''' Operations on computer objects. The class has no fields, so every call works from its arguments
''' alone, and calls can come in any order.
''' </summary>
Public Class Computers
    ''' <summary>
    ''' Lists computers through the ADT ListAll helper without decoding userAccountControl, so each
    ''' item's UserAccount stays the empty object its field initializer creates.
    ''' </summary>
    Public Function List() As List(Of ComputersListItem)
        Return ADT(Of ComputersListItem).ListAll("computer", , "CN")
    End Function

    ''' <summary>
    ''' Same listing as List, but in ComputersListWithIPItem form, with IPAddress filled by a DNS
    ''' lookup of each computer's dNSHostName.
    ''' </summary>
    Public Function ListWithIP() As List(Of ComputersListWithIPItem)
        Dim result As List(Of ComputersListWithIPItem) = ADT(Of ComputersListWithIPItem).ListAll("computer", , "CN")
        ' Lookups run one after another on the calling thread, so the time taken grows with the
        ' number of computers and with every name that is slow to fail.
        For i As Integer = 0 To result.Count - 1
            Dim item As ComputersListWithIPItem = result(i)
            Dim IP As String = CheckStatus(item.DNS)
            ' CheckStatus returns Nothing for any failed lookup, including a computer with no
            ' dNSHostName, and such items show N/A instead.
            If IsNothing(IP) Then
                IP = "N/A"
            End If
            item.IPAddress = IP
        Next
        Return result
    End Function

    ''' <summary>
    ''' Runs the ADT List helper with the caller's Value and Sort. It then decodes each item's raw
    ''' userAccountControl integer into its UserAccount flags, a step that only this overload
    ''' performs.
    ''' </summary>
    Public Function List(ByVal Value As String, ByVal Sort As String) As List(Of ComputersListItem)
        Dim result As List(Of ComputersListItem) = ADT(Of ComputersListItem).List(Value, Sort)
        For i As Integer = 0 To result.Count - 1
            Dim item As ComputersListItem = result(i)
            item.UserAccount = GetUserAccountControl(item.UserAccountInt)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Detail, Edit and Delete take the Guid string that list items carry in their Guid property.
    ''' </summary>
    Public Function Detail(ByVal Guid As String) As ComputerProperties
        Return ADT(Of ComputerProperties).GetProperties(Guid)
    End Function

    Public Sub Delete(ByVal Guid As String)
        AD.Delete(Guid)
    End Sub

    ''' <summary>
    ''' Resolves a host name and returns, as text, the first address the resolver lists; that
    ''' address may be IPv4 or IPv6 depending on the order returned. Any exception, such as one from
    ''' a Nothing or unknown name or from an empty address list, is caught and gives Nothing, so
    ''' callers must test for Nothing.
    ''' </summary>
    Public Function CheckStatus(ByVal DNS As String) As String
        Try
            Return System.Net.Dns.GetHostEntry(DNS).AddressList(0).ToString
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes back only description, location and managedBy, one AD.InvokeSet call each in that
    ''' order, keyed by the object's Guid. The other ComputerProperties fields on the passed object
    ''' are ignored.
    ''' </summary>
    Public Sub Edit(ByVal Guid As String, ByVal computer As ComputerProperties)
        AD.InvokeSet(Guid, "description", computer.Description)
        AD.InvokeSet(Guid, "location", computer.Location)
        AD.InvokeSet(Guid, "managedBy", computer.ManagedBy)
    End Sub

    ''' <summary>
    ''' Lists installed software on a remote computer by reading the subkeys of
    ''' Software\Microsoft\Windows\CurrentVersion\Uninstall under HKEY_LOCAL_MACHINE through the
    ''' remote registry. Each subkey gives one SoftwareListItem built from its DisplayName,
    ''' DisplayVersion and Publisher values.
    ''' </summary>
    Public Function SoftwareList(ByVal ComputerName As String) As List(Of SoftwareListItem)
        Dim registry As Microsoft.Win32.RegistryKey
        Dim result As New List(Of SoftwareListItem)
        ' With On Error Resume Next, a statement that throws is skipped and the next one runs.
        ' Errors from the remote connection, from missing keys or from missing values therefore
        ' never reach the caller.
        On Error Resume Next
        ' The remote open needs the target machine's remote registry to be reachable and the
        ' caller to have rights on it. OpenSubKey returns Nothing for a missing key, so the next
        ' call in the chain then fails.
        registry = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, ComputerName).OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows").OpenSubKey("CurrentVersion").OpenSubKey("Uninstall")
        ' The loop's upper bound is evaluated once, from the subkey count when the loop starts.
        For i As Integer = 0 To registry.GetSubKeyNames.Length() - 1
            Dim reg As Microsoft.Win32.RegistryKey
            ' The subkey names are fetched again on every pass, and the i-th name is opened.
            reg = registry.OpenSubKey(registry.GetSubKeyNames.GetValue(i))
            Dim item As New SoftwareListItem
            item.Name = CStr(reg.GetValue("DisplayName"))
            item.Version = CStr(reg.GetValue("DisplayVersion"))
            item.Publisher = CStr(reg.GetValue("Publisher"))
            ' CStr of a missing value is Nothing, which VB compares as equal to an empty string.
            ' Entries with no DisplayName, or an empty one, are therefore left out, while Version
            ' and Publisher may still be Nothing on kept items.
            If item.Name <> "" Then
                result.Add(item)
            End If
            ' Each subkey is closed before moving on, so open handles do not pile up over many
            ' entries.
            reg.Close()
        Next
        registry.Close()
        Return result
    End Function

    ''' <summary>
    ''' Decodes a userAccountControl integer into a UserAccountControl object, one Boolean per bit.
    ''' Each test masks Value with a single-bit constant and compares the result to that constant,
    ''' so a flag is True exactly when its bit is set. For example, 4098 (&amp;H1002) sets
    ''' AccountDisable (&amp;H2) and WorkstationTrustAccount (&amp;H1000) and leaves every other
    ''' flag False. Only the 24 bits tested here are read; other bits, such as &amp;H40, have no
    ''' field.
    ''' </summary>
    Public Function GetUserAccountControl(ByVal Value As Integer) As UserAccountControl
        Dim uac As New UserAccountControl
        Const ADS_UF_SCRIPT As Integer = 1
        Const ADS_UF_ACCOUNTDISABLE As Integer = 2
        Const ADS_UF_HOMEDIR_REQUIRED As Integer = 8
        Const ADS_UF_LOCKOUT As Integer = &H10
        Const ADS_UF_PASSWD_NOTREQD As Integer = &H20
        Const ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED As Integer = &H80
        Const ADS_UF_TEMP_DUPLICATE_ACCOUNT As Integer = &H100
        Const ADS_UF_NORMAL_ACCOUNT As Integer = &H200
        Const ADS_UF_INTERDOMAIN_TRUST_ACCOUNT As Integer = &H800
        Const ADS_UF_WORKSTATION_TRUST_ACCOUNT As Integer = &H1000
        Const ADS_UF_SERVER_TRUST_ACCOUNT As Integer = &H2000
        Const ADS_UF_DONT_EXPIRE_PASSWD As Integer = &H10000
        Const ADS_UF_MNS_LOGON_ACCOUNT As Integer = &H20000
        Const ADS_UF_SMARTCARD_REQUIRED As Integer = &H40000
        Const ADS_UF_TRUSTED_FOR_DELEGATION As Integer = &H80000
        Const ADS_UF_NOT_DELEGATED As Integer = &H100000
        Const ADS_UF_USE_DES_KEY_ONLY As Integer = &H200000
        Const ADS_UF_DONT_REQUIRE_PREAUTH As Integer = &H400000
        Const ADS_UF_PASSWORD_EXPIRED As Integer = &H800000
        Const ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION As Integer = &H1000000

        If (Value And ADS_UF_SCRIPT) = ADS_UF_SCRIPT Then uac.Script = True
        If (Value And ADS_UF_ACCOUNTDISABLE) = ADS_UF_ACCOUNTDISABLE Then uac.AccountDisable = True
        If (Value And ADS_UF_HOMEDIR_REQUIRED) = ADS_UF_HOMEDIR_REQUIRED Then uac.HomeDirRequired = True
        If (Value And ADS_UF_LOCKOUT) = ADS_UF_LOCKOUT Then uac.Lockout = True
        If (Value And ADS_UF_PASSWD_NOTREQD) = ADS_UF_PASSWD_NOTREQD Then uac.PasswordNotRequired = True
        If (Value And ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED) = ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED Then uac.EncryptedTextPwdAllOwed = True
        If (Value And ADS_UF_TEMP_DUPLICATE_ACCOUNT) = ADS_UF_TEMP_DUPLICATE_ACCOUNT Then uac.TempDuplicateAccount = True
        If (Value And ADS_UF_NORMAL_ACCOUNT) = ADS_UF_NORMAL_ACCOUNT Then uac.NormalAccount = True
        If (Value And ADS_UF_INTERDOMAIN_TRUST_ACCOUNT) = ADS_UF_INTERDOMAIN_TRUST_ACCOUNT Then uac.InterDomainTrustAccount = True
        If (Value And ADS_UF_WORKSTATION_TRUST_ACCOUNT) = ADS_UF_WORKSTATION_TRUST_ACCOUNT Then uac.WorkstationTrustAccount = True
        If (Value And ADS_UF_SERVER_TRUST_ACCOUNT) = ADS_UF_SERVER_TRUST_ACCOUNT Then uac.ServerTrustAccount = True
        If (Value And ADS_UF_DONT_EXPIRE_PASSWD) = ADS_UF_DONT_EXPIRE_PASSWD Then uac.DontExpirePassword = True
        If (Value And ADS_UF_MNS_LOGON_ACCOUNT) = ADS_UF_MNS_LOGON_ACCOUNT Then uac.MnsLogonAccount = True
        If (Value And ADS_UF_SMARTCARD_REQUIRED) = ADS_UF_SMARTCARD_REQUIRED Then uac.SmartCardRequired = True
        If (Value And ADS_UF_TRUSTED_FOR_DELEGATION) = ADS_UF_TRUSTED_FOR_DELEGATION Then uac.TrustedForDelegation = True
        If (Value And ADS_UF_NOT_DELEGATED) = ADS_UF_NOT_DELEGATED Then uac.NotDelegated = True
        If (Value And ADS_UF_USE_DES_KEY_ONLY) = ADS_UF_USE_DES_KEY_ONLY Then uac.UseDesKeyOnly = True
        If (Value And ADS_UF_DONT_REQUIRE_PREAUTH) = ADS_UF_DONT_REQUIRE_PREAUTH Then uac.DontReqPreAuth = True
        If (Value And ADS_UF_PASSWORD_EXPIRED) = ADS_UF_PASSWORD_EXPIRED Then uac.PasswordExpired = True
        If (Value And ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION) = ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION Then uac.TrustedToAuthForDelegation = True
        ' Bits &H4, &H400, &H4000 and &H8000 have no named constant. They are kept in the Reserved
        ' fields so that SetUserAccountControl can put them back.
        If (Value And &H4) = &H4 Then uac.Reserved4 = True
        If (Value And &H400) = &H400 Then uac.Reserved1024 = True
        If (Value And &H4000) = &H4000 Then uac.Reserved16384 = True
        If (Value And &H8000) = &H8000 Then uac.Reserved32768 = True
        Return uac
    End Function

    ''' <summary>
    ''' Rebuilds the userAccountControl integer from a UserAccountControl object over the same 24
    ''' bits that GetUserAccountControl reads. Adding the constants gives the same result as a
    ''' bitwise Or because each constant is a distinct single bit added at most once. For example,
    ''' NormalAccount and DontExpirePassword give &amp;H200 + &amp;H10000 = &amp;H10200, which is
    ''' 66048. All flags False gives 0.
    ''' </summary>
    Public Function SetUserAccountControl(ByVal User As UserAccountControl) As Integer
        Dim result As Integer = 0
        Const ADS_UF_SCRIPT As Integer = 1
        Const ADS_UF_ACCOUNTDISABLE As Integer = 2
        Const ADS_UF_HOMEDIR_REQUIRED As Integer = 8
        Const ADS_UF_LOCKOUT As Integer = &H10
        Const ADS_UF_PASSWD_NOTREQD As Integer = &H20
        Const ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED As Integer = &H80
        Const ADS_UF_TEMP_DUPLICATE_ACCOUNT As Integer = &H100
        Const ADS_UF_NORMAL_ACCOUNT As Integer = &H200
        Const ADS_UF_INTERDOMAIN_TRUST_ACCOUNT As Integer = &H800
        Const ADS_UF_WORKSTATION_TRUST_ACCOUNT As Integer = &H1000
        Const ADS_UF_SERVER_TRUST_ACCOUNT As Integer = &H2000
        Const ADS_UF_DONT_EXPIRE_PASSWD As Integer = &H10000
        Const ADS_UF_MNS_LOGON_ACCOUNT As Integer = &H20000
        Const ADS_UF_SMARTCARD_REQUIRED As Integer = &H40000
        Const ADS_UF_TRUSTED_FOR_DELEGATION As Integer = &H80000
        Const ADS_UF_NOT_DELEGATED As Integer = &H100000
        Const ADS_UF_USE_DES_KEY_ONLY As Integer = &H200000
        Const ADS_UF_DONT_REQUIRE_PREAUTH As Integer = &H400000
        Const ADS_UF_PASSWORD_EXPIRED As Integer = &H800000
        Const ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION As Integer = &H1000000

        If User.Script = True Then result = result + ADS_UF_SCRIPT
        If User.AccountDisable = True Then result = result + ADS_UF_ACCOUNTDISABLE
        If User.HomeDirRequired = True Then result = result + ADS_UF_HOMEDIR_REQUIRED
        If User.Lockout = True Then result = result + ADS_UF_LOCKOUT
        If User.PasswordNotRequired = True Then result = result + ADS_UF_PASSWD_NOTREQD
        If User.EncryptedTextPwdAllOwed = True Then result = result + ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED
        If User.TempDuplicateAccount = True Then result = result + ADS_UF_TEMP_DUPLICATE_ACCOUNT
        If User.NormalAccount = True Then result = result + ADS_UF_NORMAL_ACCOUNT
        If User.InterDomainTrustAccount = True Then result = result + ADS_UF_INTERDOMAIN_TRUST_ACCOUNT
        If User.WorkstationTrustAccount = True Then result = result + ADS_UF_WORKSTATION_TRUST_ACCOUNT
        If User.ServerTrustAccount = True Then result = result + ADS_UF_SERVER_TRUST_ACCOUNT
        If User.DontExpirePassword = True Then result = result + ADS_UF_DONT_EXPIRE_PASSWD
        If User.MnsLogonAccount = True Then result = result + ADS_UF_MNS_LOGON_ACCOUNT
        If User.SmartCardRequired = True Then result = result + ADS_UF_SMARTCARD_REQUIRED
        If User.TrustedForDelegation = True Then result = result + ADS_UF_TRUSTED_FOR_DELEGATION
        If User.NotDelegated = True Then result = result + ADS_UF_NOT_DELEGATED
        If User.UseDesKeyOnly = True Then result = result + ADS_UF_USE_DES_KEY_ONLY
        If User.DontReqPreAuth = True Then result = result + ADS_UF_DONT_REQUIRE_PREAUTH
        If User.PasswordExpired = True Then result = result + ADS_UF_PASSWORD_EXPIRED
        If User.TrustedToAuthForDelegation = True Then result = result + ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION
        ' The Reserved fields restore the four unnamed bits stored by GetUserAccountControl, so
        ' those bits survive a decode followed by an encode.
        If User.Reserved4 = True Then result = result + &H4
        If User.Reserved1024 = True Then result = result + &H400
        If User.Reserved16384 = True Then result = result + &H4000
        If User.Reserved32768 = True Then result = result + &H8000
        Return result

    End Function
End Class

''' <summary>
''' Row type for Computers.List. Tagged properties take their values from the named directory
''' attributes. UserAccount has no tag and is filled from UserAccountInt only by
''' Computers.List(Value, Sort).
''' </summary>
Public Class ComputersListItem
    Private _Name As String
    <ADAttribute("CN")> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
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
    Private _Guid As String
    <ADAttribute("Guid")> Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property
    Private _DNS As String
    <ADAttribute("dNSHostName")> Public Property DNS() As String
        Get
            Return _DNS
        End Get
        Set(ByVal value As String)
            _DNS = value
        End Set
    End Property
    Private _UserAccountControlInt As Integer
    <ADAttribute("userAccountControl")> Public Property UserAccountInt() As Integer
        Get
            Return _UserAccountControlInt
        End Get
        Set(ByVal value As Integer)
            _UserAccountControlInt = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a new object, so UserAccount is not Nothing unless a caller sets it so, even when
    ''' the decoding overload was not used.
    ''' </summary>
    Private _UserAccountControl As New UserAccountControl
    Public Property UserAccount() As UserAccountControl
        Get
            Return _UserAccountControl
        End Get
        Set(ByVal value As UserAccountControl)
            _UserAccountControl = value
        End Set
    End Property
    Private _Description As String
    <ADAttribute("description")> Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _OperatingSystem As String
    <ADAttribute("operatingSystem")> Public Property OperatingSystem() As String
        Get
            Return _OperatingSystem
        End Get
        Set(ByVal value As String)
            _OperatingSystem = value
        End Set
    End Property

End Class

''' <summary>
''' Row type for Computers.ListWithIP. IPAddress has no tag and holds either the text from
''' CheckStatus or N/A.
''' </summary>
Public Class ComputersListWithIPItem
    Private _Name As String
    <ADAttribute("CN")> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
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
    Private _Guid As String
    <ADAttribute("Guid")> Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property
    Private _DNS As String
    <ADAttribute("dNSHostName")> Public Property DNS() As String
        Get
            Return _DNS
        End Get
        Set(ByVal value As String)
            _DNS = value
        End Set
    End Property
    Private _IPAddress As String
    Public Property IPAddress() As String
        Get
            Return _IPAddress
        End Get
        Set(ByVal value As String)
            _IPAddress = value
        End Set
    End Property

End Class

''' <summary>
''' Details of one disk, with every value, FreeSpace and Size included, held as a string.
''' </summary>
Public Class DisksListItem
    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _FreeSpace As String
    Public Property FreeSpace() As String
        Get
            Return _FreeSpace
        End Get
        Set(ByVal value As String)
            _FreeSpace = value
        End Set
    End Property

    Private _Size As String
    Public Property Size() As String
        Get
            Return _Size
        End Get
        Set(ByVal value As String)
            _Size = value
        End Set
    End Property

    Private _FreeSpaceS As String
    Public Property FreeSpaceS() As String
        Get
            Return _FreeSpaceS
        End Get
        Set(ByVal value As String)
            _FreeSpaceS = value
        End Set
    End Property

    Private _SizeS As String
    Public Property SizeS() As String
        Get
            Return _SizeS
        End Get
        Set(ByVal value As String)
            _SizeS = value
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Private _FileSystem As String
    Public Property FileSystem() As String
        Get
            Return _FileSystem
        End Get
        Set(ByVal value As String)
            _FileSystem = value
        End Set
    End Property

    Private _VolumeName As String
    Public Property VolumeName() As String
        Get
            Return _VolumeName
        End Get
        Set(ByVal value As String)
            _VolumeName = value
        End Set
    End Property
End Class

''' <summary>
''' One installed program as read by Computers.SoftwareList. Name is never empty on items that
''' method returns, while Version and Publisher may be Nothing.
''' </summary>
Public Class SoftwareListItem
    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Version As String
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(ByVal value As String)
            _Version = value
        End Set
    End Property

    Private _Publisher As String
    Public Property Publisher() As String
        Get
            Return _Publisher
        End Get
        Set(ByVal value As String)
            _Publisher = value
        End Set
    End Property
End Class
