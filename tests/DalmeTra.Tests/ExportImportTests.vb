''' <summary>
''' A calibration exported as ECSX (CalibrationReportWriter.ExportCalibrationToXml, the editor's Export > ECSX) or CDFX and
''' imported again by factory name (CalibrationManager.ApplyCalibrationValues, Import > ECSX; Calibration.ReadCdfx) gives
''' its values back.
''' The objects are read from the device file data/ENGINE.XML (descriptor T) as the editor reads them.
''' </summary>
Public Class ExportImportTests

    <Fact>
    Public Sub EcsxExportImportsBackTheValues()
        ' IDLE_SPEED 900, MAX_LOAD 90, the checksum (the maps and the curve after it: zeros, imported too).
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim file = IO.Path.Combine(window.Data, "ENGINE.ECSX")
            Assert.True(CalibrationExport.CalibrationReportWriter.ExportCalibrationToXml(0, file))
            ' Changed after the export: IDLE_SPEED 1200, MAX_LOAD 50.
            Array.Copy(New Byte() {&HB0, &H4, 50, 0}, window.Calibration.Calibration_0based_Array, 4)

            Assert.Equal(5, AppOptions.CalibrationManager.ApplyCalibrationValues(0, file, TalvaLor.Calibration.KeyFieldEnum.FactoryName))
            Assert.Equal(New Byte() {&H84, &H3, 90, 0}, window.Calibration.Calibration_0based_Array.Take(4).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub EcsxImportBringsBackAMapCell()
        ' FUEL_MAP (bytes 6-16: rpm 10 20 30, load 40 80, then the cells by load row): the cell at load 80 / rpm 20 is byte 15.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6})
            Dim file = IO.Path.Combine(window.Data, "ENGINE.ECSX")
            Assert.True(CalibrationExport.CalibrationReportWriter.ExportCalibrationToXml(0, file))
            window.Calibration.Calibration_0based_Array(15) = 77

            AppOptions.CalibrationManager.ApplyCalibrationValues(0, file, TalvaLor.Calibration.KeyFieldEnum.FactoryName)
            Assert.Equal(New Byte() {10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6}, window.Calibration.Calibration_0based_Array.Skip(6).Take(11).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub EcsxWithTheSingleValuesAloneImportsThem()
        ' A file holding only the table of single values (as the plausibility check's program writes one).
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim file = IO.Path.Combine(window.Data, "ENGINE.ECSX")
            Assert.True(CalibrationExport.CalibrationReportWriter.ExportCalibrationToXml(0, file))
            Dim ds As New DataSet
            ds.ReadXml(file, XmlReadMode.ReadSchema)
            For Each t In ds.Tables.Cast(Of DataTable)().Where(Function(x) x.TableName <> "CalibrationValues").ToList()
                ds.Tables.Remove(t)
            Next
            ds.WriteXml(file, XmlWriteMode.WriteSchema)
            Array.Copy(New Byte() {&HB0, &H4, 50, 0}, window.Calibration.Calibration_0based_Array, 4)

            AppOptions.CalibrationManager.ApplyCalibrationValues(0, file, TalvaLor.Calibration.KeyFieldEnum.FactoryName)
            Assert.Equal(New Byte() {&H84, &H3, 90, 0}, window.Calibration.Calibration_0based_Array.Take(4).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub CdfxExportImportsBackTheValues()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim file = IO.Path.Combine(window.Data, "ENGINE.CDFX")
            ' Objects named by factory name (the CDFX key field), as Export > CDFX writes them: the table with its checksum.
            App.State.ApplicationState.PrimaryKeyField = TalvaLor.Calibration.KeyFieldEnum.FactoryName
            Assert.True(CalibrationGrid2.CalibrationGridModule.WriteCdfFile(0, file, "ENGINE", "", "", 225, window.Calibration.Calibration_0based_Array.ToArray(), False, Nothing))
            Array.Copy(New Byte() {&HB0, &H4, 50, 0}, window.Calibration.Calibration_0based_Array, 4)

            ' As Import > CDFX reads it, by factory name.
            Dim placed, inFile, byFactoryName, byDisplayName, byAsapName As Integer
            Assert.True(window.Calibration.ReadCdfx(False, True, Nothing, "All", 0, window.Device, IO.File.ReadAllBytes(file), False, TalvaLor.Calibration.KeyFieldEnum.FactoryName, placed, inFile, byFactoryName, byDisplayName, byAsapName))
            Assert.Equal(New Byte() {&H84, &H3, 90, 0}, window.Calibration.Calibration_0based_Array.Take(4).ToArray())
        End Using
    End Sub
End Class
