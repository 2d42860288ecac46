Imports GallaNor
Imports Microsoft.Win32
Imports Remotable32AgentInterface
Imports VallaLin

''' <summary>
''' ECT32Agent.exe started from the install folder the way the programs start it, reached through
''' Remotable32AgentStartStopClass, connected to the local communication server (stand-in client).
''' </summary>
Public Class AgentFixture
    Implements IDisposable

    Public ReadOnly Agent As IRemotable32AgentInterface
    Private ReadOnly starter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    Private ReadOnly agentsBefore As Integer()

    Public Sub New()
        Dim dir = Path.GetDirectoryName(GetType(AgentFixture).Assembly.Location)
        While Not File.Exists(Path.Combine(dir, "install", "Bin", "ECT32Agent.exe"))
            dir = Path.GetDirectoryName(dir)
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        agentsBefore = RunningAgents()
        Dim startedAgent As IRemotable32AgentInterface = Nothing
        Assert.True(ECT32AgentLibrary.Inizializzazione32AgentRemoting(starter, startedAgent))
        Agent = startedAgent
        Assert.True(Agent.ConnectToCommunicationServer(False))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Agent.DisconnectFromCommunicationServer()
        starter.EndRemoting()
        ' the agent is gone (its IPC socket closed) before the next test project starts its own
        For Each started In RunningAgents().Except(agentsBefore)
            Dim p = Process.GetProcessById(started)
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line.
    Private Shared Function RunningAgents() As Integer()
        Return Process.GetProcesses().Where(Function(p) File.Exists($"/proc/{p.Id}/cmdline") AndAlso
                                                File.ReadAllText($"/proc/{p.Id}/cmdline").Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function
End Class

Public Class AgentTests
    Implements IClassFixture(Of AgentFixture)

    Private ReadOnly agent As IRemotable32AgentInterface

    Public Sub New(fixture As AgentFixture)
        agent = fixture.Agent
    End Sub

    <Fact>
    Public Sub ChannelWrittenIntoTheEcuIsReadScaledAndFormatted()
        ' A device described to the agent: CAN 500 kbit/s, addresses least significant byte first,
        ' its channels found through the ECU's static table.
        Assert.True(agent.InitializeDevice("Device\TestEcu.zr", 500, 500, "CAN", 500, 500, "CAN", 0, 0, 0, "", False, False, False,
                                           &H600, &H601, &H680, &H681, 1, 1, 0, 0, 0, True, False, False, 0, "", "", 0, "", 0))
        Dim isOk As Boolean, tableStart As Long
        Assert.True(agent.GetStaticTableStartAddress("TESTECU", isOk, tableStart))
        Assert.True(isOk)

        ' Into the simulated ECU: static-table entry 5 points at &H2000 (2 bytes), which holds 500.
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("ECT32Agent.Tests"))
        comm.DevIDVAR("TESTECU") = New DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
        comm.SCO_WriteCAN_ArrayBytes_Versioni("TESTECU", CULng(tableStart + 5 * 6), {&H0, &H20, &H0, &H0, 2, 0}, 0, 6)
        comm.SCO_WriteCAN_ArrayBytes_Versioni("TESTECU", &H2000UL, {&HF4, &H1}, 0, 2)
        comm.LiberaClientEChiudiServer()

        Dim hexAddress = "", value = "", singleLength, length As Integer, raw As Byte() = Nothing
        ' Scaled: 500 * 0.25 - 4.5, an integer channel's value written in invariant form.
        Assert.True(agent.ReadChannelData("TESTECU", False, 5, False, False, 0, "0.0", 0.25, -4.5, 0, 1, hexAddress, singleLength, length, value, raw))
        Assert.Equal("120.5", value)
        Assert.Equal("0x00002000", hexAddress)
        Assert.Equal(2, length)
        ' Hexadecimal in the device's byte order.
        Assert.True(agent.ReadChannelData("TESTECU", False, 5, False, False, 1280, "", 1, 0, 0, 1, hexAddress, singleLength, length, value, raw))
        Assert.Equal("0x01F4", value)
        ' An entry the static table does not fill names no address.
        Assert.False(agent.ReadChannelData("TESTECU", False, 6, False, False, 0, "0.0", 1, 0, 0, 1, hexAddress, singleLength, length, value, raw))
        Assert.Equal("#", value)
    End Sub

    <Fact>
    Public Sub BlowfishRoundTripsThroughTheAgent()
        Dim data = Text.Encoding.ASCII.GetBytes("twelve bytes")
        Dim encrypted As Byte() = Nothing, decrypted As Byte() = Nothing
        Assert.True(agent.BlowFishEncrypt("a key", data, encrypted))
        Assert.Equal(16, encrypted.Length)
        Assert.NotEqual(data, encrypted.Take(12).ToArray())
        Assert.True(agent.BlowFishDecrypt("a key", encrypted, decrypted))
        Assert.Equal(data, decrypted)
        ' Another key does not read the padding back: nothing comes out.
        Assert.True(agent.BlowFishDecrypt("other key", encrypted, decrypted))
        Assert.Empty(decrypted)
    End Sub

    <Fact>
    Public Sub LinesFollowTheClientLibraryExports()
        Dim lines As List(Of String) = Nothing
        ECTCommunicationModule.GetAvailableLinesList(agent, lines)
        Assert.Equal({"CAN", "K-LINE", "ETHERNET", "ISO-CAN-FD"}, lines)
        Assert.True(agent.IsLineAvailable("ISO-CAN-FD"))
        Assert.Equal("CAN", agent.ResetLineNameToAPossibleCase("NO-SUCH-LINE"))
        Assert.False(agent.FunctionExists_in_32bit_DLL("EcbClientDLL.dll", "ecbObj_noSuchExport"))
        Assert.False(agent.FunctionExists_in_32bit_DLL("NoSuchLibrary.dll", "ecbObj_isConnected"))
    End Sub
End Class
