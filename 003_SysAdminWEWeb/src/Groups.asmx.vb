Imports SysAdmin.AD
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services

''' <summary>
''' Publishes group listing, detail, edit, delete and count operations. Every method checks
''' Authentication.IsValid on the request user before doing any work.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class GroupsService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' An unauthenticated caller gets the empty list created here. Otherwise the list comes from
    ''' Context.Cache, or from Groups.List on a cache miss.
    ''' </summary>
    <WebMethod()> Public Function GetGroups(ByVal Value As String, ByVal Sort As String) As List(Of GroupsListItem)
        Dim GroupList As New List(Of GroupsListItem)
        If Authentication.IsValid(Context.User) Then
             ' The key joins the strings with no separator. So Value "ab" with Sort "c" and Value
             ' "a" with Sort "bc" both map to the key "Groupsabc".
             If IsNothing(Context.Cache("Groups" & Value & Sort)) Then
                Dim Groups As New Groups
                GroupList = Groups.List(Value, Sort)
                Context.Cache("Groups" & Value & Sort) = GroupList
             Else
                GroupList = Context.Cache("Groups" & Value & Sort)
            End If
        End If
        Return GroupList
    End Function

    <WebMethod()> Public Function GetGroupProperties(ByVal GuidId As String) As GroupProperties
        Dim GroupProperties As New GroupProperties
        ' Details are never cached, so each call reaches Groups.Detail. Unauthenticated callers
        ' receive the unfilled GroupProperties constructed above.
        If Authentication.IsValid(Context.User) Then
            Dim Groups As New Groups
            GroupProperties = Groups.Detail(GuidId)
        End If
        Return GroupProperties
    End Function


    <WebMethod()> Public Sub SetGroupProperties(ByVal GuidId As String, ByVal group As GroupProperties)
        If Authentication.IsValid(Context.User) Then
            Dim Groups As New Groups
            Groups.Edit(GuidId, group)
            ' This runs only after Edit returns. If Edit throws, DirectoryCache.Clear is never
            ' reached.
            DirectoryCache.Clear()
         End If
    End Sub

    <WebMethod()> Public Sub DeleteGroup(ByVal GuidId As String)
        If Authentication.IsValid(Context.User) Then
            Dim Groups As New Groups
            Groups.Delete(GuidId)
            ' As with the edit, this is reached only when Delete completes without throwing.
            DirectoryCache.Clear()
         End If
    End Sub

    <WebMethod()> Public Function GetGroupsCount(ByVal Value As String) As Integer
        Dim GroupsCount As Integer
        If Authentication.IsValid(Context.User) Then
           ' Counts are cached apart from lists, under "GroupsCount" plus Value, with no Sort
           ' involved. An unauthenticated call returns the Integer default of 0.
           If IsNothing(Context.Cache("GroupsCount" & Value)) Then
                GroupsCount = ADT(Of GroupsListItem).Count(Value)
                Context.Cache("GroupsCount" & Value) = GroupsCount
            Else
                GroupsCount = Context.Cache("GroupsCount" & Value)
            End If
        End If
        Return GroupsCount
    End Function
End Class
