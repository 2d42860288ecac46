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
End Class
