Imports LandaVik

''' <summary>
''' The main menu's window messages as the editor's message window (DalmeTra.ClsWindowMessaging) takes them (under Mono
''' they reach nobody across processes, so the test hands them to the handler): the workspace save runs at once, the
''' others leave a request the main timer acts on; the language message switches the texts at the editor's next periodic
''' update (CalibrationSession.RunPeriodicUpdate).
''' </summary>
Public Class WindowMessageTests

    Private Class MessageWindow
        Inherits DalmeTra.ClsWindowMessaging
        Public Sub Receive(msg As Integer, wParam As Integer, Optional lParam As Integer = 0)
            WndProc(Message.Create(Handle, msg, New IntPtr(wParam), New IntPtr(lParam)))
        End Sub
    End Class

    <Fact>
    Public Sub SaveWorkspaceWritesTheOpenCalibrationAndTheWindow()
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0}), w As New MessageWindow()
            Dim c = window.Calibration
            c.FormLoaded = True
            c.file_tabella = IO.Path.Combine(window.Data, "ENGINE_A.TABX")
            App.Data.StartupModule.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(App.Data.StartupModule.DeviceManagement, Nothing, App.Data.StartupModule.AlterDeviceMode, "DalmeTra", False, True, False)
            Dim main = Global.My.MyProject.Forms.MainForm
            main.SetBounds(100, 50, 700, 500)
            IO.Directory.CreateDirectory(IO.Path.Combine(window.Data, "Workspace"))
            ReportServices.WorkspaceState.ExportPending = True

            w.Receive(LorneNex.WM_ECTDN_SAVE_WORKSPACE, 0)

            Dim saved As New DataSet
            saved.ReadXml(IO.Path.Combine(window.Data, "Workspace", "~Export_CalibrationEditor"))
            Dim tool = saved.Tables("Tools").Rows(0)
            Assert.Equal({100, 50, 800, 550}, {"Left", "Top", "Right", "Bottom"}.Select(Function(k) CInt(tool(k))))
            Dim row = saved.Tables("CalibrationContents").Rows.Cast(Of DataRow).Single()
            Assert.Equal({"ENGINE", "T", c.file_tabella, "0"}, {"DeviceName", "CalibrationType", "CalibrationName", "Mode"}.Select(Function(k) CStr(row(k))))
        End Using
    End Sub

    <Fact>
    Public Sub RequestsWaitForTheTimerAndTheWindowsOwnSuspendIsIgnored()
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        Using w As New MessageWindow()
            CalibrationMessaging.CalibrationBridge.CalibrationFlagTwo = False
            ' The editor's own broadcast (its window id in WParam) changes nothing, another program's suspends.
            w.Receive(LorneNex.WM_ECTDN_SUSPENDCOMMUNICATION, SettingsIO.SettingsLoader.Get_UniqueWindowId(), 1)
            Assert.False(CalibrationMessaging.CalibrationBridge.CalibrationFlagTwo)
            w.Receive(LorneNex.WM_ECTDN_SUSPENDCOMMUNICATION, SettingsIO.SettingsLoader.Get_UniqueWindowId() + 1, 1)
            Assert.True(CalibrationMessaging.CalibrationBridge.CalibrationFlagTwo)
            w.Receive(LorneNex.WM_ECTDN_RESUMECOMMUNICATION, SettingsIO.SettingsLoader.Get_UniqueWindowId() + 1, 1)
            Assert.False(CalibrationMessaging.CalibrationBridge.CalibrationFlagTwo)
            ' A window-state request keeps its value for the timer, whose next tick minimizes the main form.
            w.Receive(LorneNex.WM_ECTDN_WINDOWSTATE, 1)
            Assert.True(CalibrationMessaging.CalibrationBridge.CalibrationFlagEight)
            Dim main = Global.My.MyProject.Forms.MainForm
            main.WindowState = FormWindowState.Normal
            CalibrationEditorCore.CalibrationSession.RunPeriodicUpdate()
            Assert.Equal(FormWindowState.Minimized, main.WindowState)
            Assert.False(CalibrationMessaging.CalibrationBridge.CalibrationFlagEight)
            main.WindowState = FormWindowState.Normal
        End Using
    End Sub

    <Fact>
    Public Sub LanguageMessageSwitchesTheTexts()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            window.Calibration.FormLoaded = True
            GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
            Assert.NotEqual(0, LorneNex.WM_ECTDN_LANGUAGE)
            Using messages As New MessageWindow
                ' Language 0 (Italian), as the main menu sends it.
                messages.Receive(LorneNex.WM_ECTDN_LANGUAGE, 0)
            End Using
            CalibrationEditorCore.CalibrationSession.RunPeriodicUpdate()
            Assert.Equal("L0", App.State.ApplicationState.LanguageCode)
            Assert.Equal("&Importa", App.State.ApplicationState.CalibrationEditors(0).importmenu.Text)
        End Using
    End Sub
End Class
