' A shared class fixture, ProgrammingSession, sets up what the tests need. It finds the install
' folder, writes the registry path and the loopback IP, starts the agent, finds or hosts the
' database manager, and opens a communication session. On dispose it closes the session, ends the
' agent's remoting and kills only the agent processes that appeared after it started.
' ProgrammingTests receive the fixture in their constructor and build a new Programming with a
' freshly loaded device list for each test. The tests cover header generation, package checksum
' checks, and programming a learn-map area that is then read back from the simulated ECU.
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports Microsoft.Win32
Imports RemoteDeviceManagementInterface
Imports TalvaLor
Imports VallaLin

''' <summary>
''' The agent (ECT32Agent.exe, started from the install folder the way the programs start it), the
''' database manager hosted in process, and a session with the simulated ECU, as the programmer uses them.
''' </summary>
Public Class ProgrammingSession
    Implements IDisposable

    Public ReadOnly Agent As Remotable32AgentInterface.IRemotable32AgentInterface
    Public ReadOnly Server As IRemoteDeviceManagementInterface
    Public ReadOnly Comm As SyneBex
    Public ReadOnly Menu As New DataSet
    Private ReadOnly agentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    Private ReadOnly serverStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    ''' <summary>
    ''' Agent process ids seen before the session started, so Dispose leaves those running.
    ''' </summary>
    Private ReadOnly agentsBefore As Integer()

    Public Sub New()
        Dim dir = Path.GetDirectoryName(GetType(ProgrammingSession).Assembly.Location)
        ' Walks up parent folders until one holds install/Bin/ECT32Agent.exe.
        While Not File.Exists(Path.Combine(dir, "install", "Bin", "ECT32Agent.exe"))
            dir = Path.GetDirectoryName(dir)
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        ' The snapshot is taken before the agent starts, so an agent that is already running is
        ' never killed.
        agentsBefore = RunningAgents()
        ' Starts the agent the way the programs do and fills Agent by reference.
        Assert.True(ECT32AgentLibrary.Inizializzazione32AgentRemoting(agentStarter, Agent))
        ' Connects to a running database server or hosts one in this process, and fills Server by
        ' reference.
        Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, serverStarter, Server))
        Comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(Comm.SCO_InitComunicazione("TalvaLor.Tests"))
        ' The menu holds only an empty MsgBox table; the tests pass it as both menu datasets.
        Menu.Tables.Add("MsgBox")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The session is closed first, then agent remoting is ended, and only then are leftover
        ' agent processes killed.
        Comm.LiberaClientEChiudiServer()
        agentStarter.EndRemoting()
        For Each started In RunningAgents().Except(agentsBefore)
            Process.GetProcessById(started).Kill()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line, this
    ' checkout's agent only.
    Private Shared Function RunningAgents() As Integer()
        ' The install folder three levels above the test assembly; a process counts when its
        ' command line contains this path and the agent's file name.
        Dim agent = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(ProgrammingSession).Assembly.Location), "..", "..", "..", "install"))
        Return Process.GetProcesses().Where(Function(p) CommandLine(p.Id).Contains(agent) AndAlso CommandLine(p.Id).Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function

    Private Shared Function CommandLine(id As Integer) As String
        Try
            ' Reads the process's command line from the /proc file system; an IOException gives ""
            ' and so no match.
            Return File.ReadAllText($"/proc/{id}/cmdline")
        Catch ex As IOException
            Return ""
        End Try
    End Function
End Class

Public Class ProgrammingTests
    Implements IClassFixture(Of ProgrammingSession)

    Private ReadOnly session As ProgrammingSession

    Public Sub New(fixture As ProgrammingSession)
        ' xUnit creates the fixture once for this class, so all the tests share one agent, server
        ' and session.
        session = fixture
    End Sub

    ' The programmer as the tools make it, with the device list of the data folder loaded.
    Private Function NewProgramming() As Programming
        Dim devices As New JalvaNo
        ' Loads the device list from the current data folder, so a device written before this call
        ' is part of it.
        devices.LoadDeviceListDataTableFromFileAndAddMultiDevice(session.Server, session.Agent, LorneNex.AlterDeviceEnum.Standard, "TalvaLor.Tests", False, False, False)
        Return New Programming(session.Menu, session.Menu, "L1", session.Comm, devices, session.Server, session.Agent)
    End Function

    <Fact>
    Public Sub BinaryGeneratorWrapsTheImageInAnUnprotectedHeader()
        ' Registers the GENECU line settings: CAN at 500 for both the application and the kernel.
        session.Comm.DevIDVAR("GENECU") = New DeviceMapClass With {.LineString_Application = "CAN", .LineString_Kernel = "CAN", .BitRate_Application = 500, .BitRate_Kernel = 500}
        Dim image(999) As Byte
        Call New Random(3).NextBytes(image)
        Dim prog = NewProgramming()
        Dim output() As Byte = {}, isProtected As Boolean = True, errors As New List(Of String)

        ' The 1000-byte image fits the 4096-byte flash code area.
        Assert.True(prog.ChiamaBinGen(session.Agent, Nothing, "GENECU", 1, 0, 3, 500, 500, 10, "ECU", &H10000, 4096, New HybridData(image), 1, 1, isProtected, errors, 0, output, "", True))
        ' No dongle is connected: nothing is encrypted.
        Assert.False(isProtected)
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".hdr")
        IO.File.WriteAllBytes(file, output)
        Assert.True(prog.HDR_Or_CPT_IsWellFormed(file))
        ' The output is a 64-byte header followed by the image, unchanged.
        Assert.Equal(image, output.Skip(64).ToArray())

        ' An image larger than the flash code area is refused with the generator's message.
        Assert.False(prog.ChiamaBinGen(session.Agent, Nothing, "GENECU", 1, 0, 3, 500, 500, 10, "ECU", &H10000, 512, New HybridData(image), 1, 1, isProtected, errors, 0, output, "", True))
        ' On refusal the output is emptied and the message is added as the last error.
        Assert.Empty(output)
        Assert.Contains("Image larger than the flash code area", errors.Last())
    End Sub

    <Fact>
    Public Sub PackageOfOneBlockIsCheckedAgainstItsChecksum()
        ' A package index of one block (at 12, 4 bytes long) and the 16-bit byte sum of everything before it.
        Dim package As Byte() = {1, 0, 0, 0, 12, 0, 0, 0, 4, 0, 0, 0, 9, 8, 7, 6, 47, 0}
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".hdp")
        IO.File.WriteAllBytes(file, package)
        Dim prog = NewProgramming()
        Assert.True(prog.HDP_Or_CRP_IsWellFormed(file))

        ' One byte of the block changed: the stored sum no longer matches.
        package(13) = 0
        IO.File.WriteAllBytes(file, package)
        Assert.False(prog.HDP_Or_CRP_IsWellFormed(file))

        ' Cut to two bytes, the block count reads as zero.
        IO.File.WriteAllBytes(file, package.Take(2).ToArray())
        Assert.False(prog.HDP_Or_CRP_IsWellFormed(file))
    End Sub
    ' A device database with one learn-map area: 256 bytes at &H5000 of the ECU, written in pages of 16.
    Private Function WriteDevice() As String
        ' The dataset name, folder and file all use PRGECU, the device name the read-back uses.
        Dim ds As New DataSet("PRGECU")
        ds.Tables.Add("TabCan").Columns.Add("Descrizione")
        ds.Tables("TabCan").Rows.Add("Programmed ECU")
        With ds.Tables.Add("Microchip")
            .Columns.Add("MC_LSBMSB", GetType(Boolean))
            .Rows.Add(True)
        End With
        With ds.Tables.Add("CommunicationLineSettings")
            .Columns.Add("Line") : .Columns.Add("BitRate", GetType(Integer)) : .Columns.Add("Line_Kernel") : .Columns.Add("BitRate_Kernel", GetType(Integer))
            .Rows.Add("CAN", 500, "CAN", 500)
        End With
        With ds.Tables.Add("CAN_Id")
            .Columns.Add("ToEcu_App_CAN_Id") : .Columns.Add("App_CAN_Id") : .Columns.Add("ToEcu_Kernel_CAN_Id") : .Columns.Add("Kernel_CAN_Id")
            .Rows.Add("0x600", "0x680", "0x601", "0x681")
        End With
        Dim changed As Boolean
        ' VerificaMemoryMap leaves a MemoryMap table in the dataset; one area row is added to it
        ' below.
        ZenbeDor.VerificaMemoryMap(ds, changed)
        Dim area = ds.Tables("MemoryMap").NewRow()
        For Each c As DataColumn In area.Table.Columns
            ' String columns get "" instead of DBNull; columns of other types keep their defaults.
            If c.DataType Is GetType(String) Then area(c) = ""
        Next
        ' A learn-map area reached through FRAM, with the learn-map category, and not editable.
        area("Counter") = 1 : area("ID") = "LRN" : area("ToDeviceVia") = LorneNex.ToDeviceVia.l5_fram
        area("CalibrationType") = LorneNex.SoftwareCategory.Lrn : area("Editable") = False
        ' Written through the permanent-write columns, which the programmer reads when they exist.
        area("XA_AMMStartAddress_PermanentWrite") = "e(0x5000)" : area("XAV_SizeValue_PermanentWrite") = "e(256)" : area("XAV_PageSizeValue") = "16" : area("ByteUpdateDelay") = 0
        ds.Tables("MemoryMap").Rows.Add(area)

        Dim data = Path.Combine(Path.GetTempPath(), "prg" & Guid.NewGuid().ToString("N"))
        ' A fresh data folder per call; WriteDevice runs before NewProgramming, so the list it
        ' loads includes PRGECU.
        Folders.SET_Directory_Data_ECT(data)
        Dim folder = Path.Combine(data, "DEVICE", "PRGECU.DEV")
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, "PRGECU.XML")
        Dim locked, encrypted, protectedDb As Boolean
        ' Written through the manager, so a later read by the manager finds a valid signature.
        Assert.True(session.Server.Remotable_Write_DATABASE_MACRO(file, LorneNex.DatabaseTypeEnum.Device, ds, "PRGECU", False, False, False, "", locked, encrypted, protectedDb))
        Return file
    End Function

    <Fact>
    Public Sub LearnMapProgrammedWithOmniProgramReadsBackEqual()
        Dim device = WriteDevice()
        Dim map(255) As Byte
        Call New Random(5).NextBytes(map)
        Dim changedId, newId As Boolean
        Dim result = NewProgramming().OmniProgram(Nothing, session.Server, session.Agent, LorneNex.AlterDeviceEnum.Standard, True, "", "", 0, "", 0,
                                                  New HybridData(map), "MAP.LRN", LorneNex.SoftwareCategory.Lrn, 0, device, "", 0, 0, "", "", 0,
                                                  New Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, changedId, newId)
        ' OmniProgram returns 0 when programming succeeds.
        Assert.Equal(0, result)
        Dim back() As Byte = {}
        ' Reads the 256 bytes at &H5000 back from the simulated ECU.
        Assert.Equal(1S, session.Comm.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(False, "PRGECU", &H5000UL, 256, back))
        Assert.Equal(map, back)
    End Sub
End Class
