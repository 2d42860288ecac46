' Exercises user profiles end to end: creating one through the profile manager form, selecting it,
' exporting it with a workspace into an archive and importing it back, reading its stored
' description, and the labels of the device reassign dialog. Profiles live as files under the
' session's data folder and the active one is shared static state, so the class joins the "Main
' menu" collection.
Imports EcuMainMenuApp

<Collection("Main menu")>
Public Class ProfileTests

    ''' <summary>
    ''' Each profile is a folder named &lt;name&gt;.USR under USER in the data folder.
    ''' </summary>
    Private Shared Function ProfileFolder(name As String) As String
        Return Path.Combine(MenuSession.Data, "USER", name & ".USR")
    End Function

    <Fact>
    Public Sub CreatedProfileIsExportedWithItsWorkspaceAndImportedBack()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("RIG1")
        End Using
        Assert.True(UserProfiles.ProfileManagement.SelectProfile("RIG1"))
        Dim workspace = Path.Combine(LandaVik.Folders.GetWorkspaceDirectory(""), "rig1.XML")
        WorkspaceManagement.WorkspaceManager.WriteWorkspace(workspace)
        Dim profile = Path.Combine(ProfileFolder("RIG1"), "RIG1.PDBX")
        ' The profile's bytes are kept so the import can be compared byte for byte.
        Dim saved = File.ReadAllBytes(profile)
        Dim archive = Path.Combine(MenuSession.Data, "RIG1.XIP")
        MainMenuStartup.LoadProfileAndDevices("RIG1", archive, True)
        Assert.True(File.Exists(archive))

        ' Deleting the profile folder and the workspace first makes sure the files checked
        ' afterwards come from the archive.
        Directory.Delete(ProfileFolder("RIG1"), True)
        File.Delete(workspace)
        MainMenuStartup.ImportProfileArchive(archive, False, True)
        Assert.Equal(saved, File.ReadAllBytes(profile))
        Assert.True(File.Exists(workspace))
    End Sub

    <Fact>
    Public Sub SelectedProfileShowsItsStoredDescription()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("NOTES")
        End Using
        UserProfiles.ProfileManagement.UpdateProfileDescription("NOTES", "Bench rig")
        ' Opening the manager selects the active profile, which loads its description.
        Using manager As New ProfileManager.ProfileManagerForm
            manager.Show()
            Assert.Equal("Bench rig", manager.Descrizione.Text)
        End Using
        Dim description As String = "", used As Long
        UserProfiles.ProfileManagement.TryGetProfileInfo("NOTES", description, used)
        Assert.Equal("Bench rig", description)
    End Sub

    <Fact>
    Public Sub ReassignDialogExplainsItsRowColours()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("LEGEND")
        End Using
        ' Language L1 makes the labels the English texts compared below.
        MainMenuStartup.LanguageCode = "L1"
        MainMenuStartup.LastErrorMessage = "LEGEND"
        Using dialog As New DeviceMapping.AssignDeviceForm
            dialog.Show()
            Assert.Equal("The device file exists", dialog.fe_Label.Text)
            Assert.Equal("The device file does not exist", dialog.fdne_Label.Text)
        End Using
    End Sub

End Class
