Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' An edit of a calibration window on the ECU's memory table (TabelType 1) as the value editor sends it
''' (CalibrationGridModule.WriteCalibrationBytes): written to the simulated ECU, read back, then kept in the window.
''' </summary>
Public Class OnlineEditTests
    Private Const Device As String = "TESTECU"

    <Fact>
    Public Sub EditReachesTheEcuAndReadsBack()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("DalmeTra.Tests"))
        Try
            comm.DevIDVAR(Device) = New DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
            Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
            calibration.BasicCalibrationInfo.Devicename = Device
            calibration.BasicCalibrationInfo.TabelType = 1
            calibration.BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.SetAddress(&H4000UL)
            calibration.BasicCalibrationInfo.num_bytes_tabella = 6
            calibration.Calibration_0based_Array = {&H20, &H3, 90, 0, 0, 0}
            App.State.ApplicationState.Calibrations = {calibration}
            CalibrationEditorCore.CalibrationSession.IsOnline = True

            ' IDLE_SPEED 900 (0x0384), low byte first.
            Assert.True(CalibrationGrid2.CalibrationGridModule.WriteCalibrationBytes(0, 0, {&H84, &H3}, 2, False, 2))

            Dim ecu() As Byte = {}
            comm.SCO_ReadCAN_ArrayBytes_Versioni(True, Device, &H4000UL, ecu, 2)
            Assert.Equal(New Byte() {&H84, &H3}, ecu.Skip(1).Take(2).ToArray())
            Assert.Equal(New Byte() {&H84, &H3, 90, 0, 0, 0}, calibration.Calibration_0based_Array)

            ' Offline nothing is sent and the window keeps its bytes.
            CalibrationEditorCore.CalibrationSession.IsOnline = False
            Assert.False(CalibrationGrid2.CalibrationGridModule.WriteCalibrationBytes(0, 0, {1, 2}, 2, False, 2))
            Assert.Equal(New Byte() {&H84, &H3, 90, 0, 0, 0}, calibration.Calibration_0based_Array)
        Finally
            CalibrationEditorCore.CalibrationSession.IsOnline = False
            comm.LiberaClientEChiudiServer()
        End Try
    End Sub

    ' The simulated interface's permission key in its state file (after the client ids and the lock): the calibration
    ' categories are the key's byte 14 as the program reads it (bit 7 grants them all). Only the test grants them.
    Private Shared Sub GrantCalibrations(value As Byte)
        Using f As New IO.FileStream(IO.Path.Combine(IO.Path.GetTempPath(), "EcbClientDLL-server.bin"), IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            f.Position = 8 + 13
            f.WriteByte(value)
        End Using
    End Sub

    ''' <summary>
    ''' A start in ECU mode with the device chosen before (what "From the ECU" saves), as the editor's start opens the
    ''' opener: the ECU's calibration list is there, its entry loads the ECU's table (kept when the window first sees the
    ''' line up, as the main timer does after the opener), and a value chosen in the tree and typed goes into the ECU.
    ''' </summary>
    <Fact>
    Public Sub CalibrationChosenInTheOpenersEcuListIsEditedInTheEcu()
        Using window As New EngineWindow({0})
            Dim store = App.Data.StartupModule.DeviceXmlStore
            App.Data.StartupModule.DeviceTable = store.LoadDeviceListDataTableFromFileAndAddMultiDevice(App.Data.StartupModule.DeviceManagement, Nothing, App.Data.StartupModule.AlterDeviceMode, "DalmeTra", False, True, False)
            For Each x In App.State.ApplicationState.Calibrations
                x.JalvaNoObj = store
            Next
            store.DisableSettingWriteProperty = False
            DeviceHelpers.DeviceUtilities.SaveDeviceSettings("Editor", "Device", "ENGINE.XML")
            store.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.SettingsFileName, "Editor", "Mode", "1")
            Dim comm = window.Calibration.ECTCommObj
            ' The 32-bit agent and the device scanner, as the editor's start joins them (the opener's device list asks the
            ' agent for the lines, a load from the ECU asks the scanner for the ECU's descriptors).
            Assert.True(GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(App.Data.StartupModule.Remotable32AgentHost, App.Data.StartupModule.Remotable32Agent))
            App.Data.StartupModule.DeviceScanner = New TalvaLor.ECTScanForDevice(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.Remotable32Agent)
            Try
                GrantCalibrations(&H80)
                Dim w = App.Security.CalibrationWindowManager.OpenCalibrationWindow(400601, LandaVik.LorneNex.SoftwareCategory.PARAMETERCALIBRATION, False)
                Using opener As New DalmeTra.Opener(w)
                    opener.Show()
                    Assert.True(opener.CalibrationComboBox.Enabled)
                    ' The ECU's table (the device's memory map: from 4000): IDLE_SPEED 800, MAX_LOAD 90, checksum 125.
                    comm.SCO_WriteCAN_ArrayBytes_Versioni("ENGINE", 4000UL, {0, &H20, &H3, 90, 0, 125, 0}, 1, 6)
                    opener.CalibrationComboBox.SelectedIndex = 1
                End Using
                Dim calibration = App.State.ApplicationState.Calibrations(w)
                ' The main timer's first look at the open windows' lines, once the opener is closed.
                App.Security.CalibrationWindowManager.RefreshStaticTables()
                Assert.True(calibration.CalibrazioneCaricata)
                Assert.Equal(New Byte() {&H20, &H3, 90}, calibration.Calibration_0based_Array.Take(3).ToArray())

                Dim tree = App.State.ApplicationState.CalibrationEditors(w).ElencoGruppiEOggettiTreeDEV
                tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(w, tree.Nodes(0), 1)
                DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                       Sub(c)
                                           c.Text = "1100"
                                           DialogDriver.Press("_comandi_0")
                                       End Sub)
                CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(w, True, True)
                ' 1100 = 0x044C, low byte first, in the ECU's memory.
                Dim ecu() As Byte = {}
                comm.SCO_ReadCAN_ArrayBytes_Versioni(True, "ENGINE", 4000UL, ecu, 2)
                Assert.Equal(New Byte() {&H4C, &H4}, ecu.Skip(1).Take(2).ToArray())
            Finally
                GrantCalibrations(0)
                CalibrationEditorCore.CalibrationSession.IsOnline = False
                comm.LiberaClientEChiudiServer()
                App.Data.StartupModule.Remotable32AgentHost.EndRemoting()
            End Try
        End Using
    End Sub
End Class
