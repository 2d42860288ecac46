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

End Class
