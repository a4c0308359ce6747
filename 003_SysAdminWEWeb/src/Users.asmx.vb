Imports SysAdmin.AD
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services

''' <summary>
''' Publishes user listing, detail, edit, create, delete and count operations. Every method requires
''' Authentication.IsValid on the request user.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class UsersService
    Inherits System.Web.Services.WebService

    <WebMethod()> Public Function GetUsers(ByVal Value As String, ByVal Sort As String
        ) As List(Of UsersListItem)

        Dim UserList As New List(Of UsersListItem)

        If Authentication.IsValid(Context.User) Then
            ' The key is "Users", Value and Sort joined with no separator. On a miss, Users.List
            ' fills it. An unauthenticated caller gets the empty list from above, and the cache is
            ' not touched.
            If IsNothing(Context.Cache("Users" & Value & Sort)) Then
                Dim Users As New Users
                UserList = Users.List(Value, Sort)
                Context.Cache("Users" & Value & Sort) = UserList
            Else
                UserList = Context.Cache("Users" & Value & Sort)
            End If
        End If
        Return UserList
    End Function

    <WebMethod()> Public Function GetUserProperties(ByVal GuidId As String) As UserProperties
        Dim UserProperties As New UserProperties

        ' Details are read fresh on each call and never cached.
        If Authentication.IsValid(Context.User) Then
            Dim Users As New Users
            UserProperties = Users.Detail(GuidId)
        End If
        Return UserProperties
    End Function

    <WebMethod()> Public Sub SetUserProperties(ByVal GuidId As String, ByVal user As UserProperties)
        If Authentication.IsValid(Context.User) Then
            Dim Users As New Users
            Users.Edit(GuidId, user)
            ' This runs only after Edit completes. An exception from Edit skips it.
            DirectoryCache.Clear()
        End If
    End Sub

    ''' <summary>
    ''' When authentication fails, the function's return variable is never assigned. The caller then
    ''' receives the default value of Users.CreateUserErrors.
    ''' </summary>
    <WebMethod()> Public Function CreateUser(ByVal Path As String, ByVal User As UserProperties, ByVal UserPassword As String) As Users.CreateUserErrors
        If Authentication.IsValid(Context.User) Then
            Dim Users As New Users
            CreateUser = Users.Create(Path, User, UserPassword)
            ' Reached only when Users.Create returns rather than throws.
            DirectoryCache.Clear()
        End If
    End Function

    <WebMethod()> Public Sub DeleteUser(ByVal GuidId As String)
        If Authentication.IsValid(Context.User) Then
            Dim Users As New Users
            Users.Delete(GuidId)
            ' Skipped if Delete throws, as with the other write methods.
            DirectoryCache.Clear()
        End If
    End Sub
    <WebMethod()> Public Function GetUsersCount(ByVal Value As String) As Integer
        Dim UsersCount As Integer

        If Authentication.IsValid(Context.User) Then
            ' Counts are cached under "UsersCount" plus Value, separately from the lists. An
            ' unauthenticated call returns 0.
            If IsNothing(Context.Cache("UsersCount" & Value)) Then
                UsersCount = ADT(Of UsersListItem).Count(Value)
                Context.Cache("UsersCount" & Value) = UsersCount
            Else
                UsersCount = Context.Cache("UsersCount" & Value)
            End If
        End If
        Return UsersCount
    End Function

End Class
