Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports Microsoft.Win32
Imports RemoteDeviceManagementInterface
Imports VallaLin

' The automation server's unlocked caller id, carried here without the publisher's signature.
<Assembly: Runtime.InteropServices.Guid("c25d7dcb-b13d-4c09-ae16-4e24013e8625")>

''' <summary>
''' The automation class ECT of an outside program: the database manager hosted in process (where ECT
''' looks for the database service), a data folder with one device, the simulated ECU.
''' </summary>
Public Class AutomationTests
    Private Const Device As String = "ECTECU"

    ' One channel, "rpm": static-table entry 5, 2 bytes, scaled 0.25 per count.
    Private Shared Function DeviceDatabase() As DataSet
        Dim ds As New DataSet(Device)
        ds.Tables.Add("TabCan").Columns.Add("Descrizione")
        ds.Tables("TabCan").Rows.Add("Automation ECU")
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
        With ds.Tables.Add("CalibrationScalings")
            .Columns.Add("ID") : .Columns.Add("G1", GetType(Double)) : .Columns.Add("O1", GetType(Double)) : .Columns.Add("G2", GetType(Double)) : .Columns.Add("O2", GetType(Double))
            .Rows.Add("QUARTER", 0.25, 0, 0, 1)
        End With
        With ds.Tables.Add("Channels")
            For Each c In {"FactoryName", "VarNameL0", "Address", "Format", "Channel_ScalingID"}
                .Columns.Add(c)
            Next
            .Columns.Add("NByte", GetType(Integer)) : .Columns.Add("Type", GetType(Integer)) : .Columns.Add("TabAdr", GetType(Integer))
            .Columns.Add("MinGraph", GetType(Double)) : .Columns.Add("MaxGraph", GetType(Double))
            .Rows.Add("rpm", "Engine speed", "0x0", "0.00", "QUARTER", 2, 0, 5, 0, 10000)
        End With
        Dim changed As Boolean
        ZenbeDor.VerificaMemoryMap(ds, changed)
        Return ds
    End Function

    <Fact>
    Public Sub ChannelValueIsWrittenAndReadAndRawMemoryIsRefusedWithoutSignature()
        Dim dir = Path.GetDirectoryName(GetType(AutomationTests).Assembly.Location)
        While Not File.Exists(Path.Combine(dir, "install", "Bin", "ECT32Agent.exe"))
            dir = Path.GetDirectoryName(dir)
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim starter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass = Nothing
        Dim server As IRemoteDeviceManagementInterface = Nothing
        Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, starter, server))
        Dim data = Path.Combine(Path.GetTempPath(), "ect" & Guid.NewGuid().ToString("N"))
        Folders.SET_Directory_Data_ECT(data)
        Dim folder = Path.Combine(data, "DEVICE", Device & ".DEV")
        Directory.CreateDirectory(folder)
        Dim locked, encrypted, protectedDb As Boolean
        Assert.True(server.Remotable_Write_DATABASE_MACRO(Path.Combine(folder, Device & ".XML"), LorneNex.DatabaseTypeEnum.Device, DeviceDatabase(), Device, False, False, False, "", locked, encrypted, protectedDb))

        ' In the simulated ECU: static-table entry 5 points at &H2100 (2 bytes).
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("ECTServer.Tests"))
        comm.DevIDVAR(Device) = New DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
        Dim tableStart = comm.SCO_get_indirizzo_inizio_tab_statica(True, Device, True).ReadOnlyAddressValue
        comm.SCO_WriteCAN_ArrayBytes_Versioni(Device, tableStart + 5UL * 6UL, {&H0, &H21, &H0, &H0, 2, 0}, 0, 6)
        comm.LiberaClientEChiudiServer()

        Dim agentsBefore = RunningAgents()
        Dim ect As New ECTServer.ECT("ECTServer.Tests", Path.Combine(dir, "install", "Bin"), False, False, False)
        Try
            Assert.True(ect.Initialized, ect.ErrorDescription)
            Assert.True(ect.ConnectECServer("127.0.0.1"))
            Assert.True(ect.WriteChannelValue(Device, "rpm", "300.25"))
            Dim value = ""
            Assert.True(ect.ReadChannelValue(Device, "rpm", value))
            Assert.Equal("300.25", value)
            ' Past the channel's range: refused, and told so.
            Dim outOfRange, badFormat, badSize As Boolean
            Assert.False(ect.WriteChannelValue(Device, "rpm", "20000", outOfRange, badFormat, badSize))
            Assert.True(outOfRange)
            Assert.True(ect.ReadChannelValue(Device, "rpm", value))
            Assert.Equal("300.25", value)

            ' The caller id alone unlocks nothing: without a valid signature the rights decide, and the
            ' interface grants none.
            Dim raw() As Byte = {}
            Assert.False(ect.ReadMemoryArea(Device, &H2100UL, 2UI, raw))
            Assert.False(ect.WriteMemoryArea(Device, &H2100UL, 2, {1, 2}))
        Finally
            ect.DisconnectECServer()
            ' ECT started the agent the way the programs do; it is stopped here.
            For Each started In RunningAgents().Except(agentsBefore)
                Process.GetProcessById(started).Kill()
            Next
        End Try
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line, this
    ' checkout's agent only.
    Private Shared Function RunningAgents() As Integer()
        Dim agent = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(AutomationTests).Assembly.Location), "..", "..", "..", "install"))
        Return Process.GetProcesses().Where(Function(p) CommandLine(p.Id).Contains(agent) AndAlso CommandLine(p.Id).Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function

    Private Shared Function CommandLine(id As Integer) As String
        Try
            Return File.ReadAllText($"/proc/{id}/cmdline")
        Catch ex As IOException
            Return ""
        End Try
    End Function
End Class
