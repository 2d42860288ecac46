' These tests check calibration permissions and table address checks against a simulated interface
' on the local machine. Connect opens the line, registers the device and installs one calibration
' as window 0, and each test closes the line when it ends. The memory-calibration test builds its
' own calibration without a device map, then switches categories on it.
Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' The editor's checks against the simulated interface and ECU: the calibration categories the interface's
''' permission key allows (CalibrationFlags) and the table check run before an online step (AddressRangeChecker).
''' </summary>
Public Class OnlineChecksTests
    ''' <summary>
    ''' The device registered in Connect; the table check also tries "OTHER", which has no entry.
    ''' </summary>
    Private Const Device As String = "TESTECU"

    ''' <summary>
    ''' Opens the line, registers TESTECU as CAN at bit rate 500 with low byte first, and sets one
    ''' calibration; callers must close the line.
    ''' </summary>
    Private Shared Function Connect() As SyneBex
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("DalmeTra.Tests"))
        comm.DevIDVAR(Device) = New DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
        App.State.ApplicationState.Calibrations = {New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))}
        Return comm
    End Function

    <Fact>
    Public Sub SimulatedInterfaceAllowsNoCalibrationCategory()
        Dim comm = Connect()
        Try
            ' Both flags start true, so the asserts show that the reset cleared them.
            CalibrationFlags.MainCalibrationEnabled = True
            CalibrationFlags.CustomCalibrationEnabled = True
            CalibrationFlags.ResetLicenseCache(True)
            Assert.False(CalibrationFlags.MainCalibrationEnabled)
            Assert.False(CalibrationFlags.SetupCalibrationEnabled)
            Assert.False(CalibrationFlags.LearnCalibrationEnabled)
            Assert.False(CalibrationFlags.CustomCalibrationEnabled)
        Finally
            ' The line is closed in Finally so that a failed assert does not leave it open for the
            ' next test.
            comm.LiberaClientEChiudiServer()
        End Try
    End Sub

    <Fact>
    Public Sub TableCheckNeedsTheLineTheDeviceAndAnAddress()
        Dim comm = Connect()
        Dim address As New AddressS
        Dim notReached, opened As Boolean
        ' No address for the table yet.
        Assert.False(AddressRangeChecker.VerifyCalibrationAddress(0, Device, 1, "", address, notReached, False, opened))
        ' Without an address, neither the not-reached flag nor the page-opened flag is set.
        Assert.False(notReached)
        Assert.False(opened)
        ' From here the address is 0x4000, so only the device and the line decide the result.
        address.SetAddress(&H4000UL)
        ' A device the communication object does not know.
        Assert.False(AddressRangeChecker.VerifyCalibrationAddress(0, "OTHER", 1, "", address, notReached, False, opened))
        ' With a known device, an address and an open line, the check passes and reports the page
        ' opened.
        Assert.True(AddressRangeChecker.VerifyCalibrationAddress(0, Device, 1, "", address, notReached, False, opened))
        Assert.True(opened)
        ' With the line closed nothing is reached.
        comm.LiberaClientEChiudiServer()
        ' On a closed line, notReached is set rather than opened, which tells a lost line apart
        ' from a refused table.
        Assert.False(AddressRangeChecker.OpenCalibrationPage(0, Device, 1, "", address, notReached, False, opened))
        Assert.True(notReached)
        Assert.False(opened)
    End Sub
End Class

''' <summary>Switching an editor window to a calibration of the ECU's memory (CalibrationManager.SetCalibrationMemoryIndex).</summary>
Public Class MemoryCalibrationTests

    <Fact>
    Public Sub CategoryTheKeyDoesNotAllowIsNotLoaded()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("DalmeTra.Tests"))
        Try
            ' The requested and default categories are both MainCalibration, and the simulated key
            ' does not grant it.
            Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
            calibration.BasicCalibrationInfo.TabelType = 1
            calibration.Requested_Calibration_Category_assignment = LandaVik.LorneNex.SoftwareCategory.MainCalibration
            calibration.default_Calibration_Category = LandaVik.LorneNex.SoftwareCategory.MainCalibration
            calibration.NomeInCalibrazione = "OLD"
            App.State.ApplicationState.Calibrations = {calibration}
            ' The flag is set true so that the later assert shows the refused switch cleared it.
            CalibrationFlags.MainCalibrationEnabled = True
            Dim name = "NEW"
            Assert.False(AppOptions.CalibrationManager.SetCalibrationMemoryIndex(0, 1, 1, name))
            ' Nothing was switched: the window keeps its calibration and index.
            Assert.Equal("OLD", calibration.NomeInCalibrazione)
            ' The memory index stays 0, as it was before the call.
            Assert.Equal(0, calibration.ProgressiveMemoryMapCalibration1BasedIndex)
            Assert.False(CalibrationFlags.MainCalibrationEnabled)
        Finally
            comm.LiberaClientEChiudiServer()
        End Try
    End Sub
End Class
