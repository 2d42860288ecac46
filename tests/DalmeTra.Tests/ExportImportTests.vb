Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' A calibration exported as ECSX (CalibrationReportWriter.ExportCalibrationToXml, the editor's Export > ECSX) and
''' imported again by factory name (CalibrationManager.ApplyCalibrationValues, Import > ECSX) gives its values back.
''' The objects are read from the device file data/ENGINE.XML (descriptor T) as the editor reads them.
''' </summary>
Public Class ExportImportTests

    <Fact>
    Public Sub EcsxExportImportsBackTheValues()
        Dim root = IO.Path.GetDirectoryName(GetType(ExportImportTests).Assembly.Location)
        While Not IO.Directory.Exists(IO.Path.Combine(root, "install", "Templates"))
            root = IO.Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", IO.Path.Combine(root, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        comm.DevIDVAR("ENGINE") = New DeviceMapClass With {.LSBMSB = True}
        Dim device As New DataSet
        device.ReadXml(IO.Path.Combine(root, "tests", "DalmeTra.Tests", "data", "ENGINE.XML"))
        Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        calibration.BasicCalibrationInfo.Devicename = "ENGINE"
        calibration.Notes = ""
        calibration.memorySize = 6
        App.State.ApplicationState.Calibrations = {calibration}
        ' English, as the editor runs with the installer's language 1033.
        App.State.ApplicationState.LanguageIndex = 1
        Assert.True(calibration.Leggi_descrittore_dtb(False, True, Nothing, "All", device, "T", 0, True))
        ' IDLE_SPEED 900, MAX_LOAD 90, the checksum.
        calibration.Calibration_0based_Array = {&H84, &H3, 90, 0, 225, 0}
        calibration.BasicCalibrationInfo.num_bytes_tabella = 6

        Dim data = IO.Path.Combine(IO.Path.GetTempPath(), "dalmetra" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(data, "DEVICE", "ENGINE.DEV"))
        IO.File.Copy(IO.Path.Combine(root, "tests", "DalmeTra.Tests", "data", "ENGINE.XML"), IO.Path.Combine(data, "DEVICE", "ENGINE.DEV", "ENGINE.XML"))
        Dim dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(data)
        Try
            App.Data.StartupModule.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo() With {.DisableSettingWriteProperty = True}
            App.Data.StartupModule.GpSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "DalmeTra")
            Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, App.Data.StartupModule.DeviceManagementHost, App.Data.StartupModule.DeviceManagement))
            App.State.ApplicationState.CalibrationEditors = {New DalmeTra.CalibC(0, Nothing)}
            calibration.JalvaNoObj = App.Data.StartupModule.DeviceXmlStore
            calibration.Device_della_calibrazione_fullPathDeviceName = IO.Path.Combine(data, "DEVICE", "ENGINE.DEV", "ENGINE.XML")

            ' The window's tree of groups and objects, as the load builds it.
            App.State.ApplicationState.PixelColors = New Drawing.Color(4, 2, 2) {}
            CalibrationTreeView.CalibrationTreeBuilder.RebuildGroupTree(0)
            Dim file = IO.Path.Combine(data, "ENGINE.ECSX")
            Assert.True(CalibrationExport.CalibrationReportWriter.ExportCalibrationToXml(0, file))
            ' Changed after the export: IDLE_SPEED 1200, MAX_LOAD 50.
            calibration.Calibration_0based_Array = {&HB0, &H4, 50, 0, 225, 0}

            Assert.Equal(2, AppOptions.CalibrationManager.ApplyCalibrationValues(0, file, TalvaLor.Calibration.KeyFieldEnum.FactoryName))
            Assert.Equal(New Byte() {&H84, &H3, 90, 0}, calibration.Calibration_0based_Array.Take(4).ToArray())
        Finally
            LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
        End Try
    End Sub
End Class
