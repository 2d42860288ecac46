' Checks workspace files: writing one records the active profile and help language, so loading it
' restores both, and a workspace another program holds open must leave the main menu shown.
Imports EcuMainMenuApp

<Collection("Main menu")>
Public Class WorkspaceTests

    <Fact>
    Public Sub SavedWorkspaceIsReloadedWithItsProfileAndLanguage()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("BENCH")
        End Using
        Assert.True(UserProfiles.ProfileManagement.SelectProfile("BENCH"))
        MainMenuStartup.HelpLanguageIndex = 0
        Dim workspace = Path.Combine(LandaVik.Folders.GetWorkspaceDirectory(""), "bench.XML")
        WorkspaceManagement.WorkspaceManager.WriteWorkspace(workspace)
        Assert.True(File.Exists(workspace))

        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("OTHER")
        End Using
        ' Switching to OTHER and help index 1 makes the assertions below depend on the loaded
        ' file, not on leftover state.
        UserProfiles.ProfileManagement.SelectProfile("OTHER")
        MainMenuStartup.HelpLanguageIndex = 1
        WorkspaceManagement.WorkspaceManager.LoadWorkspaceFile(workspace, True)
        Assert.Equal("BENCH", MainMenuStartup.ActiveProfileName)
        ' HelpLanguageIndex 0 saved in the workspace comes back as language code L0.
        Assert.Equal("L0", MainMenuStartup.LanguageCode)
    End Sub

    <Fact>
    Public Sub WorkspaceThatCannotBeCopiedLeavesTheMainMenuShown()
        Dim workspace = Path.Combine(LandaVik.Folders.GetWorkspaceDirectory(""), "held.XML")
        File.WriteAllText(workspace, "<Workspace />")
        ' Held open, unshared, by another program: the temporary copy cannot be made.
        Using held As New FileStream(workspace, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            ' FileShare.None keeps the file locked for the whole call, so the copy fails inside
            ' LoadWorkspaceFile.
            WorkspaceManagement.WorkspaceManager.LoadWorkspaceFile(workspace, True)
        End Using
        Assert.True(Global.My.MyProject.Forms.MainMenuForm.Visible)
    End Sub

End Class
