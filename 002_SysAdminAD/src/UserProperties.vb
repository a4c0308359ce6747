''' <summary>
''' Carries every detail of one directory user. Users.Detail fills it through ADT(Of
''' UserProperties).GetProperties, and Users.Edit writes most fields back with the same attribute
''' names that appear in the ADAttribute tags. Three properties have no tag and are not read as
''' attributes. UserAccount is decoded from UserAccountInt, PrimaryGroupPath is looked up from
''' PrimaryGroupID, and UserMustChangePasswordAtNextLogon only triggers a pwdLastSet write.
''' </summary>
Public Class UserProperties
    <ADAttribute("Guid")> _
    Public Property Guid As String
    <ADAttribute("CN")> _
    Public Property Name As String
    <ADAttribute("sAMAccountName")> _
    Public Property AccountName As String
    <ADAttribute("displayName")> _
    Public Property DisplayName As String
    <ADAttribute("description")> _
    Public Property Description As String
    <ADAttribute("profilePath")> _
    Public Property ProfilePath As String
    <ADAttribute("scriptPath")> _
    Public Property LogonScript As String
    <ADAttribute("homeDirectory")> _
    Public Property HomeDirectory As String
    <ADAttribute("homeDrive")> _
    Public Property HomeDrive As String
    <ADAttribute("userAccountControl")> _
    Public Property UserAccountInt As Integer
    ''' <summary>
    ''' Starts as a fresh all-False instance that Detail replaces with the flags decoded from
    ''' UserAccountInt. Edit encodes this object back and never writes UserAccountInt itself.
    ''' </summary>
    Public Property UserAccount As New UserAccountControl
    <ADAttribute("distinguishedName")> _
    Public Property DistinguishedName As String
    <ADAttribute("memberOf")>
    Public Property MemberOf As New List(Of String)
    <ADAttribute("givenName")>
    Public Property FirstName As String
    <ADAttribute("initials")>
    Public Property Initials As String
    <ADAttribute("sn")>
    Public Property LastName As String
    <ADAttribute("physicalDeliveryOfficeName")>
    Public Property Office As String
    <ADAttribute("telephoneNumber")>
    Public Property Telephone As String
    <ADAttribute("mail")>
    Public Property EMail As String
    <ADAttribute("wWWHomePage")>
    Public Property HomePage As String
    ''' <summary>
    ''' Not read from the directory, so it is False after Detail. When True, Edit and Create write
    ''' pwdLastSet as 0.
    ''' </summary>
    Public Property UserMustChangePasswordAtNextLogon As Boolean = False
    <ADAttribute("primaryGroupID")>
    Public Property PrimaryGroupID As Integer
    ''' <summary>
    ''' Filled by Detail from PrimaryGroupID through AD.GetGroupPathByPrimaryGroupToken; Edit does
    ''' not write it back.
    ''' </summary>
    Public Property PrimaryGroupPath As String
    <ADAttribute("streetAddress")>
    Public Property Street As String
    <ADAttribute("postOfficeBox")>
    Public Property POBox As String
    <ADAttribute("l")>
    Public Property City As String
    <ADAttribute("st")>
    Public Property State As String
    <ADAttribute("postalCode")>
    Public Property PostalCode As String
    <ADAttribute("co")>
    Public Property Country As String
    <ADAttribute("c")>
    Public Property CountryCode As String
    <ADAttribute("homePhone")>
    Public Property HomePhone As String
    <ADAttribute("pager")>
    Public Property Pager As String
    <ADAttribute("mobile")>
    Public Property Mobile As String
    <ADAttribute("facsimileTelephoneNumber")>
    Public Property Fax As String
    <ADAttribute("ipPhone")>
    Public Property IPPhone As String
    <ADAttribute("info")>
    Public Property Info As String
    <ADAttribute("title")>
    Public Property Title As String
    <ADAttribute("department")>
    Public Property Department As String
    <ADAttribute("company")>
    Public Property Company As String
    <ADAttribute("manager")>
    Public Property Manager As String
    <ADAttribute("thumbnailPhoto")>
    Public Property Photo As Byte()

End Class
