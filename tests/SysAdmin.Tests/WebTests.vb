Imports SysAdmin.AD

''' <summary>
''' The web services as a signed-in administrator calls them, on the host that stubs/web/start
''' runs in front of the seeded domain controller.
''' </summary>
Public Class WebTests

    Private Const Staff As String = "LDAP://OU=Staff,DC=example,DC=local"
    Private Const JohnSmith As String = "CN=John Smith,OU=Staff,DC=example,DC=local"

    ''' <summary>
    ''' Names reads each item's Name child in the services' namespace. An item without one gives
    ''' Nothing.
    ''' </summary>
    Private Shared Function Names(Result As XElement) As String()
        Return Result.Elements.Select(Function(e) Value(e, "Name")).ToArray
    End Function

    ''' <summary>
    ''' What a list method of Service (GetUsers, GetComputers, GetGroups) gives for Filter.
    ''' </summary>
    Private Shared Function Listed(Service As String, Method As String, Filter As String) As XElement
        ' Every list call sorts by CN, so the expected name arrays can be written in alphabetical
        ' order.
        Return Post(Admin, Service, Method, "Value", Filter, "Sort", "CN")
    End Function

    ''' <summary>
    ''' Calls ActiveDirectoryService over SOAP: paths such as "LDAP://&lt;GUID=...&gt;" don't pass
    ''' the request validation of HTTP POST.
    ''' </summary>
    Private Shared Function Directory(Method As String, ParamArray Fields() As String) As String
        ' Each field becomes its own element in the services' namespace. XElement escapes the
        ' text, so angle brackets in Guid paths reach the service intact.
        Dim parameters As String = ""
        For i As Integer = 0 To Fields.Length - 1 Step 2
            parameters &= New XElement(Tempuri + Fields(i), Fields(i + 1)).ToString
        Next
        ' Value returns Nothing when the response has no Result element, for example for Sub
        ' methods such as Delete.
        Return Value(Soap(Admin, "ActiveDirectoryService", Method, parameters), Method & "Result")
    End Function

    Private Shared Function SiteFile(Name As String) As String
        ' The path climbs five folders up from the test assembly into the web project's source
        ' folder, where its config files and ClientBin live.
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WebTests).Assembly.Location), "../../../../../003_SysAdminWEWeb/src/", Name)
    End Function

    ''' <summary>
    ''' The user XML is built by string concatenation with no escaping, so names must not contain
    ''' markup characters. The result is the outcome name as text, such as "None".
    ''' </summary>
    Private Shared Function CreateUser(Name As String, Password As String, Optional AccountName As String = Nothing) As String
        Dim user As String = "<User><Name>" & Name & "</Name><AccountName>" & If(AccountName, Name.Replace(" ", "").ToLower) & "</AccountName>" &
            "<DisplayName>" & Name & "</DisplayName><UserAccount><NormalAccount>true</NormalAccount></UserAccount></User>"
        Return Value(Soap(Admin, "Users", "CreateUser", "<Path>" & Staff & "</Path>" & user & "<UserPassword>" & Password & "</UserPassword>"), "CreateUserResult")
    End Function

    <Fact>
    Public Sub SignInGate()
        ' Without credentials the service answers 401. Send returns that status instead of
        ' throwing because it reads the response carried by the WebException.
        Assert.Equal(401, Send(Nothing, "Users.asmx/GetUsersCount", "application/x-www-form-urlencoded", "Value=(cn=*)").Item1)
        ' A signed-in user who is not an administrator gets empty results rather than an error,
        ' but CurrentUser still reports the caller's account.
        Assert.Empty(Post(NonAdmin, "Users", "GetUsers", "Value", "(cn=Jane Doe)", "Sort", "CN").Elements)
        Assert.Empty(Post(NonAdmin, "AddonsService", "AdministratorsList").Elements)
        Assert.Equal("EXAMPLE\jdoe", Post(NonAdmin, "AddonsService", "CurrentUser").Value)
        Assert.Equal("EXAMPLE\admin", Post(Admin, "AddonsService", "CurrentUser").Value)
    End Sub

    <Fact>
    Public Sub Administrators()
        ' Names that differ only in case are both kept. They are stored lower-cased with the
        ' domain prefix, so the list shows the same entry twice.
        Post(Admin, "AddonsService", "AdministratorAdd", "Username", "Helper")
        Post(Admin, "AddonsService", "AdministratorAdd", "Username", "helper")
        Assert.Equal(New String() {"example\admin", "example\helper", "example\helper"}, Post(Admin, "AddonsService", "AdministratorsList").Elements.Select(Function(e) e.Value).ToArray)
        ' A single delete, given in a different case and with the domain prefix, removes both
        ' duplicate entries.
        Post(Admin, "AddonsService", "AdministratorDelete", "Username", "EXAMPLE\Helper")
        Assert.Equal(New String() {"example\admin"}, Post(Admin, "AddonsService", "AdministratorsList").Elements.Select(Function(e) e.Value).ToArray)
    End Sub

    <Fact>
    Public Sub UsersListAndCount()
        ' The department filter matches three seeded users, returned in CN order.
        Dim users = Post(Admin, "Users", "GetUsers", "Value", "(&(objectCategory=user)(department=Sales))", "Sort", "CN")
        Assert.Equal(New String() {"Bob Brown", "Jane Doe", "John Smith"}, Names(users))
        For Each user In users.Elements
            Dim flags = user.Element(Tempuri + "UserAccount")
            Assert.Equal("true", Value(flags, "NormalAccount"))
            ' AccountDisable must agree with bit 2 of UserAccountInt. For example, 514 And 2 = 2
            ' gives true, and 512 And 2 = 0 gives false.
            Assert.Equal((CInt(Value(user, "UserAccountInt")) And 2) = 2, CBool(Value(flags, "AccountDisable")))
        Next
        ' The count comes back as the text of the result element.
        Assert.Equal("3", Post(Admin, "Users", "GetUsersCount", "Value", "(&(objectCategory=user)(department=Sales))").Value)
    End Sub

    <Fact>
    Public Sub UserDetail()
        ' The path goes over SOAP because Directory uses SOAP. The binary value is then sent as
        ' base64 text in lst.
        Dim guid As String = Directory("ConvertPathToGuid", "Path", "LDAP://CN=Jane Doe,OU=Staff,DC=example,DC=local")
        Soap(Admin, "ActiveDirectoryService", "InvokeSetBytes", "<Guid>" & guid & "</Guid><propertyName>thumbnailPhoto</propertyName><lst>AQID</lst>")
        Dim user = Post(Admin, "Users", "GetUserProperties", "GuidId", guid)
        Assert.Equal("LDAP://CN=Domain Users,CN=Users,DC=example,DC=local", Value(user, "PrimaryGroupPath"))
        Assert.Equal("true", Value(user.Element(Tempuri + "UserAccount"), "NormalAccount"))
        Assert.Equal(New String() {"CN=Sales,OU=Staff,DC=example,DC=local"}, user.Element(Tempuri + "MemberOf").Elements.Select(Function(e) e.Value).ToArray)
        Assert.Equal(JohnSmith, Value(user, "Manager"))
        ' The photo is expected to come back as the same base64 text that InvokeSetBytes was
        ' given.
        Assert.Equal("AQID", Value(user, "Photo"))
    End Sub

    <Fact>
    Public Sub UserEdit()
        Assert.Equal("None", CreateUser("Web Edit", "Str0ng!Passw0rd"))
        ' The new user's path is found by name and turned into the Guid that the Users methods
        ' take.
        Dim guid As String = Directory("ConvertPathToGuid", "Path", Directory("FindObject", "Name", "Web Edit", "objectCategory", "user"))
        Try
            Dim user = Post(Admin, "Users", "GetUserProperties", "GuidId", guid)
            ' The GetUserProperties result is renamed to the parameter element "user", so the
            ' object that was read can be sent straight back to SetUserProperties.
            user.Name = Tempuri + "user"
            user.Element(Tempuri + "UserAccount").Element(Tempuri + "DontExpirePassword").Value = "true"
            user.Element(Tempuri + "UserMustChangePasswordAtNextLogon").Value = "true"
            user.Element(Tempuri + "MemberOf").Add(New XElement(Tempuri + "string", "CN=Managers,OU=Staff,DC=example,DC=local"))
            ' Title is added as a new element because the read result has no Title element while
            ' the attribute is empty.
            user.Add(New XElement(Tempuri + "Title", "Clerk"))
            ' The list is read before and after the edit, so the second read must reflect the
            ' change instead of reusing an earlier answer.
            Assert.Null(Value(Listed("Users", "GetUsers", "(cn=Web Edit)").Elements.Single, "Title"))
            Soap(Admin, "Users", "SetUserProperties", "<GuidId>" & guid & "</GuidId>" & user.ToString)
            Assert.Equal("Clerk", Value(Listed("Users", "GetUsers", "(cn=Web Edit)").Elements.Single, "Title"))

            user = Post(Admin, "Users", "GetUserProperties", "GuidId", guid)
            Assert.Equal("Clerk", Value(user, "Title"))
            Assert.Equal("true", Value(user.Element(Tempuri + "UserAccount"), "DontExpirePassword"))
            ' The new user had no groups, so after adding Managers the list holds exactly that one
            ' group.
            Assert.Equal(New String() {"CN=Managers,OU=Staff,DC=example,DC=local"}, user.Element(Tempuri + "MemberOf").Elements.Select(Function(e) e.Value).ToArray)
            ' UserMustChangePasswordAtNextLogon set to true is expected to appear in the directory
            ' as pwdLastSet 0.
            Assert.Equal(0L, AD.GetProperty(AD.GetDirectoryEntry(AD.ConvertGuidToPath(guid)), "pwdLastSet"))
        Finally
            ' The user is deleted through the web service so that a failed assertion leaves no
            ' account behind.
            Post(Admin, "Users", "DeleteUser", "GuidId", guid)
        End Try
    End Sub

    <Fact>
    Public Sub UserCreate()
        ' The test first requires that no such user exists, so a leftover from an earlier run
        ' fails it at once.
        Assert.Empty(Listed("Users", "GetUsers", "(cn=webcreate)").Elements)
        Assert.Equal("None", CreateUser("webcreate", "Str0ng!Passw0rd"))
        Assert.Equal(New String() {"webcreate"}, Names(Listed("Users", "GetUsers", "(cn=webcreate)")))
        ' A new name with a taken login adds nothing.
        Assert.Equal("UserExists", CreateUser("Web Create Again", "Str0ng!Passw0rd", "webcreate"))
        Assert.Equal("", Directory("FindObject", "Name", "Web Create Again", "objectCategory", "user"))
        ' The first user is removed before the short-password case, which uses its own name.
        Post(Admin, "Users", "DeleteUser", "GuidId", Directory("ConvertPathToGuid", "Path", Directory("FindObject", "Name", "webcreate", "objectCategory", "user")))
        Assert.Equal("PasswordBad", CreateUser("Web Short", "abc"))
        ' An empty string here is FindObject's not-found result, serialized as empty text.
        Assert.Equal("", Directory("FindObject", "Name", "Web Short", "objectCategory", "user"))
    End Sub

    <Fact>
    Public Sub UserDelete()
        ' CreateObject over SOAP returns the Guid, which DeleteUser then takes as GuidId.
        Dim guid As String = Directory("CreateObject", "Path", Staff, "Name", "Web Delete", "objectCategory", "user")
        Assert.True(CBool(Directory("IsExists", "Name", "Web Delete", "ObjectCategory", "user", "PropertyName", "cn")))
        ' The count follows the object: 1 after creation and 0 after deletion.
        Assert.Equal("1", Post(Admin, "Users", "GetUsersCount", "Value", "(cn=Web Delete)").Value)
        Post(Admin, "Users", "DeleteUser", "GuidId", guid)
        Assert.False(CBool(Directory("IsExists", "Name", "Web Delete", "ObjectCategory", "user", "PropertyName", "cn")))
        Assert.Equal("0", Post(Admin, "Users", "GetUsersCount", "Value", "(cn=Web Delete)").Value)
    End Sub

    <Fact>
    Public Sub Computers()
        Dim computers = Post(Admin, "Others", "GetComputers", "Value", "(&(objectCategory=computer)(cn=WS*))", "Sort", "CN")
        Assert.Equal(New String() {"WS01", "WS02"}, Names(computers))
        Assert.Equal("true", Value(computers.Elements.First.Element(Tempuri + "UserAccount"), "WorkstationTrustAccount"))
        ' GetComputersCount takes a Name as well as a filter and returns an item whose Value child
        ' holds the count.
        Dim count = Post(Admin, "Others", "GetComputersCount", "Name", "Workstations", "Value", "(&(objectCategory=computer)(cn=WS*))")
        Assert.Equal("2", Value(count, "Value"))
        Assert.Equal("True", Value(Post(Admin, "Others", "IsOnline", "ComputerName", "localhost"), "Value"))

        ' The list is sorted by CN, so its last item is WS02.
        Dim guid As String = Value(computers.Elements.Last, "Guid")
        Dim computer = Post(Admin, "Others", "GetComputerProperties", "GuidId", guid)
        Assert.Equal("example.local/Workstations/WS02", Value(computer, "CanonicalName"))
        ' The read result is renamed to the parameter element "computer" so it can be sent back to
        ' SetComputerProperties.
        computer.Name = Tempuri + "computer"
        computer.Add(New XElement(Tempuri + "Location", "Lab"))
        computer.Add(New XElement(Tempuri + "Description", "Lab PC"))
        Soap(Admin, "Others", "SetComputerProperties", "<GuidId>" & guid & "</GuidId>" & computer.ToString)
        Assert.Equal("Lab", Value(Post(Admin, "Others", "GetComputerProperties", "GuidId", guid), "Location"))
        Assert.Equal("Lab PC", Value(Listed("Others", "GetComputers", "(&(objectCategory=computer)(cn=WS*))").Elements.Last, "Description"))

        ' WS99 is created directly in the Workstations OU to check that DeleteComputer removes it
        ' from both the list and the directory.
        Dim spare As String = Directory("CreateObject", "Path", "LDAP://OU=Workstations,DC=example,DC=local", "Name", "WS99", "objectCategory", "computer")
        Assert.Equal(New String() {"WS99"}, Names(Listed("Others", "GetComputers", "(cn=WS99)")))
        Post(Admin, "Others", "DeleteComputer", "GuidId", spare)
        Assert.Empty(Listed("Others", "GetComputers", "(cn=WS99)").Elements)
        Assert.Equal("", Directory("FindObject", "Name", "WS99", "objectCategory", "computer"))
    End Sub

    <Fact>
    Public Sub Groups()
        ' The two groups come back in CN order even though the filter names Sales first.
        Assert.Equal(New String() {"Managers", "Sales"}, Names(Post(Admin, "Groups", "GetGroups", "Value", "(&(objectCategory=group)(|(cn=Sales)(cn=Managers)))", "Sort", "CN")))
        Assert.Equal("2", Post(Admin, "Groups", "GetGroupsCount", "Value", "(&(objectCategory=group)(|(cn=Sales)(cn=Managers)))").Value)

        Dim guid As String = Directory("CreateObject", "Path", Staff, "Name", "Web Group", "objectCategory", "group")
        Dim group = Post(Admin, "Groups", "GetGroupProperties", "GuidId", guid)
        ' -2147483646 is -2147483648 + 2: the well-known security-enabled bit plus the
        ' global-scope bit, the default for a new group.
        Assert.Equal("-2147483646", Value(group, "GroupType"))
        group.Name = Tempuri + "group"
        group.Add(New XElement(Tempuri + "Description", "Web team"))
        Assert.Null(Value(Listed("Groups", "GetGroups", "(cn=Web Group)").Elements.Single, "Description"))
        ' The group is renamed and sent back as the parameter of SetGroupProperties, the same
        ' pattern used for users and computers.
        Soap(Admin, "Groups", "SetGroupProperties", "<GuidId>" & guid & "</GuidId>" & group.ToString)
        Assert.Equal("Web team", Value(Post(Admin, "Groups", "GetGroupProperties", "GuidId", guid), "Description"))
        Assert.Equal("Web team", Value(Listed("Groups", "GetGroups", "(cn=Web Group)").Elements.Single, "Description"))
        Post(Admin, "Groups", "DeleteGroup", "GuidId", guid)
        Assert.Empty(Listed("Groups", "GetGroups", "(cn=Web Group)").Elements)
        Assert.Equal("", Directory("FindObject", "Name", "Web Group", "objectCategory", "group"))
    End Sub

    <Fact>
    Public Sub Containers()
        ' Containers directly under the domain root must be returned in ordinal name order.
        Dim containers = Post(Admin, "Containers", "GetContainers", "Path", "LDAP://DC=example,DC=local")
        Dim found = Names(containers)
        Assert.Equal(found.OrderBy(Function(n) n, StringComparer.Ordinal).ToArray, found)
        Assert.Contains("Builtin", found)
        Assert.Contains("Staff", found)
        Assert.Contains("Users", found)
    End Sub

    <Fact>
    Public Sub Statistics()
        For Each kind In New String() {"Computers", "Users", "Groups", "Others"}
            ' Each statistics method must return one item per preset in the matching config file,
            ' in file order.
            Dim items = Post(Admin, "Statistics", "Get" & kind & "Statistics").Elements.ToList
            Dim presets = XElement.Load(SiteFile("Config/General/" & kind & ".config")).Elements.ToList
            Assert.Equal(presets.Count, items.Count)
            For i As Integer = 0 To items.Count - 1
                Assert.Equal(CStr(presets(i).Attribute("Name")), Value(items(i), "Title"))
                ' Each count must equal a direct ADT count of that preset's filter value.
                Assert.Equal(ADT(Of Object).Count(CStr(presets(i).Attribute("Value"))), CLng(Value(items(i), "Count")))
            Next
        Next
    End Sub

    <Fact>
    Public Sub DirectoryOperations()
        Dim guid As String = Directory("CreateObject", "Path", Staff, "Name", "Web Ops", "objectCategory", "user")
        Try
            Dim path As String = Directory("FindObject", "Name", "Web Ops", "objectCategory", "user")
            Assert.Equal("LDAP://CN=Web Ops,OU=Staff,DC=example,DC=local", path)
            Assert.Equal(guid, Directory("ConvertPathToGuid", "Path", Directory("ConvertGuidToPath", "Guid", guid)))
            Assert.Equal("John Smith", Directory("GetManageName", "Path", JohnSmith))
            ' 513 is the well-known relative ID of Domain Users, which is also that group's
            ' primaryGroupToken.
            Assert.Equal("LDAP://CN=Domain Users,CN=Users,DC=example,DC=local", Directory("GetGroupPathByPrimaryGroupToken", "Id", "513"))

            Assert.Null(Value(Listed("Users", "GetUsers", "(cn=Web Ops)").Elements.Single, "Description"))
            ' The xsi:type attribute makes the Object parameter deserialize as a string. Without
            ' it the service would not receive a plain string value.
            Soap(Admin, "ActiveDirectoryService", "InvokeSet", "<Guid>" & guid & "</Guid><propertyName>description</propertyName><obj xsi:type=""xsd:string"">Ops</obj>")
            Assert.Equal("Ops", Value(Listed("Users", "GetUsers", "(cn=Web Ops)").Elements.Single, "Description"))
            Soap(Admin, "ActiveDirectoryService", "InvokeSetListString", "<Guid>" & guid & "</Guid><propertyName>url</propertyName><lst><string>http://a.example</string><string>http://b.example</string></lst>")
            ' Invoke passes SetPassword and its argument through to the user object.
            Soap(Admin, "ActiveDirectoryService", "Invoke", "<Guid>" & guid & "</Guid><MethodName>SetPassword</MethodName><Value xsi:type=""xsd:string"">Str0ng!Passw0rd</Value>")
            Dim entry = AD.GetDirectoryEntry(path)
            Assert.Equal("Ops", AD.GetProperty(entry, "description"))
            Assert.Equal(2, CType(AD.GetProperty(entry, "url"), List(Of String)).Count)

            Directory("MemberOfAdd", "ObjectName", "CN=Web Ops,OU=Staff,DC=example,DC=local", "MemberOf", "CN=Managers,OU=Staff,DC=example,DC=local")
            ' memberOf on the user reflects the change made to the group. With one value it comes
            ' back as a single string.
            Assert.Contains("CN=Managers,OU=Staff,DC=example,DC=local", CStr(AD.GetProperty(entry, "memberOf")))
            Directory("MemberOfDelete", "ObjectName", "CN=Web Ops,OU=Staff,DC=example,DC=local", "MemberOf", "CN=Managers,OU=Staff,DC=example,DC=local")
            ' After the member is removed, the user's memberOf attribute has no values, so
            ' GetProperty returns Nothing.
            Assert.Null(AD.GetProperty(entry, "memberOf"))

            Directory("Move", "MoveFrom", path, "MoveTo", "LDAP://OU=Workstations,DC=example,DC=local")
            ' After the move, FindObject returns the user's new path in the Workstations OU.
            Assert.Equal("LDAP://CN=Web Ops,OU=Workstations,DC=example,DC=local", Directory("FindObject", "Name", "Web Ops", "objectCategory", "user"))
        Finally
            ' The delete sits in Finally so the user is removed even if an assertion fails.
            ' IsExists then confirms it is gone.
            Directory("Delete", "Guid", guid)
        End Try
        Assert.False(CBool(Directory("IsExists", "Name", "Web Ops", "ObjectCategory", "user", "PropertyName", "cn")))
    End Sub

    <Fact>
    Public Sub AddonGalleryInstallAndSettings()
        ' GetMenu and GetGallery return XML as text inside the result, so the text is parsed a
        ' second time.
        Assert.Equal("Management", XElement.Parse(Post(Admin, "AddonsService", "GetMenu", "type", "Management").Value).Name.LocalName)
        ' Single requires the gallery to offer exactly one add-on for Management.
        Dim offered = XElement.Parse(Post(Admin, "AddonsService", "GetGallery", "Type", "Management").Value).Elements("AddOn").Single
        ' Installs the offered add-on under Name.
        Dim install = Function(Name As String) Value(Soap(Admin, "AddonsService", "Install", "<Addon>" & String.Concat(
                From field In New String() {"Name", "Description", "Assembly", "Type", "Section", "Version", "Author"}
                Select "<" & field & ">" & If(field = "Name", Name, CStr(offered.Attribute(field))) & "</" & field & ">") & "</Addon>"), "InstallResult")
        ' installed reads the General section of the installed add-ons again on every call, so
        ' each check sees the current state.
        Dim installed = Function() XElement.Parse(Post(Admin, "AddonsService", "GetInstalled", "Type", "Management").Value).Element("General").Elements("AddOn").ToList
        Assert.Equal("true", install("Disk Report"))

        ' The installed entry keeps the offered Assembly value, DiskReport, which also names its
        ' ClientBin folder.
        Assert.Equal("DiskReport", CStr(installed().Single.Attribute("Assembly")))
        ' A freshly installed add-on is expected to have a default config that names localhost as
        ' its computer.
        Assert.Contains("<ComputerName>localhost</ComputerName>", Post(Admin, "AddonsService", "GetConfig", "Addon", "DiskReport").Value)
        ' The config is sent as escaped XML text, and GetConfig returns exactly what was stored.
        Soap(Admin, "AddonsService", "SetConfig", "<Addon>DiskReport</Addon><cfg>&lt;Config/&gt;</cfg>")
        Assert.Equal("<Config/>", Post(Admin, "AddonsService", "GetConfig", "Addon", "DiskReport").Value)

        ' A second add-on of the section: the same one under another name.
        Assert.Equal("true", install("Disk Report 2"))
        ' Disable works by display name, and the Disabled flags are listed in installation order.
        Post(Admin, "AddonsService", "Disable", "Type", "Management", "Section", "General", "Name", "Disk Report 2", "Action", "true")
        Assert.Equal(New Boolean() {False, True}, installed().Select(Function(a) CBool(a.Attribute("Disabled"))).ToArray)
        Post(Admin, "AddonsService", "Disable", "Type", "Management", "Section", "General", "Name", "Disk Report", "Action", "true")
        Assert.Equal(New Boolean() {True, True}, installed().Select(Function(a) CBool(a.Attribute("Disabled"))).ToArray)

        ' Removing the second entry deletes the folder that both entries share, even though the
        ' first entry stays listed.
        Post(Admin, "AddonsService", "Uninstall", "Type", "Management", "Section", "General", "Name", "Disk Report 2")
        Assert.Equal("Disk Report", CStr(installed().Single.Attribute("Name")))
        Assert.False(IO.Directory.Exists(SiteFile("ClientBin/DiskReport")))
        ' Installing the first again brings back the folder the two share; Uninstall removes both entries of that name.
        Assert.Equal("true", install("Disk Report"))
        Post(Admin, "AddonsService", "Uninstall", "Type", "Management", "Section", "General", "Name", "Disk Report")
        Assert.Empty(installed())
        Assert.False(IO.Directory.Exists(SiteFile("ClientBin/DiskReport")))
    End Sub

    <Fact>
    Public Sub Wmi()
        ' Params is an ArrayList on the service side, so each name is sent as anyType marked as a
        ' string.
        Dim items = Soap(Admin, "WMI", "GetProperties", "<ComputerName>localhost</ComputerName><QueryString>SELECT * FROM Win32_OperatingSystem</QueryString>" &
                         "<Params><anyType xsi:type=""xsd:string"">CSName</anyType></Params>")
        ' CSName of the operating system must equal this machine's host name.
        Assert.Equal(System.Net.Dns.GetHostName(), items.Descendants(Tempuri + "Value").Single.Value)
        ' LoadPercentage is a percentage, so the value must lie between 0 and 100.
        Assert.InRange(CLng(Post(Admin, "WMI", "LoadValue", "ComputerName", "localhost", "Type", "Win32_Processor", "Name", "LoadPercentage").Value), 0L, 100L)
        Dim disks = Post(Admin, "WMI", "GetHardware", "ComputerName", "localhost", "DeviceType", "Win32_LogicalDisk")
        Assert.NotEmpty(disks.Elements)
        ' Each disk comes back as a list of property items, and every list must include DeviceID.
        Assert.All(disks.Elements, Sub(d) Assert.Contains("DeviceID", Names(d)))
    End Sub

End Class
