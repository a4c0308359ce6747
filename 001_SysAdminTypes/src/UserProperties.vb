' Holds every editable detail of one user, grouped into general, logon, group, address, telephone,
' notes, photo and organisation fields. Each property tagged with an ADAttribute name can be
' matched to its directory attribute by code reading the tags. Untagged properties such as
' UserAccount, UserMustChangePasswordAtNextLogon and PrimaryGroupPath are not filled that way and
' must be set directly. The constructor makes sure the collection and flag object exist, so
' callers can add to them without checking for Nothing.
Imports System.Collections.Generic

Public Class UserProperties

#Region "Properties"

    ' General
    <ADAttribute("Guid")>
    Public Property Guid() As String

    <ADAttribute("CN")>
    Public Property Name() As String

    <ADAttribute("sAMAccountName")>
    Public Property AccountName() As String

    <ADAttribute("displayName")>
    Public Property DisplayName() As String

    <ADAttribute("description")>
    Public Property Description() As String

    ' Logon
    <ADAttribute("profilePath")>
    Public Property ProfilePath() As String

    <ADAttribute("scriptPath")>
    Public Property LogonScript() As String

    <ADAttribute("homeDirectory")>
    Public Property HomeDirectory() As String

    <ADAttribute("homeDrive")>
    Public Property HomeDrive() As String

    ''' <summary>
    ''' Raw account-control value. UserAccount is a separate object, and nothing here keeps the two
    ''' consistent.
    ''' </summary>
    <ADAttribute("userAccountControl")>
    Public Property UserAccountInt() As Integer

    Public Property UserAccount() As UserAccountControl

    ' Group
    <ADAttribute("distinguishedName")>
    Public Property DistinguishedName() As String

    ''' <summary>
    ''' Mapped to "memberOf" and holds one string per entry. It starts empty, not Nothing.
    ''' </summary>
    <ADAttribute("memberOf")>
    Public Property MemberOf() As List(Of String)

    ' Address
    <ADAttribute("givenName")>
    Public Property FirstName() As String

    <ADAttribute("initials")>
    Public Property Initials() As String

    <ADAttribute("sn")>
    Public Property LastName() As String

    <ADAttribute("physicalDeliveryOfficeName")>
    Public Property Office() As String

    <ADAttribute("telephoneNumber")>
    Public Property Telephone() As String

    <ADAttribute("mail")>
    Public Property EMail() As String

    <ADAttribute("wWWHomePage")>
    Public Property HomePage() As String

    ' Account
    Public Property UserMustChangePasswordAtNextLogon() As Boolean

    ''' <summary>
    ''' Integer identifier of the primary group. The readable path of that group lives in
    ''' PrimaryGroupPath, which is untagged and filled separately.
    ''' </summary>
    <ADAttribute("primaryGroupID")>
    Public Property PrimaryGroupID() As Integer

    Public Property PrimaryGroupPath() As String

    ' Adresse
    <ADAttribute("streetAddress")>
    Public Property Street() As String

    <ADAttribute("postOfficeBox")>
    Public Property POBox() As String

    <ADAttribute("l")>
    Public Property City() As String

    <ADAttribute("st")>
    Public Property State() As String

    <ADAttribute("postalCode")>
    Public Property PostalCode() As String

    <ADAttribute("co")>
    Public Property Country() As String

    <ADAttribute("c")>
    Public Property CountryCode() As String

    ' Telephones
    <ADAttribute("homePhone")>
    Public Property HomePhone() As String

    <ADAttribute("pager")>
    Public Property Pager() As String

    <ADAttribute("mobile")>
    Public Property Mobile() As String

    <ADAttribute("facsimileTelephoneNumber")>
    Public Property Fax() As String

    <ADAttribute("ipPhone")>
    Public Property IPPhone() As String

    ' Notizen
    <ADAttribute("info")>
    Public Property Info() As String

    ' Photo
    <ADAttribute("thumbnailPhoto")>
    Public Property Photo() As Byte()

    ' Organisation
    <ADAttribute("title")>
    Public Property Title() As String

    <ADAttribute("department")>
    Public Property Department() As String

    <ADAttribute("company")>
    Public Property Company() As String

    <ADAttribute("manager")>
    Public Property Manager() As String


#End Region

#Region "Methods"

#End Region

    ''' <summary>
    ''' Starts each new user with an empty flag set, an empty group list and no forced password
    ''' change.
    ''' </summary>
    Public Sub New()
        UserAccount = New UserAccountControl
        MemberOf = New List(Of String)
        ' Has the same value as the Boolean default. It is set here only so the starting state is
        ' stated in the code.
        UserMustChangePasswordAtNextLogon = False
    End Sub
End Class
