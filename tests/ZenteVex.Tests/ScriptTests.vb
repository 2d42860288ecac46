' These tests drive the scripted batch job end to end against the simulated ECU. Each test writes
' a script (an Assignments table of Type/Parameters rows) and optionally a placeholder dictionary
' into the shared session data folder, then runs it through ScriptRunner and checks the return
' code. Successful transfers are verified by reading 256 bytes back from address &H5000 of the
' simulated device and comparing them with the expected map. Failure cases check the numeric error
' code that each kind of bad script produces.
Imports ProgrammingScripts

''' <summary>The scripted batch job (ScriptRunner): a script with dictionary placeholders, run against the simulated ECU.</summary>
<Collection("memory interface")>
Public Class ScriptTests

    ''' <summary>
    ''' Shared fixture for the "memory interface" collection; it supplies the data folder and the
    ''' device description files the scripts point at.
    ''' </summary>
    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    ''' <summary>
    ''' Each argument is one {Type, Parameters} pair that becomes one row; the Guid file name keeps
    ''' scripts from colliding in the shared folder.
    ''' </summary>
    Private Function WriteScript(ParamArray assignments()() As String) As String
        Dim ds As New DataSet("Script")
        Dim t = ds.Tables.Add("Assignments")
        t.Columns.Add("Type") : t.Columns.Add("Parameters")
        For Each a In assignments
            t.Rows.Add(a)
        Next
        Dim file = Path.Combine(session.DataFolder, Guid.NewGuid().ToString("N") & ".xml")
        ds.WriteXml(file)
        Return file
    End Function

    ''' <summary>
    ''' Each {Name, Value} row maps a bracketed placeholder to its replacement; unlike the script,
    ''' the dictionary is written with its schema.
    ''' </summary>
    Private Function WriteDictionary(ParamArray entries()() As String) As String
        Dim ds As New DataSet("Dictionary")
        Dim t = ds.Tables.Add("Dictionary")
        t.Columns.Add("Name") : t.Columns.Add("Value")
        For Each e In entries
            t.Rows.Add(e)
        Next
        Dim file = Path.Combine(session.DataFolder, Guid.NewGuid().ToString("N") & ".dic")
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
        Return file
    End Function

    ''' <summary>
    ''' RunScript fills the supplied result; the efinet output flag is ignored, and ReturnCode 0
    ''' means success.
    ''' </summary>
    Private Shared Function Run(script As String, dictionary As String) As ScriptRunner.OperationResult
        Dim result As New ScriptRunner.OperationResult
        Dim efinet As Boolean
        ScriptRunner.RunScript(Nothing, script, dictionary, efinet, result)
        Return result
    End Function

    <Fact>
    Public Sub ScriptTransfersTheLearnMapNamedInItsDictionary()
        Dim map(255) As Byte
        ' A fixed seed makes the map reproducible between runs.
        Call New Random(41).NextBytes(map)
        Dim mapFile = Path.Combine(session.DataFolder, "SCRIPT.LRN")
        File.WriteAllText(mapFile, String.Join(vbCrLf, map.Select(Function(b, i) New With {b, i}).GroupBy(Function(x) x.i \ 8).Select(Function(g) String.Concat(g.Select(Function(x) x.b.ToString().PadLeft(4))))))
        ' The bracketed names are resolved from the dictionary written below rather than used
        ' literally.
        Dim script = WriteScript({"setTargetDeviceName", "[DEVICE]"}, {"setCalibrationFile", "[MAP]"}, {"setCalibrationType", "2"})
        Dim dictionary = WriteDictionary({"[DEVICE]", session.DeviceFile}, {"[MAP]", mapFile})

        Dim result = Run(script, dictionary)
        Assert.Equal(0, result.ReturnCode)
        ' the placeholders are replaced in the script itself
        Assert.Contains(mapFile, File.ReadAllText(script))
        Dim back() As Byte = {}
        ' Reads the 256 bytes back from &H5000, where the calibration is expected to have landed.
        Assert.True(MemoryDownloadTools.MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5000UL, 256, False, False, "", 1, 256, False, back, True))
        Assert.Equal(map, back)
    End Sub

    <Fact>
    Public Sub ScriptTransfersTheMapWithTheChecksumOfItsDescriptor()
        Dim map(255) As Byte
        Call New Random(43).NextBytes(map)
        Dim mapFile = Path.Combine(session.DataFolder, "SUMMED.LRN")
        File.WriteAllText(mapFile, String.Join(vbCrLf, map.Select(Function(b, i) New With {b, i}).GroupBy(Function(x) x.i \ 8).Select(Function(g) String.Concat(g.Select(Function(x) x.b.ToString().PadLeft(4))))))
        Dim script = WriteScript({"setTargetDeviceName", session.DeviceFile}, {"setCalibrationFile", mapFile}, {"setCalibrationType", "2"}, {"setCalibrationDescriptor", "LRNCS"})

        Assert.Equal(0, Run(script, "").ReturnCode)
        ' the descriptor's checksum (sum of the bytes before it, low byte first) replaces the map's last two bytes
        Dim sum = map.Take(254).Sum(Function(b) CInt(b)) Mod 65536
        map(254) = CByte(sum And &HFF) : map(255) = CByte(sum >> 8)
        Dim back() As Byte = {}
        Assert.True(MemoryDownloadTools.MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5000UL, 256, False, False, "", 1, 256, False, back, True))
        Assert.Equal(map, back)
    End Sub

    <Fact>
    Public Sub BadScriptsAreRefusedWithTheirCodes()
        Dim notXml = Path.Combine(session.DataFolder, "broken.xml")
        File.WriteAllText(notXml, "<Script><Assignments>")
        ' A truncated XML document is refused with 10001.
        Assert.Equal(10001, Run(notXml, "").ReturnCode)
        Dim noAssignments = Path.Combine(session.DataFolder, "empty.xml")
        File.WriteAllText(noAssignments, "<Script><Other><A>1</A></Other></Script>")
        ' Well-formed XML with no Assignments table gives 10002.
        Assert.Equal(10002, Run(noAssignments, "").ReturnCode)
        ' the exchange flag takes 0 or 1 only; the value comes through the dictionary
        Assert.Equal(10017, Run(WriteScript({"setEfinetExchangeFilesFlag", "[FLAG]"}), WriteDictionary({"[FLAG]", "2"})).ReturnCode)
        ' a source and a target device together
        Assert.Equal(10003, Run(WriteScript({"setSourceDeviceName", "A"}, {"setTargetDeviceName", "B"}), "").ReturnCode)
        ' a calibration file that does not exist
        Assert.Equal(10012, Run(WriteScript({"setTargetDeviceName", session.DeviceFile}, {"setCalibrationFile", Path.Combine(session.DataFolder, "missing.LRN")}), "").ReturnCode)
        ' a category outside 1 to 4
        Assert.Equal(10016, Run(WriteScript({"setCalibrationType", "7"}), "").ReturnCode)
    End Sub

    <Fact>
    Public Sub FirmwareIsExportedAsAnHdrOneLargerThanTheFlashCodeAreaRefused()
        Dim firmware = Path.Combine(session.DataFolder, "APP.FW")
        Dim hdr = Path.Combine(session.DataFolder, "APP.HDR")
        Dim script = {New String() {"setFile", firmware}, New String() {"setTargetDeviceName", session.FirmwareDeviceFile}, New String() {"setOutputFileName", hdr}}
        ' 300 bytes fit the device's 512-byte flash code area: the HDR is generated and written, in the folder given
        Dim image(299) As Byte
        ' 300 seeded bytes stay under the 512-byte code area.
        Call New Random(3).NextBytes(image)
        File.WriteAllBytes(firmware, image)
        Assert.Equal(0, Run(WriteScript(script), "").ReturnCode)
        Dim written = File.ReadAllBytes(hdr)
        Assert.Equal("HDR", Text.Encoding.ASCII.GetString(written, 0, 3))
        ' The first 64 bytes are the header; the image follows it unchanged.
        Assert.Equal(image, written.Skip(64).ToArray())
        ' 1000 bytes do not: the binary generator refuses the image
        File.WriteAllBytes(firmware, New Byte(999) {})
        ' The same assignments are written to a fresh script file, so only the image size differs
        ' from the successful run.
        Assert.Equal(CInt(TalvaLor.Programming.MEMORYINTERFACEERRORS_enum.BinGenError), Run(WriteScript(script), "").ReturnCode)
    End Sub
End Class
