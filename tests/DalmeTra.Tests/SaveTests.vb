' Three tests of saving a calibration table, each building its own one-table application state
' before it saves. The first two build that state by hand: a communication object taken after an
' IP is written to the registry, a device map entry for ENGINE, a 6-byte table and a checksum
' object. They then point the data folder at a fresh temporary folder with an empty DEVICE
' subfolder, register the install folder found above the test assembly, set up the database
' manager and create editor 0. The third uses the EngineWindow fixture and clicks Save through a
' DialogDriver handler. Each test that changes the data folder restores the earlier one in its
' Finally block.
Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' Saving a calibration window's table to an XML calibration file (CalibrationGridModule.SaveCalibrationTable, as save
''' and save as call it): the file holds the table's bytes with the checksum computed over them.
''' </summary>
Public Class SaveTests

    <Fact>
    Public Sub SavedFileHoldsTheChangedValueAndItsChecksum()
        ' The IP setting is written under the current user before GetIps(False) is asked for its
        ' list, and the test uses the first entry's communication object.
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        ' An entry for the device name set below, marked LSBMSB, matching a table whose words are
        ' stored low byte first (0x84, 0x03 is 900).
        comm.DevIDVAR("ENGINE") = New DeviceMapClass With {.LSBMSB = True}
        Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        calibration.BasicCalibrationInfo.Devicename = "ENGINE"
        calibration.descriptorName = "T"
        calibration.Notes = ""
        ' IDLE_SPEED 900 (0x0384), MAX_LOAD 90, then the 2-byte checksum (a byte sum) not yet written.
        calibration.Calibration_0based_Array = {&H84, &H3, 90, 0, 0, 0}
        ' The table length matches the six array bytes, so the checksum's bytes 4..5 are its last
        ' two.
        calibration.BasicCalibrationInfo.num_bytes_tabella = 6
        ' Type 10 with the standard sum subtype makes this object the checksum; placed at byte 4
        ' with length 2, the expected file shows it as the sum of bytes 0..3.
        Dim sum As New OggettoDescrittoreClassFromDatabase With {.tipo = 10, .SubType = ZalreTra.CheckSum.SolteViaSumTypeId.ELVENOStandard}
        sum.byte_inizio.QByte = 4
        sum.lunghezza_in_bytes.QByte = 2
        ' Slot 0 is left empty and num_oggetti is 1, so the objects are counted from index 1.
        calibration.OGGETTI_ARRAY = {Nothing, sum}
        calibration.num_oggetti = 1
        ' Window index 0, passed to the save and to the editor below, refers to this single entry.
        App.State.ApplicationState.Calibrations = {calibration}
        App.Data.StartupModule.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo() With {.DisableSettingWriteProperty = True}
        ' The window reads the device list of the data folder (an empty one here).
        Dim data = IO.Path.Combine(IO.Path.GetTempPath(), "dalmetra" & Guid.NewGuid().ToString("N"))
        ' The GUID in the name gives each run its own folder, so no earlier run's files are seen.
        IO.Directory.CreateDirectory(IO.Path.Combine(data, "DEVICE"))
        Dim install = IO.Path.GetDirectoryName(GetType(SaveTests).Assembly.Location)
        ' Climbs one folder at a time from the assembly's folder until a parent holds
        ' install/Templates.
        While Not IO.Directory.Exists(IO.Path.Combine(install, "install", "Templates"))
            install = IO.Path.GetDirectoryName(install.TrimEnd("/"c))
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", IO.Path.Combine(install, "install"))
        ' Kept so the Finally block can put the data folder back.
        Dim dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(data)
        Try
            ' Created only after the data folder has been switched to the temporary one.
            App.Data.StartupModule.GpSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "DalmeTra")
            ' The database manager the program finds at its start (here one hosted in the test's process when no service answers).
            Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, App.Data.StartupModule.DeviceManagementHost, App.Data.StartupModule.DeviceManagement))
            ' The editor for window 0 sits at the same index as its calibration.
            App.State.ApplicationState.CalibrationEditors = {New DalmeTra.CalibC(0, Nothing)}

            Dim file = IO.Path.Combine(data, "SAVED.TABX")
            Dim cancelled As Boolean
            ' The call's return value is not checked here; the file written is what the test reads
            ' back.
            CalibrationGrid2.CalibrationGridModule.SaveCalibrationTable(0, file, True, cancelled)

            Dim saved As New DataSet
            ' ReadXml infers the tables from the elements, so the CDFA element becomes a table
            ' with one row per entry.
            saved.ReadXml(file)
            Dim row = saved.Tables("CDFA").Rows(0)
            Assert.Equal("T", row("Descriptor"))
            ' 0x84 + 0x03 + 90 = 225, low byte first.
            Assert.Equal(New Byte() {&H84, &H3, 90, 0, 225, 0}, Convert.FromBase64String(CStr(row("Data"))))
        Finally
            ' Only the data folder is restored; the registry values and application state stay as
            ' the test set them.
            LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
        End Try
    End Sub

    ''' <summary>A binary table file that cannot be written (its folder is gone) is not reported saved: the table stays changed.</summary>
    <Fact>
    Public Sub TableFileThatCannotBeWrittenIsNotReportedSaved()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        comm.DevIDVAR("ENGINE") = New DeviceMapClass With {.LSBMSB = True}
        Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        calibration.BasicCalibrationInfo.Devicename = "ENGINE"
        ' The binary format, with a .TAB name, sends the save down the binary-file path rather
        ' than the XML one of the first test.
        calibration.BasicCalibrationInfo.Binary_Format = True
        calibration.descriptorName = "T"
        calibration.Notes = ""
        calibration.Calibration_0based_Array = {&H84, &H3, 90, 0, 0, 0}
        calibration.BasicCalibrationInfo.num_bytes_tabella = 6
        Dim sum As New OggettoDescrittoreClassFromDatabase With {.tipo = 10, .SubType = ZalreTra.CheckSum.SolteViaSumTypeId.ELVENOStandard}
        sum.byte_inizio.QByte = 4
        sum.lunghezza_in_bytes.QByte = 2
        calibration.OGGETTI_ARRAY = {Nothing, sum}
        calibration.num_oggetti = 1
        App.State.ApplicationState.Calibrations = {calibration}
        App.Data.StartupModule.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo() With {.DisableSettingWriteProperty = True}
        Dim data = IO.Path.Combine(IO.Path.GetTempPath(), "dalmetra" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(data, "DEVICE"))
        Dim install = IO.Path.GetDirectoryName(GetType(SaveTests).Assembly.Location)
        While Not IO.Directory.Exists(IO.Path.Combine(install, "install", "Templates"))
            install = IO.Path.GetDirectoryName(install.TrimEnd("/"c))
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", IO.Path.Combine(install, "install"))
        Dim dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(data)
        Try
            App.Data.StartupModule.GpSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "DalmeTra")
            Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, App.Data.StartupModule.DeviceManagementHost, App.Data.StartupModule.DeviceManagement))
            App.State.ApplicationState.CalibrationEditors = {New DalmeTra.CalibC(0, Nothing)}
            ' The table is marked changed first, so the test can check that a failed save leaves
            ' the mark.
            App.State.ApplicationState.SetTableModified(0, True)

            ' GONE is never created, so the file cannot be written.
            Dim file = IO.Path.Combine(data, "GONE", "SAVED.TAB")
            Dim cancelled As Boolean
            ' A write that cannot happen must make the save return False.
            Assert.False(CalibrationGrid2.CalibrationGridModule.SaveCalibrationTable(0, file, True, cancelled))
            Assert.False(IO.File.Exists(file))
            ' Still True: the table stays marked as changed.
            Assert.True(App.State.ApplicationState.GetTableModified(0))
        Finally
            LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
        End Try
    End Sub

    ''' <summary>Save as of the ECU's table not yet read whole, with no ECU answering: nothing is written and the communication problem is shown.</summary>
    <Fact>
    Public Sub SaveAsOfAnEcuTableThatCannotBeReadShowsTheCommunicationProblem()
        ' The fixture's table already holds its checksum, 225 in byte 4.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            ' These give save as its table kind, category and folder; NomeInCalibrazione "SAVED"
            ' is where the dialog's file name SAVED.TAB comes from.
            window.Calibration.BasicCalibrationInfo.TabelType = 1
            window.Calibration.Requested_Calibration_Category_assignment = LandaVik.LorneNex.SoftwareCategory.MainCalibration
            window.Calibration.DIRTROVATA_EDITOR = window.Data
            window.Calibration.NomeInCalibrazione = "SAVED"
            ' Forms already open are set aside, so that only an alert raised by this save is
            ' counted.
            Dim before = Application.OpenForms.Cast(Of Form)().ToArray()
            ' Registered before the call: it clicks the button whose text, with its & removed,
            ' reads Save once that button is shown.
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Save", Sub(c) CType(c, Button).PerformClick())
            Dim quality As Boolean
            CalibrationGrid2.CalibrationGridModule.SaveCalibrationAs(0, False, quality)

            Assert.EndsWith("SAVED.TAB", Global.My.MyProject.Forms.MainForm.FiledialogSave.FileName)
            Assert.False(IO.File.Exists(Global.My.MyProject.Forms.MainForm.FiledialogSave.FileName))
            ' An alert is a newly opened form whose label starts with the communication problem
            ' text.
            Dim alerts = Application.OpenForms.Cast(Of Form)().Except(before).Where(Function(f) f.Controls.OfType(Of Label)().Any(Function(l) l.Text.StartsWith("Communication problem with the ECU:"))).ToArray()
            ' Closed before the assertion, so a failing count still leaves no forms open for later
            ' tests.
            Array.ForEach(alerts, Sub(f) f.Close())
            Assert.Single(alerts)
        End Using
    End Sub
End Class
