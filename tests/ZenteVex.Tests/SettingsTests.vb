''' <summary>The settings page as the menu opens it: a box toggled is kept in the profile, read back at the next start and shows its menu.</summary>
<Collection("memory interface")>
Public Class SettingsTests

    ''' <summary>
    ''' The fixture is taken only so that xUnit runs this class in the shared collection; it is not
    ''' kept.
    ''' </summary>
    Public Sub New(fixture As MemoryInterfaceSession)
    End Sub

    <Fact>
    Public Sub ToggledOptionIsKeptInTheProfileAndShowsItsMenu()
        ' This is the default instance of the main MDI form, the same one the menu controller
        ' loads pages into.
        Dim form = Global.My.MyProject.Forms.frmMDI
        Dim settings = AppSession.DeviceSetupModule.DevicesXml
        ' The panel is cleared first so that Single() below finds exactly the one page loaded
        ' here; Single() throws if there are none or several.
        MenuNavigation.MenuController.ClearMainPanel()
        Assert.True(MenuNavigation.MenuController.LoadMenuPage("settingsmenu"))
        Dim page = form.MainPanel.Controls.OfType(Of ZenteVex.FrmSetCom).Single()
        Try
            Dim was = page._ResetDiagEnable_0.Checked
            ' Only the checkbox is changed; the test expects the page's own handler to write the
            ' profile and update the menu.
            page._ResetDiagEnable_0.Checked = Not was
            Dim stored = settings.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled", False)
            ' The profile stores the option as the strings "1" and "0".
            Assert.Equal(If(was, "0", "1"), stored)
            Assert.Equal(Not was, form.resetdiagnosticdatamenu2.Available)

            ' the start reads it back
            AppSession.DeviceSetupModule.ResetDiagEnabled = -1
            AppSession.DeviceSetupModule.SaveDeviceSettings()
            Assert.Equal(If(was, 0, 1), CInt(AppSession.DeviceSetupModule.ResetDiagEnabled))
        Finally
            ' The panel is cleared even when an assertion fails, so later tests start without this
            ' page.
            MenuNavigation.MenuController.ClearMainPanel()
        End Try
    End Sub

    <Fact>
    Public Sub KeyButtonTogglesTheCrpOutputAndTheOpenSettingsPageFollows()
        Dim form = Global.My.MyProject.Forms.frmMDI
        MenuNavigation.MenuController.ClearMainPanel()
        Assert.True(MenuNavigation.MenuController.LoadMenuPage("settingsmenu"))
        Dim page = form.MainPanel.Controls.OfType(Of ZenteVex.FrmSetCom).Single()
        Try
            Dim was = AppSession.DeviceSetupModule.CrpOutputEnabled
            form.Ekey.PerformClick()
            ' Expected new value: 0 becomes 1, and any other value becomes 0.
            Dim now = If(was = 0, 1, 0)
            Assert.Equal(now, CInt(AppSession.DeviceSetupModule.CrpOutputEnabled))
            Assert.Equal(CStr(now), AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "CRPOutput", "Enabled", False))
            ' The already open page reflects the change without being reloaded.
            Assert.Equal(now = 1, page._CRPenable_0.Checked)
        Finally
            MenuNavigation.MenuController.ClearMainPanel()
        End Try
    End Sub

    <Fact>
    Public Sub LanguageSwitchRelabelsTheMenu()
        Dim form = Global.My.MyProject.Forms.frmMDI
        Dim was = AppSession.DeviceSetupModule.DefaultLanguage
        Try
            ' Language 0 sets code "L0" and its own menu labels; language 1 relabels the same
            ' items.
            MenuNavigation.MenuController.ChangeLanguage(0)
            Assert.Equal("L0", AppSession.DeviceSetupModule.LanguageCode)
            Assert.Equal("Trasmetti/Ricevi", form.trasrecmenu2.Text)
            MenuNavigation.MenuController.ChangeLanguage(1)
            Assert.Equal("Transmit/Receive", form.trasrecmenu2.Text)
            Assert.Equal("Learn functions", form.learnfunctionsmenu2.Text)
            ' and the status bar names the profile under its own label
            Assert.StartsWith(" User: ", form.StatusBar.Items(0).Text)
        Finally
            ' The language in use before the test is restored even on failure.
            MenuNavigation.MenuController.ChangeLanguage(was)
        End Try
    End Sub

    <Fact>
    Public Sub MissingIncludeDeviceNameOptionIsStoredOffAtTheStart()
        Dim settings = AppSession.DeviceSetupModule.DevicesXml
        Dim remote = AppSession.DeviceSetupModule.RemoteDevice, alter = AppSession.DeviceSetupModule.AlterDevice
        ' the message after adding a file on, as its default leaves it; the include-device-name entry missing from the profile
        settings.Salva_Settaggi(remote, alter, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowMessageAfterAddingFile", "Enabled", "1")
        AppSession.DeviceSetupModule.SaveDeviceSettings()
        settings.Cancella_Settaggi(remote, alter, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled")
        AppSession.DeviceSetupModule.SaveDeviceSettings()
        ' Reloading settings with the entry missing writes it back as "0".
        Assert.Equal("0", settings.Carica_SingoloSettaggio(remote, alter, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", False))
        ' and the next start reads it back off
        AppSession.DeviceSetupModule.SaveDeviceSettings()
        ' A later reload then reads the option as off.
        Assert.Equal(0, CInt(AppSession.DeviceSetupModule.IncludeDeviceNameInCrp))
    End Sub
End Class
