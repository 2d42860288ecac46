' Checks the settings store and the registry helpers against a throwaway configuration folder and
' the registry. NewConfigHome writes the install folder into the machine Path value. It then
' points XDG_CONFIG_HOME at a new temp folder, so ApplicationData starts empty for each test.
' Stores are built a second time to prove that values reached the file. The test that changes the
' machine Path puts it back in Finally.
Imports LandaVik
Imports Microsoft.Win32

Public Class SettingsTests

    Private Const MachineKey = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings"
    Private Const UserKey = "HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings"

    ' The install folder the build lays down (repo/install), named by the installer's registry value.
    Friend Shared Function PointRegistryAtInstallFolder() As String
        ' Walks up from the test assembly's folder until one holds install/Templates; TrimEnd
        ' keeps a trailing slash from making GetDirectoryName return the same folder.
        Dim dir = Path.GetDirectoryName(GetType(SettingsTests).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Dim install = Path.Combine(dir, "install")
        ' Registry.SetValue creates the key when it is missing, so this works on an empty
        ' registry.
        Registry.SetValue(MachineKey, "Path", install)
        Return install
    End Function

    Private Shared Function NewConfigHome() As String
        PointRegistryAtInstallFolder()
        ' A new GUID-named folder per call keeps tests from seeing each other's settings files.
        Dim dir = Path.Combine(Path.GetTempPath(), "lv" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        ' Read after XDG_CONFIG_HOME is set, so ApplicationData resolves to the new folder, which
        ' tests use as the base of expected paths.
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    End Function

    <Fact>
    Public Sub SettingWrittenIsReadBackFromTheFile()
        NewConfigHome()
        ' The second argument names both the application folder and the settings file in it, as
        ' the later tests build those paths.
        Dim store As New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "LvTest")
        ' a new row is saved (the call answers True only for a row that existed)
        Assert.False(store.SetGeneralSetting("Colour", New AppLevelECTSetting("Red")))
        Assert.True(store.SetGeneralSetting("Colour", New AppLevelECTSetting("Blue")))
        store.SetGeneralSetting("Count", New AppLevelECTSetting(42))
        ' A second instance reads the file anew, so these values prove the earlier sets were
        ' saved.
        Dim reread As New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "LvTest")
        Assert.Equal("Blue", reread.GetGeneralSetting("Colour", "none").settingValue)
        ' A number comes back as its text, and a missing key returns the given default, True, as
        ' text.
        Assert.Equal("42", reread.GetGeneralSetting("Count", 0).settingValue)
        Assert.Equal("True", reread.GetGeneralSetting("Missing", True).settingValue)
        Assert.True(reread.DeleteSetting("Colour"))
        ' Deleting a key that is already gone answers False.
        Assert.False(reread.DeleteSetting("Colour"))
        Assert.Equal("none", New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "LvTest").GetGeneralSetting("Colour", "none").settingValue)
    End Sub

    <Fact>
    Public Sub UnreadableSettingsFileIsMadeAgainAndSavesHold()
        Dim home = NewConfigHome()
        Dim folder = Path.Combine(home, "ELVENO Technology", "ECT", "Broken")
        Directory.CreateDirectory(folder)
        ' Content that is not a settings file; the store must make the file again instead of
        ' failing, and a later save must read back.
        File.WriteAllText(Path.Combine(folder, "Broken" & ECTGPSettings.APPLICATIONLEVEL_SETTINGS_EXTENSION), "not a settings file")
        Dim store As New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "Broken")
        store.SetGeneralSetting("Colour", New AppLevelECTSetting("Red"))
        Assert.Equal("Red", New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "Broken").GetGeneralSetting("Colour", "none").settingValue)
    End Sub

    <Fact>
    Public Sub OldApplicationFolderIsMovedUnderEct()
        Dim home = NewConfigHome()
        ' The older layout, directly under the top folder without the ECT level.
        Dim old = Path.Combine(home, "ELVENO Technology", "Moved")
        Directory.CreateDirectory(old)
        File.WriteAllText(Path.Combine(old, "keep.txt"), "x")
        ' Building the store alone moves the folder and creates the settings file in the new
        ' place.
        Dim store As New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "Moved")
        Assert.False(Directory.Exists(old))
        Assert.True(File.Exists(Path.Combine(home, "ELVENO Technology", "ECT", "Moved", "keep.txt")))
        Assert.True(File.Exists(Path.Combine(home, "ELVENO Technology", "ECT", "Moved", "Moved" & ECTGPSettings.APPLICATIONLEVEL_SETTINGS_EXTENSION)))
    End Sub

    <Fact>
    Public Sub InstallFolderComesFromTheMachineRegistryValue()
        Try
            ' The trailing backslash is kept; a subfolder name is appended straight after it,
            ' giving "/opt/ect\Bin".
            Registry.SetValue(MachineKey, "Path", "/opt/ect\")
            Assert.Equal("/opt/ect\", Folders.GET_Directory_Installation_ECT())
            Assert.Equal("/opt/ect\Bin", Folders.GET_Directory_Installation_ECT("Bin"))
            ' a per-user copy does not shadow the machine value for read-only lookups, and is removed
            Assert.True(SetECTClientSettingRegistryValue("Path", "/elsewhere"))
            Assert.Equal("/opt/ect\", GetECTClientSettingRegistryValue(True, "Path", Nothing))
            Assert.False(RegistryValueExists(UserKey, "Path"))
        Finally
            ' Restores the real install folder so later tests that load templates still find them.
            PointRegistryAtInstallFolder()
        End Try
    End Sub

    <Fact>
    Public Sub UserValueIsCreatedFromTheDefault()
        Dim name = "LvTest" & Guid.NewGuid().ToString("N")
        ' Not read-only: a missing user value is created with the default "d" and that default is
        ' returned.
        Assert.Equal("d", GetECTClientSettingRegistryValue(False, name, "d"))
        Assert.True(RegistryValueExists(UserKey, name))
        DeleteValue(UserKey, name)
        ' A key that does not exist under HKEY_USERS gives Nothing instead of an exception.
        Assert.Null(GetKey32("HKEY_USERS\x", False))
    End Sub

End Class
