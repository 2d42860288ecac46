Imports EcuMainMenuApp

<Collection("Main menu")>
Public Class SettingsTests

    <Fact>
    Public Sub SettingChangedInTheDialogIsThereAfterARestart()
        Using dialog As New ECTMainMenu.Settings
            dialog.Show()
            dialog.autohide.Checked = Not dialog.autohide.Checked
            Dim wanted = dialog.autohide.Checked
            dialog.OK_Button.PerformClick()
            ' A restart reads the settings file anew.
            MainMenuStartup.GeneralSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ECTMainMenu")
            Using reopened As New ECTMainMenu.Settings
                reopened.Show()
                Assert.Equal(wanted, reopened.autohide.Checked)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OscilloscopeButtonShowsAtTheStartOnlyWhenItsBoxIsChecked()
        Dim menu = Global.My.MyProject.Forms.MainMenuForm
        ' The start's profile (DEFAULT, made when there is none) holds the setting.
        UserProfiles.ProfileManagement.LoadCurrentUser()
        For Each wanted In {True, False}
            Using dialog As New ECTMainMenu.Settings
                dialog.Show()
                dialog.OSCILLOSCOPEMenu.Checked = wanted
                dialog.OK_Button.PerformClick()
            End Using
            ' The next start loads the profile and its settings anew.
            menu.EvteLioT.Visible = Not wanted
            UserProfiles.ProfileManagement.LoadCurrentUser()
            Assert.Equal(wanted, menu.EvteLioT.Available)
        Next
    End Sub

    ''' <summary>
    ''' Choosing the installation folder as the data folder asks first (message 51 or 52 of the main menu's file, in the
    ''' language the dialog shows, with both folders); the list of servers found is titled and headed.
    ''' </summary>
    <Fact>
    Public Sub MovingTheDataFolderAsksWithBothFoldersNamed()
        Dim shown As String = Nothing
        Using answer As New Timer With {.Interval = 150}
            AddHandler answer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                            shown = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                            box.DialogResult = DialogResult.No
                                        Next
                                    End Sub
            answer.Start()
            Using dialog As New ECTMainMenu.Settings
                dialog.Show()
                dialog.LanguageCombo.SelectedIndex = 1
                dialog.DataFolderIsInstallationFolder.Checked = True
            End Using
        End Using
        Assert.StartsWith($"Move the data from {LandaVik.Folders.GET_Directory_Data_ECT("")} to the installation folder {LandaVik.Folders.GET_Directory_Installation_ECT("")}?", shown)
        Assert.Equal("Communication servers found", MainMenuStartup.GetMenuTextWithDefault("ConfiguraIPServer", "IPLIST_TITLE", "L1"))
        Assert.Equal("Indirizzo IP", MainMenuStartup.GetMenuTextWithDefault("ConfiguraIPServer", "IPLIST_IP", "L0"))
    End Sub

End Class
