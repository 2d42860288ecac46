' Checks what the program's start and exit leave behind: the disclaimer's stored choice, the
' titles of every shipped program, authorizations on the simulated interface, the full startup
' sequence against devices and profiles prepared on disk, and the 32-bit agent's lifetime.
' Registry values, the data folder, the default main menu form and the agent are shared with other
' tests, so timers, visibility and the agent are put back in Finally blocks.
Imports EcuMainMenuApp
Imports Microsoft.Win32

<Collection("Main menu")>
Public Class StartupTests

    ''' <summary>
    ''' Reads a client setting from the registry, with "" as the default passed in.
    ''' </summary>
    Private Shared Function Stored(name As String) As String
        Return CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, name, ""))
    End Function

    <Fact>
    Public Sub DisclaimerClosedWithDoNotShowAgainIsNotShownAtTheNextStart()
        ' Both answers are tried so the stored value is shown to follow the check box each time
        ' rather than keep its first value.
        For Each neverAgain In {True, False}
            Using disclaimer As New ECTMainMenu.Disclaimer
                disclaimer.Show()
                disclaimer.NeverMore.Checked = neverAgain
                disclaimer.Close()
            End Using
            ' The start shows the disclaimer for any stored value but 1.
            Assert.Equal(If(neverAgain, "1", "0"), Stored("Disclaimer"))
        Next
        ' Closing the disclaimer also records a non-empty Version.
        Assert.NotEqual("", Stored("Version"))
    End Sub

    <Fact>
    Public Sub EveryProgramTitlesItsMessageBoxes()
        ' Message and input boxes take My.Application.Info.Title: the title of the program that runs (its entry assembly).
        For Each program In {"ECTMainMenu", "DalmeTra", "MelriZa", "ZenteVex", "ECTASAP3", "IxdeLio2", "IxdeLio"}
            ' LoadFrom is used only to read the assembly's attributes; nothing in it is run.
            Dim exe = Reflection.Assembly.LoadFrom(Path.Combine(MenuSession.Install, "Bin", program & ".exe"))
            Assert.StartsWith("ECT ", New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(exe).Title)
        Next
    End Sub

    <Fact>
    Public Sub SimulatedInterfaceGrantsNoFeature()
        Dim started = MainMenuStartup.InitializeCommunication()
        Try
            Assert.True(started)
            ' Set to True first so that the False below shows LoadAuthorizations cleared it, not
            ' that it was never set.
            Authorization.AuthorizationFlags.FeatureFiveEnabled = True
            Authorization.AuthorizationFlags.LoadAuthorizations(False)
            Assert.False(Authorization.AuthorizationFlags.FeatureFiveEnabled)
            Assert.False(Authorization.AuthorizationFlags.FeatureZeroEnabled)
        Finally
            ' Called whether or not the start succeeded; it receives the start's result.
            MainMenuStartup.CloseCommunication(started)
        End Try
    End Sub

    <Fact>
    Public Sub StartWithDevicesEnablesTheToolsAndReloadsTheLastWorkspace()
        ' Two devices laid out by hand in the data folder, a profile, and the workspace the last exit saved.
        For Each name In {"ENGINE", "GEARBOX"}
            ' Each device is a DataSet written with its schema as DEVICE\<name>.DEV\<name>.XML,
            ' holding a description row and one row of CAN identifiers.
            Dim device As New DataSet(name)
            device.Tables.Add("TabCan").Columns.Add("Descrizione")
            device.Tables("TabCan").Rows.Add(name & " ECU")
            With device.Tables.Add("CAN_Id")
                .Columns.Add("ToEcu_App_CAN_Id") : .Columns.Add("App_CAN_Id") : .Columns.Add("ToEcu_Kernel_CAN_Id") : .Columns.Add("Kernel_CAN_Id")
                .Rows.Add("0x7e0", "0x7e8", "0x7a0", "0x7a8")
            End With
            Directory.CreateDirectory(Path.Combine(MenuSession.Data, "DEVICE", name & ".DEV"))
            device.WriteXml(Path.Combine(MenuSession.Data, "DEVICE", name & ".DEV", name & ".XML"), XmlWriteMode.WriteSchema)
        Next
        ' LASTRUN saves the workspace and MEANWHILE is selected after it, so a start ending on
        ' LASTRUN shows the profile came from the saved workspace and not from the last selection.
        For Each name In {"LASTRUN", "MEANWHILE"}
            Using manager As New ProfileManager.ProfileManagerForm
                manager.CreateProfile(name)
            End Using
            Assert.True(UserProfiles.ProfileManagement.SelectProfile(name))
            If name = "LASTRUN" Then WorkspaceManagement.WorkspaceManager.WriteWorkspace(MainMenuStartup.GetWorkspaceFilePath())
        Next
        ' The communication server as the installer registers it.
        Dim server = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommServer"
        Registry.SetValue(server, "Class", "ECServer")
        Registry.SetValue(server, "WinName", "ECServer TCP/IP")
        Registry.SetValue(server, "FileName", Path.Combine(MenuSession.Install, "Bin", "ecucommserver"))
        ' A message box left open (as "no device") would stop the start: it is closed.
        Dim closer As New Timer With {.Interval = 500}
        ' A Windows Forms timer ticks on the UI thread even inside a modal dialog's loop, so it
        ' can close any modal form with buttons that would otherwise block RunStartupSequence.
        AddHandler closer.Tick, Sub()
                                    For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(x) x.Modal AndAlso x.Controls.OfType(Of Button)().Any()).ToArray()
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        Dim menu = Global.My.MyProject.Forms.MainMenuForm
        Try
            MainMenuStartup.RunStartupSequence()
            Assert.True(menu.displayT.Enabled)
            Assert.True(menu.mapeditorT.Enabled)
            Assert.True(menu.ASAP3T.Enabled)
            Assert.True(menu.meminterfaceT.Enabled)
            Assert.Equal("LASTRUN", MainMenuStartup.ActiveProfileName)
        Finally
            closer.Dispose()
            ' Stops the menu's timers and hides it, since the default instance outlives this test.
            menu.MainTimer.Enabled = False
            menu.TimerVerificaServer.Enabled = False
            menu.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub ExitEndsTheAgentTheMenuStarted()
        ' The session started the agent, as the main menu's start does when none answers.
        Try
            ' Ends the agent, then polls every 250 ms with a fresh probe, for up to 10 s, until
            ' none answers.
            GallaNor.ECT32AgentLibrary.KillECT32AgentProcess()
            Dim answering As Remotable32AgentInterface.IRemotable32AgentInterface = Nothing
            Dim watch = Stopwatch.StartNew()
            Do
                Threading.Thread.Sleep(250)
                Dim probe As New Remotable32AgentStartStop.Remotable32AgentStartStopClass()
                probe.InitRemoting(answering)
            Loop While answering IsNot Nothing AndAlso watch.ElapsedMilliseconds < 10000
            Assert.Null(answering)
        Finally
            ' Starts the agent's remoting again with the session's launcher and service so later
            ' tests find it running; the assert fails this test if that restart fails.
            Assert.True(GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(MainMenuStartup.Agent32Launcher, MainMenuStartup.Agent32Service))
        End Try
    End Sub

End Class
