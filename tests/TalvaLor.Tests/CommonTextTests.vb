Imports Microsoft.Win32

''' <summary>
''' Texts the shared code reads from ECTCommon whatever program runs it: the key field list of a CDFX load
''' (Calibration.SelectKeyField, table Dictionary) and the details of a communication error (Programming, table
''' CommunicationErrorMessages), looked up as they look them up.
''' </summary>
Public Class CommonTextTests
    <Fact>
    Public Sub KeyFieldListAndCommunicationErrorDetailsHaveTheirTexts()
        Dim dir = Path.GetDirectoryName(GetType(CommonTextTests).Assembly.Location)
        While Not File.Exists(Path.Combine(dir, "install", "Bin", "ECT32Agent.exe"))
            dir = Path.GetDirectoryName(dir)
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        ' As Calibration's constructor loads it (and the tools their common menu).
        Dim common As New DataSet
        GallaNor.EvneZa.CaricaFileMenu("ECTCommon", common)
        Assert.Equal("Key field", GallaNor.EvneZa.GetMenuItem(common, "Dictionary", "L1", "KeyField", ""))
        Assert.Equal("Nome di fabbrica", GallaNor.EvneZa.GetMenuItem(common, "Dictionary", "L0", "FactoryName", ""))
        Assert.Equal("Unable to read the calibration size.", GallaNor.EvneZa.VoceDiDatabaseMenu(common, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", "L1", Nothing))
    End Sub
End Class
