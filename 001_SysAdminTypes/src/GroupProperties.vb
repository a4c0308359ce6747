' Holds one group's detail properties, each tagged with its directory attribute name for
' tag-driven mapping.
Imports System.Collections.Generic

Public Class GroupProperties

#Region "Properties"
    <ADAttribute("Guid")>
    Public Property Guid() As String

    <ADAttribute("CN")>
    Public Property Name() As String

    <ADAttribute("description")>
    Public Property Description() As String

    <ADAttribute("groupType")>
    Public Property GroupType() As Integer

    <ADAttribute("distinguishedName")>
    Public Property DistinguishedName() As String

    <ADAttribute("mail")>
    Public Property EMail() As String

    <ADAttribute("info")>
    Public Property Info() As String

    ''' <summary>
    ''' Mapped to "member", despite its name. It starts as an empty list from the constructor rather
    ''' than Nothing.
    ''' </summary>
    <ADAttribute("member")>
    Public Property MemberOf() As List(Of String)

#End Region

    Public Sub New()
        MemberOf = New List(Of String)
    End Sub
End Class
