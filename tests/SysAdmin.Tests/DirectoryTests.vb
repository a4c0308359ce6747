Imports SysAdmin.AD

''' <summary>
''' The directory library against the seeded Samba domain controller.
''' </summary>
Public Class DirectoryTests

    Private Const Staff As String = "LDAP://OU=Staff,DC=example,DC=local"
    Private Const JohnSmith As String = "CN=John Smith,OU=Staff,DC=example,DC=local"

    ''' <summary>
    ''' The login is the name lower-cased with its spaces removed, so "Create Test" becomes
    ''' "createtest". Setting NormalAccount marks the account as an ordinary user account.
    ''' </summary>
    Private Shared Function NewUser(Name As String) As UserProperties
        Dim user As New UserProperties
        user.Name = Name
        user.AccountName = Name.Replace(" ", "").ToLower
        user.DisplayName = Name
        user.UserAccount.NormalAccount = True
        Return user
    End Function

    ''' <summary>
    ''' Create must report None. The new object is then found by name and its path turned into the
    ''' Guid string that Detail, Edit and Delete take. Two users with the same name would make the
    ''' FindObject lookup ambiguous.
    ''' </summary>
    Private Shared Function CreateUser(Name As String) As String
        Dim users As New Users
        Assert.Equal(Users.CreateUserErrors.None, users.Create(Staff, NewUser(Name), "Str0ng!Passw0rd"))
        Return AD.ConvertPathToGuid(AD.FindObject(Name, "user"))
    End Function

    <Fact>
    Public Sub UsersListAndListByManager()
        ' The seeded user is matched on both display name and login, so the login attribute is
        ' read correctly as well as the name.
        Dim all = New Users().List()
        Assert.Contains(all, Function(u) u.Name = "Jane Doe" AndAlso u.AccountName = "jdoe")
        ' List() leaves the untagged flags as a new item has them: all False.
        Dim jane = all.First(Function(u) u.Name = "Jane Doe")
        Assert.NotNull(jane.UserAccount)
        Assert.False(jane.UserAccount.NormalAccount)

        ' ListByManager takes the manager's full LDAP path, and the two reports are expected in
        ' name order.
        Dim managed = New Users().ListByManager("LDAP://" & JohnSmith)
        Assert.Equal(New String() {"Bob Brown", "Jane Doe"}, managed.Select(Function(u) u.Name).ToArray)
        ' An empty manager path selects users that have no manager. The seeded manager has none,
        ' while that manager's report does.
        Dim unmanaged = New Users().ListByManager("")
        Assert.Contains(unmanaged, Function(u) u.Name = "John Smith")
        Assert.DoesNotContain(unmanaged, Function(u) u.Name = "Jane Doe")
    End Sub

    <Fact>
    Public Sub CreateGivesEachOutcome()
        Dim users As New Users
        ' The None outcome is checked inside CreateUser. The object is deleted at once so the test
        ' can run again without hitting UserExists.
        users.Delete(CreateUser("Create Test"))
        ' A new name with a taken login (Jane Doe's) adds nothing.
        Dim taken As UserProperties = NewUser("Janet Doe")
        taken.AccountName = "jdoe"
        Assert.Equal(Users.CreateUserErrors.UserExists, users.Create(Staff, taken, "Str0ng!Passw0rd"))
        ' FindObject returns String.Empty when nothing matches, and that is how the test checks
        ' that no object was left behind.
        Assert.Equal(String.Empty, AD.FindObject("Janet Doe", "user"))
        ' A refused password removes the new object again.
        Assert.Equal(Users.CreateUserErrors.PasswordBad, users.Create(Staff, NewUser("Short Password"), "abc"))
        Assert.Equal(String.Empty, AD.FindObject("Short Password", "user"))
        ' A parent container that does not exist falls into the catch-all Other outcome rather
        ' than one of the named ones.
        Assert.Equal(Users.CreateUserErrors.Other, users.Create("LDAP://OU=Missing,DC=example,DC=local", NewUser("Nowhere"), "Str0ng!Passw0rd"))
    End Sub

    <Fact>
    Public Sub DetailEditAndResetPassword()
        Dim users As New Users
        Dim guid As String = CreateUser("Edit Test")
        ' Finally deletes the user even when an assertion fails, so a rerun does not collide with
        ' a leftover "Edit Test".
        Try
            Dim user As UserProperties = users.Detail(guid)
            ' A user created through Users.Create is expected to have Domain Users as its primary
            ' group, returned as a full LDAP path.
            Assert.Equal("LDAP://CN=Domain Users,CN=Users,DC=example,DC=local", user.PrimaryGroupPath)
            Assert.True(user.UserAccount.NormalAccount)
            user.Title = "Clerk"
            user.Manager = JohnSmith
            user.UserAccount.AccountDisable = True
            user.MemberOf = New List(Of String) From {"CN=Sales,OU=Staff,DC=example,DC=local"}
            ' Title, Manager, the disable flag and group membership are all written by one Edit
            ' call and checked together after a fresh Detail.
            users.Edit(guid, user)

            user = users.Detail(guid)
            Assert.Equal("Clerk", user.Title)
            Assert.Equal(JohnSmith, user.Manager)
            Assert.True(user.UserAccount.AccountDisable)
            Assert.Equal(New String() {"CN=Sales,OU=Staff,DC=example,DC=local"}, user.MemberOf.ToArray)

            ' One group removed and another added in the same edit.
            user.MemberOf = New List(Of String) From {"CN=Managers,OU=Staff,DC=example,DC=local"}
            ' Setting Title to an empty string should clear the attribute, so the next Detail
            ' reads it back as Nothing rather than "".
            user.Title = ""
            users.Edit(guid, user)
            user = users.Detail(guid)
            Assert.Equal(New String() {"CN=Managers,OU=Staff,DC=example,DC=local"}, user.MemberOf.ToArray)
            Assert.Null(user.Title)

            users.ResetPassword(guid, "N3w!Passw0rd")
            ' After a reset, pwdLastSet is expected to be 0, the directory's mark that the
            ' password must be changed at next logon. GetProperty reads it fresh from a new entry.
            Assert.Equal(0L, AD.GetProperty(AD.GetDirectoryEntry(AD.ConvertGuidToPath(guid)), "pwdLastSet"))
            ' The directory refuses a three-character password. ThrowsAny accepts any exception
            ' type, since the error surfaces from the directory call.
            Assert.ThrowsAny(Of Exception)(Sub() users.ResetPassword(guid, "abc"))
        Finally
            users.Delete(guid)
        End Try
    End Sub

    <Fact>
    Public Sub ComputersListWithIPAndCheckStatus()
        Dim computers As New Computers
        ' Only WS-prefixed computers are compared, so other computers in the domain do not affect
        ' the expected order WS01, WS02.
        Assert.Equal(New String() {"WS01", "WS02"}, computers.List().Where(Function(c) c.Name.StartsWith("WS")).Select(Function(c) c.Name).ToArray)
        Dim withIP = computers.ListWithIP()
        ' ListWithIP is expected to give WS01 the same address that CheckStatus resolves for this
        ' machine, and "N/A" to WS02, which has no address.
        Assert.Equal(computers.CheckStatus("localhost"), withIP.First(Function(c) c.Name = "WS01").IPAddress)
        Assert.Equal("N/A", withIP.First(Function(c) c.Name = "WS02").IPAddress)
        ' The .invalid top-level domain never resolves, so CheckStatus must return Nothing instead
        ' of an address.
        Assert.Null(computers.CheckStatus("ws02.invalid"))
    End Sub

    <Fact>
    Public Sub ComputerDetailAndEdit()
        Dim computers As New Computers
        ' List takes an LDAP filter and a sort attribute. Single also asserts that exactly one
        ' computer matches.
        Dim ws01 = computers.List("(&(objectCategory=computer)(cn=WS01))", "CN").Single
        Assert.True(ws01.UserAccount.WorkstationTrustAccount)
        Dim computer As ComputerProperties = computers.Detail(ws01.Guid)
        ' canonicalName is a constructed attribute in domain/container/name form. Detail is
        ' expected to return it.
        Assert.Equal("example.local/Workstations/WS01", computer.CanonicalName)
        computer.Location = "Room 1"
        computers.Edit(ws01.Guid, computer)
        Assert.Equal("Room 1", computers.Detail(ws01.Guid).Location)
    End Sub

    <Fact>
    Public Sub GroupsContainersAndMails()
        ' For a group, MemberOf is expected to hold the group's members: two for Sales and only
        ' the seeded manager for Managers.
        Dim sales As GroupProperties = New Groups().DetailByPath("LDAP://CN=Sales,OU=Staff,DC=example,DC=local")
        Assert.Equal("Sales team", sales.Description)
        Assert.Equal(2, sales.MemberOf.Count)
        Dim managers As GroupProperties = New Groups().DetailByPath("LDAP://CN=Managers,OU=Staff,DC=example,DC=local")
        Assert.Equal(New String() {JohnSmith}, managers.MemberOf.ToArray)

        Dim containers = New Containers().List()
        Dim names = containers.Select(Function(c) c.Name).ToList
        ' Container names must come back in ordinal order. The test checks this by comparing the
        ' list with an ordinally sorted copy of itself.
        Assert.Equal(names.OrderBy(Function(n) n, StringComparer.Ordinal).ToList, names)
        ' Type is the directory class of each container, so an OU, the builtin domain and a plain
        ' container each give a different value.
        Assert.Equal("organizationalUnit", containers.First(Function(c) c.Name = "Staff").Type)
        Assert.Equal("builtinDomain", containers.First(Function(c) c.Name = "Builtin").Type)
        Assert.Equal("container", containers.First(Function(c) c.Name = "Users").Type)

        ' ListMails returns only users that have a mail address, ordered by name.
        Dim mails = ADT(Of UsersListItem).ListMails()
        Assert.Equal(New String() {"Jane Doe", "John Smith"}, mails.Select(Function(u) u.Name).ToArray)
    End Sub

    <Fact>
    Public Sub AccountControlFlagsRoundTrip()
        Dim users As New Users
        Dim computers As New Computers
        ' 66050 = 65536 + 512 + 2, the well-known flags for a password that never expires, a
        ' normal account and a disabled account. Lockout (16) is not set.
        Dim flags As UserAccountControl = users.GetUserAccountControl(66050)
        Assert.True(flags.NormalAccount AndAlso flags.AccountDisable AndAlso flags.DontExpirePassword)
        Assert.False(flags.Lockout)
        Assert.Equal(66050, users.SetUserAccountControl(flags))
        ' The reserved bits are carried through a read and write.
        Assert.Equal(4096 + 2 + 4 + 1024, computers.SetUserAccountControl(computers.GetUserAccountControl(4096 + 2 + 4 + 1024)))
        ' 4098 = 4096 + 2, a disabled workstation trust account.
        Assert.True(computers.GetUserAccountControl(4098).WorkstationTrustAccount)
    End Sub

    <Fact>
    Public Sub ConfigurationDefaultsAndRoundTrip()
        ' The settings tree is deleted first, with the missing-key error turned off, so Load sees
        ' no stored values and falls back to its default of 5000.
        Dim software = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software")
        software.DeleteSubKeyTree("SeltaZo", False)
        Dim configuration As New Configuration
        Assert.Equal(5000, configuration.Load().SearchSizeLimit)

        ' The test creates the settings key before calling Save and closes the handle right away.
        software.CreateSubKey("SeltaZo\SysAdmin\3").Close()
        Try
            Dim settings As New SettingItems
            settings.Maximized = True
            settings.SearchSizeLimit = 4000
            settings.MailboxesPreset = 2
            settings.PathInventory = "/srv/inventory"
            configuration.Save(settings)
            Dim loaded As SettingItems = configuration.Load()
            ' Maximized is passed through CBool, so the test only requires that the loaded value
            ' converts back to True.
            Assert.True(CBool(loaded.Maximized))
            Assert.Equal(4000, loaded.SearchSizeLimit)
            Assert.Equal(2, loaded.MailboxesPreset)
            Assert.Equal("/srv/inventory", loaded.PathInventory)
        Finally
            ' The settings tree is removed again so later runs of this test start from the
            ' defaults.
            software.DeleteSubKeyTree("SeltaZo", False)
        End Try
    End Sub

    <Fact>
    Public Sub DirectoryOperations()
        ' CreateObject adds bare directory objects with no password or account flags, going around
        ' Users.Create. It returns their Guid strings.
        Dim userGuid As String = AD.CreateObject(Staff, "Ops User", "user")
        Dim groupGuid As String = AD.CreateObject(Staff, "Ops Group", "group")
        Try
            Dim path As String = AD.FindObject("Ops User", "user")
            Dim dn As String = "CN=Ops User,OU=Staff,DC=example,DC=local"
            ' FindObject returns the full LDAP path, prefix included, not a bare distinguished
            ' name.
            Assert.Equal("LDAP://" & dn, path)
            ' Turning a Guid into a path and back must give the same Guid, so either form can
            ' address the object.
            Assert.Equal(userGuid, AD.ConvertPathToGuid(AD.ConvertGuidToPath(userGuid)))
            Assert.True(AD.IsExists("Ops Group", "group", "cn"))
            Assert.False(AD.IsExists("No Such Group", "group", "cn"))
            Assert.Equal("John Smith", AD.GetManageName(JohnSmith))

            AD.InvokeSet(userGuid, "description", "Operations")
            ' An attribute with two values is read back as a List(Of String) of two items, not as
            ' a single value.
            AD.InvokeSetListString(userGuid, "url", New List(Of String) From {"http://a.example", "http://b.example"})
            AD.InvokeSetBytes(userGuid, "thumbnailPhoto", New Byte() {1, 2, 3})
            AD.Invoke(userGuid, "SetPassword", "Str0ng!Passw0rd")
            ' One entry is reused for every read. GetProperty refreshes that attribute each time,
            ' so writes made through other entries are still seen.
            Dim entry = AD.GetDirectoryEntry(path)
            Assert.Equal("Operations", AD.GetProperty(entry, "description"))
            Assert.Equal(2, CType(AD.GetProperty(entry, "url"), List(Of String)).Count)
            Assert.Equal(New Byte() {1, 2, 3}, AD.GetProperty(entry, "thumbnailPhoto"))
            ' Nothing clears both the string and the binary attribute, which then read back as
            ' Nothing.
            AD.InvokeSet(userGuid, "description", Nothing)
            AD.InvokeSetBytes(userGuid, "thumbnailPhoto", Nothing)
            Assert.Null(AD.GetProperty(entry, "description"))
            Assert.Null(AD.GetProperty(entry, "thumbnailPhoto"))

            Dim group = AD.GetDirectoryEntry(AD.ConvertGuidToPath(groupGuid))
            ' MemberOfAdd takes the member as a plain distinguished name and the group without a
            ' prefix.
            AD.MemberOfAdd(dn, "CN=Ops Group,OU=Staff,DC=example,DC=local")
            ' With one member, GetProperty returns that single string rather than a list.
            Assert.Equal(dn, AD.GetProperty(group, "member"))
            AD.MemberOfDelete(dn, "CN=Ops Group,OU=Staff,DC=example,DC=local")
            Assert.Null(AD.GetProperty(group, "member"))
            ' The token read from the new group must lead the token search back to this same
            ' group's path.
            Dim token As Integer = CInt(AD.GetProperty(group, "primaryGroupToken"))
            Assert.Equal("LDAP://CN=Ops Group,OU=Staff,DC=example,DC=local", AD.GetGroupPathByPrimaryGroupToken(token))

            ' Move takes full paths for both the object and the target container, and FindObject
            ' then returns the new location.
            AD.Move(path, "LDAP://OU=Workstations,DC=example,DC=local")
            Assert.Equal("LDAP://CN=Ops User,OU=Workstations,DC=example,DC=local", AD.FindObject("Ops User", "user"))
        Finally
            ' Delete removes each object together with anything under it. The final FindObject
            ' check confirms the user is gone.
            AD.Delete(userGuid)
            AD.Delete(groupGuid)
        End Try
        Assert.Equal(String.Empty, AD.FindObject("Ops User", "user"))
    End Sub

End Class
