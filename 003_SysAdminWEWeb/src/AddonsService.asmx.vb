Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.IO
Imports System.Web.Hosting.HostingEnvironment
Imports Ionic.Zip

''' <summary>
''' This service reads the XML menus in Config/Menu/&lt;type&gt;.config and the per-add-on .cfg
''' files under ClientBin. It installs and removes add-ons and keeps Config/Administrators.config,
''' the file Authentication.IsValid checks against. Every editing method reads the whole XML file as
''' text, changes it in memory and saves it back over the same path.
''' </summary>
<ToolboxItem(False)> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<WebService(Namespace:="http://tempuri.org/")> _
Public Class AddonsService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Each value picks a menu file of the same name, for example Reports gives Reports.config;
    ''' GetGallery uses the same names with .xml instead.
    ''' </summary>
    Public Enum AddonTypes
        Management
        Monitoring
        Reports
    End Enum

    <WebMethod()> _
    Public Function GetMenu(type As AddonTypes) As String
        Dim result As String = String.Empty
        Dim FileName As String = String.Empty
        ' There is no Case Else, so an undefined enum value leaves FileName empty. The stream is
        ' then opened on the Config/Menu folder path itself, and that throws.
        Select Case type
            Case AddonTypes.Management : FileName = "Management.config"
            Case AddonTypes.Monitoring : FileName = "Monitoring.config"
            Case AddonTypes.Reports : FileName = "Reports.config"
        End Select

        ' The menu XML is returned as raw text; it is not parsed or checked here.
        Using pFileStream As New FileStream(Server.MapPath("Config/Menu/" & FileName), FileMode.Open, FileAccess.Read)
            Using pStreamReader As New StreamReader(pFileStream)
                result = pStreamReader.ReadToEnd
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' This resolves relativePath against the ClientBin folder and throws ArgumentException if the
    ''' resolved path lands outside it. For example, "Foo/Foo.cfg" gives
    ''' &lt;app&gt;\ClientBin\Foo\Foo.cfg, while "../web.config" resolves to &lt;app&gt;\web.config
    ''' and throws.
    ''' </summary>
    Private Shared Function ClientBinPath(relativePath As String) As String
        ' The base path is given exactly one trailing separator, so a sibling folder such as
        ' ClientBinX does not pass the prefix test. The comparison ignores case to match Windows
        ' paths.
        Dim baseDir As String = Path.GetFullPath(Path.Combine(ApplicationPhysicalPath, "ClientBin")).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, relativePath))
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("The add-on path lies outside the ClientBin folder.")
        End If
        Return fullPath
    End Function

    <WebMethod()> _
    Public Function GetConfig(Addon As String) As String
        Dim result As String = String.Empty
        ' For Addon "Foo" this opens ClientBin/Foo/Foo.cfg. OpenOrCreate makes an empty file when
        ' none exists, so the first read returns an empty string and leaves a zero-length file
        ' behind. If the Foo folder itself is missing, the open throws.
        Using pFileStream As New System.IO.FileStream(ClientBinPath(Addon & "/" & Addon & ".cfg"), IO.FileMode.OpenOrCreate)
            Using pStreamReader As New System.IO.StreamReader(pFileStream)
                result = pStreamReader.ReadToEnd
            End Using
        End Using
        Return result
    End Function

    <WebMethod()> _
    Public Sub SetConfig(Addon As String, cfg As String)
        If Authentication.IsValid(HttpContext.Current.User) Then
            ' FileMode.Create truncates any existing file, so cfg replaces the whole content. A
            ' denied caller is ignored without an error.
            Using pFileStream As New System.IO.FileStream(ClientBinPath(Addon & "/" & Addon & ".cfg"), IO.FileMode.Create)
                Using pStreamWriter As New System.IO.StreamWriter(pFileStream)
                    pStreamWriter.Write(cfg)
                End Using
            End Using
        End If
    End Sub

    <WebMethod()> _
    Public Function GetInstalled(Type As AddonTypes) As String
        Dim result As String = String.Empty
        Dim FileName As String = String.Empty
        Select Case Type
            Case AddonTypes.Management : FileName = "Management.config"
            Case AddonTypes.Monitoring : FileName = "Monitoring.config"
            Case AddonTypes.Reports : FileName = "Reports.config"
        End Select

        Using pFileStream As New FileStream(Server.MapPath("Config/Menu/" & FileName), FileMode.Open, FileAccess.Read)
            Using pStreamReader As New StreamReader(pFileStream)
                result = pStreamReader.ReadToEnd
            End Using
        End Using
        Return result
    End Function

    <WebMethod()> _
    Public Function Disable(Type As AddonTypes, Section As String, Name As String, Action As Boolean) As Boolean
        ' result is both the permission check and the return value: True means the caller was
        ' allowed, not that a matching add-on was found.
        Dim result As Boolean = Authentication.IsValid(HttpContext.Current.User)

        Dim ConfigFileContent As String = String.Empty
        Dim ConfigFileName As String = String.Empty
        If result Then
            'Load menu according to its type
            Select Case Type
                Case AddonTypes.Management : ConfigFileName = "Management.config"
                Case AddonTypes.Monitoring : ConfigFileName = "Monitoring.config"
                Case AddonTypes.Reports : ConfigFileName = "Reports.config"
            End Select
            Using pFileStream As New IO.FileStream(Server.MapPath("Config/Menu/" & ConfigFileName), IO.FileMode.Open, FileAccess.Read)
                Using pStreamReader As New IO.StreamReader(pFileStream)
                    ConfigFileContent = pStreamReader.ReadToEnd
                End Using
            End Using
            'Load XML from file
            Dim pXDocumentMenu As XDocument = XDocument.Parse(ConfigFileContent)
            'Select all addons within section
            For Each EachAddon In (From AddonSection In pXDocumentMenu.Descendants(Section) From AddonItem In AddonSection.Elements("AddOn") Select AddonItem)
                ' If an AddOn element lacks a Name or Disabled attribute, Attribute returns
                ' Nothing and .Value throws; the empty Catch skips that element. An add-on without
                ' a Disabled attribute is therefore never given one.
                Try
                    If EachAddon.Attribute("Name").Value = Name Then
                        'Disable setting
                        EachAddon.Attribute("Disabled").Value = Action.ToString
                    End If
                Catch
                End Try
            Next

            ' The file is saved even when no add-on matched, so its formatting is rewritten on
            ' every authorised call.
            pXDocumentMenu.Save(Server.MapPath("Config/Menu/" & ConfigFileName))
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function Uninstall(Type As AddonTypes, Section As String, Name As String) As Boolean
        ' As in Disable, True here means only that the caller passed IsValid.
        Dim result As Boolean = Authentication.IsValid(HttpContext.Current.User)

        Dim ConfigFileContent As String = String.Empty
        Dim ConfigFileName As String = String.Empty
        If result Then
            'Load menu according to its type
            Select Case Type
                Case AddonTypes.Management : ConfigFileName = "Management.config"
                Case AddonTypes.Monitoring : ConfigFileName = "Monitoring.config"
                Case AddonTypes.Reports : ConfigFileName = "Reports.config"
            End Select
            'Create object to read file
            Using pFileStream As New IO.FileStream(Server.MapPath("Config/Menu/" & ConfigFileName), IO.FileMode.Open, FileAccess.Read)
                Using pStreamReader As New IO.StreamReader(pFileStream)
                    ConfigFileContent = pStreamReader.ReadToEnd
                End Using
            End Using
            'Load XML from file
            Dim pXDocumentMenu As XDocument = XDocument.Parse(ConfigFileContent)
            'Select all addons within section
            Dim Addons = From AddonSection In pXDocumentMenu.Descendants(Section) From AddonItem In AddonSection.Elements("AddOn") Select AddonItem

            ' Every AddOn with a matching Name is removed, but only the Assembly of the last one
            ' processed is kept for the folder delete.
            Dim DirectoryToRemove As String = String.Empty
            'Walk a copy: removing an addon ends a walk over the menu itself
            For Each EachAddon As XElement In Addons.ToList
                Try
                    ' If the name matches but the Assembly attribute is missing, the read throws
                    ' before Remove runs, so that element stays in the menu.
                    If EachAddon.Attribute("Name").Value = Name Then
                        'Get assembly to remove from file system
                        DirectoryToRemove = EachAddon.Attribute("Assembly").Value
                        'Remove addon from menu 
                        EachAddon.Remove()
                    End If
                Catch
                End Try
            Next
            ' The menu is saved before the folder is deleted, so if the delete fails the add-on is
            ' already gone from the menu but its files remain.
            pXDocumentMenu.Save(Server.MapPath("Config/Menu/" & ConfigFileName))
            If DirectoryToRemove <> String.Empty Then
                ' This maps ClientBin/<Assembly> directly and deletes it with all its contents.
                ' DirectoryInfo.Delete throws if the folder does not exist.
                Dim pDirectoryInfo As New DirectoryInfo(Server.MapPath("ClientBin/" & DirectoryToRemove))
                pDirectoryInfo.Delete(True)
            End If
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function GetGallery(Type As AddonTypes) As String
        ' The gallery file name is appended straight onto the AddonGallery app setting, so that
        ' setting must end with a separator for the two to join. For example, a base ending in "/"
        ' plus "Reports.xml" names the Reports list.
        Dim FileName As String = String.Empty
        Select Case Type
            Case AddonTypes.Management : FileName = "Management.xml"
            Case AddonTypes.Monitoring : FileName = "Monitoring.xml"
            Case AddonTypes.Reports : FileName = "Reports.xml"
        End Select
        'Load addons LIST from remote Web-site
        Dim pXDocumentAddons As XDocument = XDocument.Load(System.Configuration.ConfigurationManager.AppSettings("AddonGallery") & FileName)
        Return pXDocumentAddons.ToString
    End Function

    <WebMethod()> _
    Public Function Install(Addon As Addons.AddonStructure) As Boolean
        Dim result As Boolean = Authentication.IsValid(HttpContext.Current.User)
        If result Then
            'Create directory for addon file system
            Dim pDirectoryInfo As New DirectoryInfo(ClientBinPath(Addon.Assembly))
            'If directory exists then remove files from it
            If pDirectoryInfo.Exists Then
                ' The folder is emptied completely, so everything already in it is lost before the
                ' new files arrive.
                pDirectoryInfo.Delete(True)
            End If
            'Deploy
            pDirectoryInfo.Create()
            'Download addon zip file
            My.Computer.Network.DownloadFile(System.Configuration.ConfigurationManager.AppSettings("AddonGallery") & Addon.Assembly & ".zip", ClientBinPath(Addon.Assembly & ".zip"))
            Dim pFileInfo As New System.IO.FileInfo(ClientBinPath(Addon.Assembly & ".zip"))
            'Load ZIP 
            Using pZipFile As ZipFile = ZipFile.Read(pFileInfo.FullName)
                'Extract files from it
                For Each e As Ionic.Zip.ZipEntry In pZipFile
                    ' The folder was just recreated, so OverwriteSilently only matters for
                    ' duplicate entries inside the zip itself.
                    e.Extract(pDirectoryInfo.FullName, ExtractExistingFileAction.OverwriteSilently)
                Next
            End Using
            'Delete temporary ZIP file
            pFileInfo.Delete()
            'Deploy section to menu
            Dim ConfigFileContent As String = String.Empty
            Dim ConfigFileName As String = String.Empty

            ' Here Type is a string, not the enum, so it must read exactly "Management",
            ' "Monitoring" or "Reports" to match an existing menu file.
            ConfigFileName = Addon.Type & ".config"


            'Create object to read file
            Using pFileStream As New IO.FileStream(Server.MapPath("Config/Menu/" & ConfigFileName), IO.FileMode.Open, FileAccess.Read)
                Using pStreamReader As New IO.StreamReader(pFileStream)
                    ConfigFileContent = pStreamReader.ReadToEnd
                End Using
            End Using
            'Load XML from file
            Dim pXDocumentMenu As XDocument = XDocument.Parse(ConfigFileContent)
            'Create items
            Dim pXElement As New XElement("AddOn")

            'Set Values 
            pXElement.Add(New XAttribute("Name", Addon.Name))
            pXElement.Add(New XAttribute("Description", Addon.Description))
            pXElement.Add(New XAttribute("Assembly", Addon.Assembly))
            ' XAttribute turns the Boolean into "false", while Disable writes "True" or "False",
            ' so this attribute can appear in either case.
            pXElement.Add(New XAttribute("Disabled", False))
            pXElement.Add(New XAttribute("Version", Addon.Version))
            pXElement.Add(New XAttribute("Author", Addon.Author))
            'Add to main location
            pXDocumentMenu.Root.Element(Addon.Section).Add(pXElement)
            'Save
            pXDocumentMenu.Save(Server.MapPath("Config/Menu/" & ConfigFileName))
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function AdministratorAdd(Username As String) As Boolean
        ' As elsewhere in this service, True means only that the caller passed IsValid.
        Dim result As Boolean = Authentication.IsValid(HttpContext.Current.User)
        If result Then
            Dim ConfigFileContent As String = String.Empty
            Const ConfigFileName As String = "Administrators.config"
            'Create object to read file
            Using pFileStream As New System.IO.FileStream(Server.MapPath("Config/" & ConfigFileName), IO.FileMode.Open, FileAccess.Read)
                Using pStreamReader As New System.IO.StreamReader(pFileStream)
                    ConfigFileContent = pStreamReader.ReadToEnd
                End Using
            End Using
            'Load XML from file
            Dim pXDocumentAdministrators As XDocument = XDocument.Parse(ConfigFileContent)

            Dim pXElementAdministrator As New XElement("Administrator")
            'If account is not from same domain then add domain name
            If Not Username.Contains("\") Then
                Dim cDomain As String = HttpContext.Current.User.Identity.Name
                cDomain = cDomain.Substring(0, cDomain.IndexOf("\") + 1)
                Username = cDomain & Username
            End If

            ' Names are stored in lower case to match the lower-cased comparisons in IsValid and
            ' AdministratorDelete. No check is made for a name that is already listed.
            pXElementAdministrator.Add(New XAttribute("Name", Username.ToLower))
            'Add to main location
            pXDocumentAdministrators.Root.Add(pXElementAdministrator)
            'Save
            pXDocumentAdministrators.Save(Server.MapPath("Config/" & ConfigFileName))
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function AdministratorDelete(Username As String) As Boolean
        Dim result As Boolean = Authentication.IsValid(HttpContext.Current.User)
        If result Then
            Dim ConfigFileContent As String = String.Empty
            Const ConfigFileName As String = "Administrators.config"
            'Create object to read file
            Using pFileStream As New System.IO.FileStream(Server.MapPath("Config/" & ConfigFileName), IO.FileMode.Open, FileAccess.Read)
                Using pStreamReader As New System.IO.StreamReader(pFileStream)
                    ConfigFileContent = pStreamReader.ReadToEnd
                End Using
            End Using
            'Load XML from file
            Dim pXDocumentAdministrators As XDocument = XDocument.Parse(ConfigFileContent)

            'Walk a copy: removing an administrator ends a walk over the file itself
            For Each pXElement In pXDocumentAdministrators.Root.Elements.ToList
                Try
                    ' The comparison ignores case but is not given a domain prefix the way Add
                    ' does, so a bare "jdoe" will not match a stored "corp\jdoe". Elements without
                    ' a Name attribute are skipped by the Catch.
                    If pXElement.Attribute("Name").Value.ToLower = Username.ToLower Then
                        pXElement.Remove()
                    End If
                Catch
                End Try
            Next
            'Save
            pXDocumentAdministrators.Save(Server.MapPath("Config/" & ConfigFileName))
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function AdministratorsList() As List(Of String)
        Dim result As New List(Of String)
        If Authentication.IsValid(HttpContext.Current.User) Then
            Dim ConfigFileContent As String = String.Empty
            Const ConfigFileName As String = "Administrators.config"
            'Create object to read file
            Using pFileStream As New System.IO.FileStream(Server.MapPath("Config/" & ConfigFileName), IO.FileMode.Open, FileAccess.Read)
                Using pStreamReader As New System.IO.StreamReader(pFileStream)
                    ConfigFileContent = pStreamReader.ReadToEnd
                End Using
            End Using
            'Load XML from file
            Dim pXDocumentAdministrators As XDocument = XDocument.Parse(ConfigFileContent)

            ' Unlike AdministratorDelete, there is no Try here, so an element without a Name
            ' attribute makes the whole call throw.
            For Each pXElement In pXDocumentAdministrators.Root.Elements
                result.Add(pXElement.Attribute("Name").Value.ToLower)
            Next
        End If
        Return result
    End Function

    <WebMethod()> _
    Public Function CurrentUser() As String
        ' There is no IsValid check here; any caller gets back the name carried by its own request
        ' identity.
        Return HttpContext.Current.User.Identity.Name
    End Function
End Class
