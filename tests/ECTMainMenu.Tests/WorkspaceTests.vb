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

    <Fact>
    Public Sub SavedWorkspaceHoldsNoToolThatIsNotRunning()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("STALE")
        End Using
        Assert.True(UserProfiles.ProfileManagement.SelectProfile("STALE"))
        Dim folder = LandaVik.Folders.GetWorkspaceDirectory("")
        ' The displays' part of an earlier save, when they ran; they are closed now.
        Dim earlier As New DataSet("Display_WorkSpace")
        earlier.Tables.Add("Tools").Columns.Add("ID")
        earlier.Tables("Tools").Rows.Add("Display")
        earlier.WriteXml(folder & "\~Export_Display", XmlWriteMode.WriteSchema)
        Dim workspace = Path.Combine(folder, "stale.XML")
        WorkspaceManagement.WorkspaceManager.WriteWorkspace(workspace)
        Dim saved As New DataSet
        saved.ReadXml(workspace)
        Assert.Equal(0, saved.Tables("Tools").Rows.Count)
    End Sub

End Class
