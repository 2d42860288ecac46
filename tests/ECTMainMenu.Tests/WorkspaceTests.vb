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
        UserProfiles.ProfileManagement.SelectProfile("OTHER")
        MainMenuStartup.HelpLanguageIndex = 1
        WorkspaceManagement.WorkspaceManager.LoadWorkspaceFile(workspace, True)
        Assert.Equal("BENCH", MainMenuStartup.ActiveProfileName)
        Assert.Equal("L0", MainMenuStartup.LanguageCode)
    End Sub

End Class
