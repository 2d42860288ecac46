''' <summary>
''' The workspace (WorkspaceState.ExportWorkspace, as a load or the main menu's save-workspace message runs it): the
''' calibration a window holds is written to the data folder's Workspace\~Export_CalibrationEditor, which the main menu
''' hands back as ~Import_ for the next start (/LOADWORKSPACE).
''' </summary>
Public Class WorkspaceTests

    <Fact>
    Public Sub OpenCalibrationIsKeptInTheWorkspace()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            window.Calibration.FormLoaded = True
            window.Calibration.file_tabella = IO.Path.Combine(window.Data, "ENGINE.TABX")
            window.Calibration.device_selezionato_descrizione_IDSymbol = "ENGINE ECU"
            ReportServices.WorkspaceState.ExportPending = True
            ReportServices.WorkspaceState.ExportWorkspace()

            Dim kept As New DataSet
            kept.ReadXml(IO.Path.Combine(window.Data, "Workspace", "~Export_CalibrationEditor"))
            Dim row = kept.Tables("CalibrationContents").Rows.Cast(Of DataRow).Single()
            Assert.Equal(window.Calibration.file_tabella, row("CalibrationName"))
            Assert.Equal("ENGINE ECU", row("DeviceDescription"))
            Assert.Equal("T", row("CalibrationType"))
            Assert.Equal("0", row("Mode"))
        End Using
    End Sub
End Class
