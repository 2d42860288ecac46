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
        UserProfiles.ProfileManager2.LoadCurrentUser()
        For Each wanted In {True, False}
            Using dialog As New ECTMainMenu.Settings
                dialog.Show()
                dialog.OSCILLOSCOPEMenu.Checked = wanted
                dialog.OK_Button.PerformClick()
            End Using
            ' The next start loads the profile and its settings anew.
            menu.EvteLioT.Visible = Not wanted
            UserProfiles.ProfileManager2.LoadCurrentUser()
            Assert.Equal(wanted, menu.EvteLioT.Available)
        Next
    End Sub

End Class
