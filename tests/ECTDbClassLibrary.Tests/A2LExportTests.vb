' Checks the ASAP2 export of a device database and the reading of memory segments from the MOD_PAR
' source an ini names. The first test builds the older-layout device through the
' DeviceDatabaseTests helpers, opens and saves it twice, then exports it with the a2l.ini from the
' test data folder. The second writes its own ini and MOD_PAR file. Both run in the "Device
' database" collection, so the agent and database server of DeviceSession are up.
Imports System.Data
Imports ECTDbClassLibrary
Imports LandaVik

' The ASAP2 export of a device database through the A2L generator (004).
<Collection("Device database")>
Public Class A2LExportTests

    <Fact>
    Public Sub DeviceIsExportedAsA2LWithItsChannelsAndTheMemorySegmentsOfTheIni()
        Dim sv = DeviceDatabaseTests.NewSession()
        DeviceDatabaseTests.WriteDevice(sv, "ENGINE", DeviceDatabaseTests.OldLayoutDevice())
        Dim device As ECTDevice = Nothing
        ' opened and saved twice, as the editor does: the second structure check completes the
        ' calibration tables the first one created
        For Each address In {"0x400000", "0x400010"}
            device = DeviceDatabaseTests.OpenDevice(sv, "ENGINE")
            device.CheckDeviceDatabaseStructure(sv.MyRemotable32AgentInterfaceObj, 1)
            device.DeviceDataSet.Tables("Channels").Rows(0)("Address") = address
            Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        Next

        ' Data folder copied next to the test assembly, holding the a2l.ini used for the export.
        Dim data = Path.Combine(Path.GetDirectoryName(GetType(A2LExportTests).Assembly.Location), "data")
        Dim output = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".a2l")
        ' Starts at -1 so that 0 shows the export itself set the code.
        Dim errorCode As Integer = -1
        ASAPExportModule.ExportASAP2(sv, device.FullPathDeviceNameWithOrWithoutMultiDeviceId, 0, False, False, False, Path.Combine(data, "a2l.ini"), output, New List(Of String), False, errorCode)
        Assert.Equal(0, errorCode)
        Dim a2l = File.ReadAllText(output)
        Assert.Contains("/begin MEASUREMENT rpm", a2l)
        Assert.Contains("0x400010", a2l)
        Assert.Contains("/begin MEMORY_SEGMENT RAM", a2l)
    End Sub

    <Fact>
    Public Sub MemorySegmentsAreReadFromAnIniWithASpacedSourceAndFromUnindentedLines()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim ini = Path.Combine(folder, "a2l.ini")
        ' The first segment keeps its addresses on the next line, the second on its own line; the
        ' first's quoted name contains a space.
        File.WriteAllLines(Path.Combine(folder, "mod_par.txt"), {"/begin MOD_PAR ""ecu""",
            "/begin MEMORY_SEGMENT RAM ""work memory"" DATA RAM INTERN", "0x400000 0x10000", "/end MEMORY_SEGMENT",
            "/begin MEMORY_SEGMENT NVM ""store"" DATA NVRAM INTERN 0x500000 0x100", "/end MEMORY_SEGMENT", "/end MOD_PAR"})
        ' SOURCE is given with spaces around the equals sign and as a path relative to the ini's
        ' folder.
        File.WriteAllLines(ini, {"[MOD_PAR]", "SOURCE = mod_par.txt"})
        Dim segments = New Asap2MemorySegmentManager(ini).GetSegmentTable()
        Assert.Equal({"RAM", "NVM"}, segments.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
        Assert.Equal("0x400000", segments.Rows(0)("StartAddress"))
        ' an ini without a MOD_PAR source gives no segments
        File.WriteAllLines(ini, {"[MOD_COMMON]", "SOURCE=mod_par.txt"})
        ' The ini's only section is not MOD_PAR, so the table is empty.
        Assert.Equal(0, New Asap2MemorySegmentManager(ini).GetSegmentTable().Rows.Count)
    End Sub

End Class
