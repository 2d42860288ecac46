''' <summary>
''' A calibration exported as ECSX (CalibrationReportWriter.ExportCalibrationToXml, the editor's Export > ECSX) and
''' imported again by factory name (CalibrationManager.ApplyCalibrationValues, Import > ECSX) gives its values back.
''' The objects are read from the device file data/ENGINE.XML (descriptor T) as the editor reads them.
''' </summary>
Public Class ExportImportTests

    <Fact>
    Public Sub EcsxExportImportsBackTheValues()
        ' IDLE_SPEED 900, MAX_LOAD 90, the checksum.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim file = IO.Path.Combine(window.Data, "ENGINE.ECSX")
            Assert.True(CalibrationExport.CalibrationReportWriter.ExportCalibrationToXml(0, file))
            ' Changed after the export: IDLE_SPEED 1200, MAX_LOAD 50.
            window.Calibration.Calibration_0based_Array = {&HB0, &H4, 50, 0, 225, 0}

            Assert.Equal(2, AppOptions.CalibrationManager.ApplyCalibrationValues(0, file, TalvaLor.Calibration.KeyFieldEnum.FactoryName))
            Assert.Equal(New Byte() {&H84, &H3, 90, 0}, window.Calibration.Calibration_0based_Array.Take(4).ToArray())
        End Using
    End Sub
End Class
