' Programs images into the simulated ECU through the shared session and reads them back, either as
' raw memory with DownloadMemoryWithProgress or as a calibration file with DownloadCalibration,
' then compares the bytes. Every test must program before it uploads, because the upload compares
' against that image. Learn, main and compare tests use the device file (PRGECU); the firmware
' tests use the firmware device file, whose flash code area starts at &H20000. The shared static
' AppSession.DeviceSetupModule flags, IsOfflineMode above all, are switched only inside
' Try/Finally, so the next test in the collection still finds the session online.
Imports GallaNor
Imports LandaVik
Imports DeviceTools
Imports MemoryDownloadTools

''' <summary>Programming the ECU and uploading its memory, through the memory interface's own calls, against the simulated ECU.</summary>
<Collection("memory interface")>
Public Class MemoryTests

    ''' <summary>
    ''' The fixture shared by the whole "memory interface" collection: its DataFolder and device
    ''' files are the same for every test class.
    ''' </summary>
    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    ''' <summary>
    ''' Runs RunOmniProgram on the device file with the image as in-memory HybridData instead of a
    ''' file on disk. It returns 0 on success, and every caller asserts that 0.
    ''' </summary>
    Private Function Program(image() As Byte, Optional file As String = "MAP.LRN", Optional category As LorneNex.SoftwareCategory = LorneNex.SoftwareCategory.Lrn) As Integer
        Dim changedId, newId As Boolean
        Return DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New HybridData(image), file, category, 0, session.DeviceFile, "",
                                                  New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId)
    End Function

    <Fact>
    Public Sub ProgrammedImageIsUploadedBackEqual()
        Dim image(255) As Byte
        Call New Random(11).NextBytes(image)
        ' Program writes the LRN area, 256 bytes at &H5000, so the readback below reads exactly
        ' that area.
        Assert.Equal(0, Program(image))

        Dim back() As Byte = {}
        ' Asks for the same 256 bytes from &H5000. `back` starts empty and is filled by reference,
        ' so Assert.Equal also catches a short read.
        Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5000UL, 256, False, False, "", 1, 256, False, back, True))
        Assert.Equal(image, back)
    End Sub

    <Fact>
    Public Sub TransmittedLearnMapIsReceivedIntoAFileWithItsMd5()
        Dim map(255) As Byte
        Call New Random(31).NextBytes(map)
        Assert.Equal(0, Program(map))

        Dim folder = Path.Combine(session.DataFolder, "received")
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, "BACK.LRN")
        ' Offline mode is on only for the download and is reset in Finally, so a failing assertion
        ' cannot leave the session offline for later tests.
        AppSession.DeviceSetupModule.IsOfflineMode = True
        AppSession.DeviceSetupModule.CalculateMd5Enabled = 1
        Try
            Assert.Equal(0, CalibrationTransfer.CalibrationTransferModule.DownloadCalibration("", False, 1, LorneNex.SoftwareCategory.Learn, 1, "", file, session.DeviceFile, Nothing, folder, ""))
        Finally
            AppSession.DeviceSetupModule.IsOfflineMode = False
        End Try
        ' a learn map is saved as its byte values in text, eight a line
        Dim saved = IO.File.ReadAllText(file).Split({" "c, vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) CByte(v)).ToArray()
        ' The text file splits on spaces and line breaks into one value per byte, which must match
        ' the 256 programmed bytes in order.
        Assert.Equal(map, saved)
        Dim md5 = String.Concat(Security.Cryptography.MD5.Create().ComputeHash(map).Select(Function(b) b.ToString("x2")))
        ' The .MD5 beside the file must hold the lowercase hex MD5 of the map's raw bytes, not of
        ' its text form.
        Assert.Equal(md5, IO.File.ReadAllText(file & ".MD5"))
    End Sub

    <Fact>
    Public Sub ReceivedMainMapHasTheChecksumOfItsDescriptor()
        Dim map(255) As Byte
        Call New Random(51).NextBytes(map)
        Assert.Equal(0, Program(map, "MAIN.ECF", LorneNex.SoftwareCategory.Main))

        Dim folder = Path.Combine(session.DataFolder, "received")
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, "MAIN.BIN")
        AppSession.DeviceSetupModule.IsOfflineMode = True
        Try
            ' "MAPCS" names the CalibrationValues rows of the device file: type 10, a 2-byte
            ' checksum at offset 254 of the map.
            Assert.Equal(0, CalibrationTransfer.CalibrationTransferModule.DownloadCalibration("", False, 1, LorneNex.SoftwareCategory.Main, 1, "MAPCS", file, session.DeviceFile, Nothing, folder, ""))
        Finally
            AppSession.DeviceSetupModule.IsOfflineMode = False
        End Try
        ' the map as read, with the descriptor's checksum (sum of the bytes before it, low byte first) in its last two bytes
        Dim sum = map.Take(254).Sum(Function(b) CInt(b)) Mod 65536
        map(254) = CByte(sum And &HFF) : map(255) = CByte(sum >> 8)
        Assert.Equal(map, IO.File.ReadAllBytes(file))
    End Sub

    ''' <summary>
    ''' Writes the image to APP.FW and passes that path instead of HybridData. The target is the
    ''' firmware device file, where the FW area holds 512 bytes at &amp;H20000.
    ''' </summary>
    Private Function ProgramFirmware(image() As Byte) As Integer
        Dim file = Path.Combine(session.DataFolder, "APP.FW")
        IO.File.WriteAllBytes(file, image)
        Dim changedId, newId As Boolean
        Return DeviceGridSelection.RunOmniProgram(Nothing, True, file, "", 0, "", 0, Nothing, "", LorneNex.SoftwareCategory.NotACalibration, 0, session.FirmwareDeviceFile, "",
                                                  New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId)
    End Function

    <Fact>
    Public Sub ProgrammedBinaryIsUploadedBackEqual()
        ' the binary is made into an HDR and programmed by the pseudo-programmer into the flash code area
        Dim image(299) As Byte
        Call New Random(7).NextBytes(image)
        Assert.Equal(0, ProgramFirmware(image))

        Dim back() As Byte = {}
        ' Reads 300 bytes from &H20000, the FW area's FlashCodeStart, on the device named FWECU.
        Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, "FWECU", &H20000UL, 300, False, False, "", 1, 300, False, back, True))
        Assert.Equal(image, back)
    End Sub

    <Fact>
    Public Sub BinaryLargerThanTheFlashCodeAreaIsNotProgrammed()
        Dim programmed(299) As Byte
        Call New Random(8).NextBytes(programmed)
        ' A known 300-byte image goes in first, so the readback after the refused program has
        ' defined contents to compare against.
        Assert.Equal(0, ProgramFirmware(programmed))
        ' 1000 bytes do not fit the 512-byte flash code area: the binary generator refuses them, nothing is sent
        Dim image(999) As Byte
        Call New Random(9).NextBytes(image)
        ' The enum is cast because RunOmniProgram returns an Integer.
        Assert.Equal(CInt(TalvaLor.Programming.MEMORYINTERFACEERRORS_enum.BinGenError), ProgramFirmware(image))

        Dim back() As Byte = {}
        Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, "FWECU", &H20000UL, 300, False, False, "", 1, 300, False, back, True))
        ' The flash still holds the first image, so the refused 1000 bytes left no partial write.
        Assert.Equal(programmed, back)
    End Sub
End Class

''' <summary>The memory upload saved to a .bin and compared with a reference file the user picks.</summary>
<Collection("memory interface")>
Public Class MemoryCompareTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    <Fact>
    Public Sub UploadComparedWithAChangedReferenceReportsTheDifference()
        Dim image(255) As Byte
        Call New Random(61).NextBytes(image)
        Dim changedId, newId As Boolean
        Assert.Equal(0, DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New HybridData(image), "MAP.LRN", LorneNex.SoftwareCategory.Lrn, 0, session.DeviceFile, "",
                                                           New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId))
        Dim folder = Path.Combine(session.DataFolder, "upload")
        Directory.CreateDirectory(folder)
        ' The reference is a clone, so `image` keeps the uploaded content that UP.bin is checked
        ' against.
        Dim reference = CType(image.Clone(), Byte())
        ' Xor &HFF changes byte 10 in every case, so the reference differs from the upload in
        ' exactly one byte, hence "Differences:  1".
        reference(10) = CByte(reference(10) Xor &HFF)
        File.WriteAllBytes(Path.Combine(folder, "REF.CMP"), reference)

        ' the save dialog takes the upload's file, then the open dialog the reference
        FileChooser.Choose("Save", Path.Combine(folder, "UP.bin"), Sub() FileChooser.Choose("Open", Path.Combine(folder, "REF.CMP")))
        ' The dialog answers are queued before the upload because the dialogs open during it. The
        ' Open handler is registered only while the Save dialog is being answered, so the answers
        ' come in the order save, then open.
        Dim back() As Byte = {}
        AppSession.DeviceSetupModule.IsOfflineMode = True
        Try
            Assert.True(MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5000UL, 256, True, False, "UP", 0, 256, False, back, True))
        Finally
            AppSession.DeviceSetupModule.IsOfflineMode = False
        End Try
        Assert.Equal(image, File.ReadAllBytes(Path.Combine(folder, "UP.bin")))
        Assert.Contains("Differences:  1", File.ReadAllText(Path.Combine(folder, "DIFFERENCES.TXT")))
    End Sub
End Class
