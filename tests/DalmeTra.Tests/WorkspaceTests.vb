Imports LandaVik

''' <summary>
''' The workspace the main menu keeps for the editor: what WorkspaceState.ExportWorkspace writes (~Export_CalibrationEditor)
''' comes back as ~Import_CalibrationEditor (the copy the main menu makes before a start with /LOADWORKSPACE), and
''' ImportWorkspace puts the main window back and reopens the calibration file in a window.
''' </summary>
Public Class WorkspaceTests

    <Fact>
    Public Sub HandedBackWorkspaceReopensTheCalibrationFileAndTheWindow()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            ' The file the window shows: IDLE_SPEED 1000, the checksum, the map and the curve.
            Dim file = IO.Path.Combine(window.Data, "ENGINE_B.TABX")
            Dim bytes As Byte() = {&HE8, &H3, 90, 0, 69, 1, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9, 10, 20, 30, 40, 50, 60, 1, 2, 3, 4, 5, 6, 7, 8, 9}
            IO.File.WriteAllText(file, "<MAP><CDFA><DeviceName>ENGINE</DeviceName><Descriptor>T</Descriptor><Notes /><Data>" & Convert.ToBase64String(bytes) & "</Data></CDFA></MAP>")
            Dim c = window.Calibration
            c.FormLoaded = True
            c.file_tabella = file
            c.Requested_Calibration_Category_assignment = LorneNex.SoftwareCategory.MainCalibration
            App.Data.StartupModule.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(App.Data.StartupModule.DeviceManagement, Nothing, App.Data.StartupModule.AlterDeviceMode, "DalmeTra", False, True, False)
            Dim main = Global.My.MyProject.Forms.MainForm
            main.SetBounds(100, 50, 700, 500)
            ' The workspace folder, as the installer lays it down.
            Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(window.Data, "Workspace")).FullName
            ReportServices.WorkspaceState.ExportPending = True
            ReportServices.WorkspaceState.ExportWorkspace()

            ' The window closed and moved; the main menu hands the workspace back.
            c.FormLoaded = False
            c.Calibration_0based_Array = New Byte(37) {}
            main.SetBounds(0, 0, 300, 200)
            IO.File.Copy(IO.Path.Combine(folder, "~Export_CalibrationEditor"), IO.Path.Combine(folder, "~Import_CalibrationEditor"))
            CalibrationEditorCore.CalibrationSession.IsOnline = True
            Try
                ReportServices.WorkspaceState.ImportWorkspace()
            Finally
                CalibrationEditorCore.CalibrationSession.IsOnline = False
            End Try

            Assert.Equal(New Drawing.Rectangle(100, 50, 700, 500), main.Bounds)
            Dim back = App.State.ApplicationState.Calibrations.Single(Function(x) x.FormLoaded)
            Assert.Equal(file, back.file_tabella.Replace("\"c, "/"c))
            Assert.Equal(New Byte() {&HE8, &H3}, back.Calibration_0based_Array.Take(2))
        End Using
    End Sub
End Class
