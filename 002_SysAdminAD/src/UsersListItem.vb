''' <summary>
''' Holds the summary fields of one user row from the Users listing methods, each tagged with its
''' ADAttribute name.
''' </summary>
Public Class UsersListItem
    <ADAttribute("CN")> _
    Public Property Name As String
    <ADAttribute("sAMAccountName")> _
    Public Property AccountName As String
    <ADAttribute("Path")>
    Public Property Path As String

    <ADAttribute("Guid")> _
    Public Property Guid As String

    <ADAttribute("displayName")> _
    Public Property DisplayName As String
    <ADAttribute("userAccountControl")> _
    Public Property UserAccountInt As Integer
    ''' <summary>
    ''' Only Users.List(Value, Sort) decodes this from UserAccountInt; List() and ListByManager
    ''' leave it as a fresh all-False instance.
    ''' </summary>
    Public Property UserAccount As New UserAccountControl

    <ADAttribute("manager")>
    Public Property Manager As String
    <ADAttribute("description")> _
    Public Property Description As String
    <ADAttribute("title")> _
    Public Property Title As String
    <ADAttribute("department")> _
    Public Property Department As String
End Class
