' Loads and saves the program's SettingItems under a fixed key below HKEY_CURRENT_USER, one
' registry value per setting. Load and Save use the same value names, so a name changed in one
' must change in the other, as with MaiboxesPreset, which both spell that way.
Imports Microsoft.Win32

Public Class Configuration

    ''' <summary>
    ''' Starts from the SettingItems defaults and overwrites them in order. Convert.ToInt32 and
    ''' Convert.ToBoolean turn a missing value into 0 or False rather than the default, while a
    ''' missing string value throws on ToString. Any exception, including a missing key, ends
    ''' loading silently and leaves the later settings at their defaults.
    ''' </summary>
    Public Function Load() As SettingItems
        Dim result As New SettingItems
        Try
            Dim settings As RegistryKey
            settings = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("SeltaZo").OpenSubKey("SysAdmin").OpenSubKey("3")
            result.FormWidth = Convert.ToInt32(settings.GetValue("FormWidth"))
            result.FormHeight = Convert.ToInt32(settings.GetValue("FormHeight"))
            result.Maximized = Convert.ToBoolean(settings.GetValue("Maximized"))
            result.SearchSizeLimit = Convert.ToInt32(settings.GetValue("SearchSizeLimit"))
            result.DisplayNameFormat = settings.GetValue("DisplayNameFormat").ToString
            result.LoginPattern = settings.GetValue("LoginPattern").ToString
            result.LoginFormat = settings.GetValue("LoginFormat").ToString
            result.TranslateLogin = Convert.ToBoolean(settings.GetValue("TranslateLogin"))
            result.PerfomanceMonitorPoints = Convert.ToInt32(settings.GetValue("PerfomanceMonitorPoints"))
            result.ComputersPreset = Convert.ToInt32(settings.GetValue("ComputersPreset"))
            result.UsersPreset = Convert.ToInt32(settings.GetValue("UsersPreset"))
            result.GroupsPreset = Convert.ToInt32(settings.GetValue("GroupsPreset"))
            result.MailboxesPreset = Convert.ToInt32(settings.GetValue("MaiboxesPreset"))
            result.PathInventory = settings.GetValue("PathInventory").ToString
            settings.Close()
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Writes into the key only if it already exists: OpenSubKey with True opens the key writable
    ''' but does not create it, and the exception from a missing key is swallowed. Booleans are
    ''' written as the text True or False, which Convert.ToBoolean in Load reads back.
    ''' </summary>
    Public Sub Save(ByVal Settings As SettingItems)
        Try
            Dim appsettings As RegistryKey
            appsettings = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("SeltaZo").OpenSubKey("SysAdmin").OpenSubKey("3", True)
            appsettings.SetValue("FormWidth", Settings.FormWidth)
            appsettings.SetValue("FormHeight", Settings.FormHeight)
            appsettings.SetValue("Maximized", Settings.Maximized.ToString)
            appsettings.SetValue("SearchSizeLimit", Settings.SearchSizeLimit)
            appsettings.SetValue("DisplayNameFormat", Settings.DisplayNameFormat)
            appsettings.SetValue("LoginPattern", Settings.LoginPattern)
            appsettings.SetValue("LoginFormat", Settings.LoginFormat)
            appsettings.SetValue("TranslateLogin", Settings.TranslateLogin.ToString)
            appsettings.SetValue("PerfomanceMonitorPoints", Settings.PerfomanceMonitorPoints)
            appsettings.SetValue("ComputersPreset", Settings.ComputersPreset)
            appsettings.SetValue("UsersPreset", Settings.UsersPreset)
            appsettings.SetValue("GroupsPreset", Settings.GroupsPreset)
            appsettings.SetValue("MaiboxesPreset", Settings.MailboxesPreset)
            appsettings.SetValue("PathInventory", Settings.PathInventory)
            appsettings.Close()
        Catch
        End Try
    End Sub

End Class
