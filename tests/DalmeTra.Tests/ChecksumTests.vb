Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' The checksum of a calibration table (the first descriptor object of type 10) as the editor reads it and writes it
''' before a table is saved (CalibrationGridModule.ReadChecksum/WriteChecksum).
''' </summary>
Public Class ChecksumTests

    <Fact>
    Public Sub WrittenChecksumIsWhatTheTableReadsBack()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        comm.DevIDVAR("TESTECU") = New DeviceMapClass With {.LSBMSB = True}
        Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        calibration.BasicCalibrationInfo.Devicename = "TESTECU"
        calibration.BasicCalibrationInfo.TabelType = 0
        ' Six value bytes, then the 2-byte checksum (a byte sum), still blank.
        calibration.Calibration_0based_Array = {10, 20, 30, 40, 50, 60, 0, 0}
        calibration.BasicCalibrationInfo.num_bytes_tabella = 8
        Dim sum As New OggettoDescrittoreClassFromDatabase With {.tipo = 10, .SubType = ZalreTra.CheckSum.SolteViaSumTypeId.ELVENOStandard}
        sum.byte_inizio.QByte = 6
        sum.lunghezza_in_bytes.QByte = 2
        calibration.OGGETTI_ARRAY = {Nothing, sum}
        calibration.num_oggetti = 1
        App.State.ApplicationState.Calibrations = {calibration}

        Dim found As OggettoDescrittoreClassFromDatabase = Nothing
        Dim computed, stored As Integer
        CalibrationGrid2.CalibrationGridModule.ReadChecksum(0, found, computed, stored)
        Assert.Same(sum, found)
        Assert.Equal(0, stored)
        Assert.NotEqual(0, computed)

        CalibrationGrid2.CalibrationGridModule.WriteChecksum(0, found, stored, computed)
        Dim computedAgain, storedAgain As Integer
        CalibrationGrid2.CalibrationGridModule.ReadChecksum(0, found, computedAgain, storedAgain)
        Assert.Equal(computed, storedAgain)
        Assert.Equal(computed, computedAgain)
        ' The value bytes are untouched; the table is marked changed.
        Assert.Equal(New Byte() {10, 20, 30, 40, 50, 60}, calibration.Calibration_0based_Array.Take(6).ToArray())
        Assert.True(calibration.tabella_modificata_var)
    End Sub
End Class
