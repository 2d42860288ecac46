Imports EcuMainMenuApp
Imports Microsoft.Win32

' A saved workspace that holds the calibration editor: loading it asks the menu's timer to start the editor, which
' copies the workspace to the name the editor reads at a start with /LOADWORKSPACE (~Import_CalibrationEditor).
<Collection("Main menu")>
Public Class CalibrationEditorHandOverTests

    <Fact>
    Public Sub SavedWorkspaceIsHandedToTheEditorTheMenuStarts()
        Dim install = Path.Combine(MenuSession.Data, "editor")
        Directory.CreateDirectory(Path.Combine(install, "Bin"))
        Dim args = Path.Combine(install, "Bin", "args.txt")
        File.WriteAllText(Path.Combine(install, "Bin", "DalmeTra.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & args & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(install, "Bin", "DalmeTra.exe")).WaitForExit()
        Using manager As New ProfileManager.ProfileManagerForm
            manager.CreateProfile("EDITOR")
        End Using
        Assert.True(UserProfiles.ProfileManagement.SelectProfile("EDITOR"))
        Dim folder = LandaVik.Folders.GetWorkspaceDirectory("")
        Dim workspace = Path.Combine(folder, "editor.XML")
        WorkspaceManagement.WorkspaceManager.WriteWorkspace(workspace)
        ' The editor's part of the saved workspace (its window and the calibration it had open).
        Dim saved As New DataSet
        saved.ReadXml(workspace)
        saved.Tables("Tools").Rows.Add("CalibrationEditor", False, 0, 100, 0, 900, 700)
        saved.WriteXml(workspace, XmlWriteMode.WriteSchema)

        Registry.SetValue(MenuSession.SettingsKey, "Path", install)
        ' A temporary copy of its own (the database manager keeps what it read under a file's name: the start's test reads ~Current).
        WorkspaceManagement.WorkspaceManager.TempFileSuffix = "HandOver"
        Try
            MainMenuStartup.IsAutoSaveEnabled = False
            WorkspaceManagement.WorkspaceManager.LoadWorkspaceFile(workspace, True)
            Assert.True(MainMenuStartup.IsDeviceListLoaded)
            Dim menu = Global.My.MyProject.Forms.MainMenuForm
            GetType(MainMenu.MainMenuForm).GetMethod("ProcessPendingRequests", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(menu, Nothing)
            Dim watch = Stopwatch.StartNew()
            While (Not File.Exists(args) OrElse New FileInfo(args).Length = 0) AndAlso watch.ElapsedMilliseconds < 5000
                Threading.Thread.Sleep(100)
            End While
            Assert.Contains("/LOADWORKSPACE", File.ReadAllText(args))
            ' (under the name the editor reads, in the workspace folder: Mono's file names are case-sensitive)
            Assert.Contains(Path.Combine(folder, "~Import_CalibrationEditor"), Directory.GetFiles(folder))
            Dim handed As New DataSet
            handed.ReadXml(Path.Combine(folder, "~Import_CalibrationEditor"))
            Assert.Equal(100, CInt(handed.Tables("Tools").Select("ID = 'CalibrationEditor'").Single()("Left")))
        Finally
            Registry.SetValue(MenuSession.SettingsKey, "Path", MenuSession.Install)
            MainMenuStartup.IsAutoSaveEnabled = False
            MainMenuStartup.IsDeviceListLoaded = False
            ' (the editor's start turns the menu's timer on)
            Global.My.MyProject.Forms.MainMenuForm.MainTimer.Enabled = False
            File.Delete(workspace)
            WorkspaceManagement.WorkspaceManager.TempFileSuffix = "Current"
        End Try
    End Sub

End Class
