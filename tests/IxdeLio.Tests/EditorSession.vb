' One xUnit fixture is shared by every test class of the "Device editor" collection. Its
' constructor points the registry's install path at the repository's install folder, starts the
' agent and the in-process database manager, and loads the language menus. Dispose ends the
' agent's remoting and kills only the agent processes that appeared since. OpenEngine runs at each
' test's start and gives it a new data folder holding ENGINE, opened and made the current device.
Imports System.Data
Imports ECTDbClassLibrary
Imports LandaVik
Imports Microsoft.Win32

' The services the editor finds at its start: the database manager 006 hosts in process when no
' database service answers, and the agent (ECT32Agent.exe) started from the install folder.
Public Class EditorSession
    Implements IDisposable

    Private serverStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Private agentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    ''' <summary>
    ''' Agent process ids seen before the session starts, so Dispose leaves running any agent it did
    ''' not start.
    ''' </summary>
    Private ReadOnly agentsBefore As Integer()

    Public Sub New()
        ' Set before the agent starts, since the agent is started from this install folder.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Install())
        agentsBefore = RunningAgents()
        Dim sv = IxdeLio.Generico.SharedVars
        Assert.True(GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(agentStarter, sv.MyRemotable32AgentInterfaceObj))
        Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, serverStarter, sv.MyRemotableDatabaseManagementInterfaceObj))
        ' the language files of the install folder, as the editor's start loads them
        sv.ApplicationMenu = New DataSet
        sv.CommonMenu = New DataSet
        GallaNor.EvneZa.CaricaFileMenu("IxdeLio", sv.ApplicationMenu)
        GallaNor.EvneZa.CaricaFileMenu("ECTCommon", sv.CommonMenu)
        ' The menu tables' L1 column is the language the message texts are read from.
        sv.Extern_LinguaSel = "L1"
        sv.extern_UltimoIndicelingua = 1
        sv.SlaveMode = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        agentStarter.EndRemoting()
        ' Only processes new since the constructor are killed: with agent 100 before and agents
        ' 100 and 250 now, 250 alone is killed.
        For Each started In RunningAgents().Except(agentsBefore)
            Dim p = Process.GetProcessById(started)
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line.
    Private Shared Function RunningAgents() As Integer()
        ' Reads /proc, so only a Linux-style process table is seen, and a process without a
        ' cmdline file there is not counted.
        Return Process.GetProcesses().Where(Function(p) File.Exists($"/proc/{p.Id}/cmdline") AndAlso
                                                File.ReadAllText($"/proc/{p.Id}/cmdline").Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function

    Public Shared Function Install() As String
        Dim dir = Path.GetDirectoryName(GetType(EditorSession).Assembly.Location)
        ' Climbs from the test assembly's folder until a parent holds install/Templates; TrimEnd
        ' drops a trailing slash that would make GetDirectoryName return the same folder.
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return Path.Combine(dir, "install")
    End Function

    ''' <summary>A new data folder holding the device ENGINE (channels rpm and coolant), opened as the
    ''' editor opens the device it is started on.</summary>
    Public Shared Function OpenEngine() As ECTDevice
        ' Resets the static flags and panels an earlier test's form left, before the new device is
        ' opened.
        EditorForm.ClearEarlierForm()
        Dim sv = IxdeLio.Generico.SharedVars
        ' Each call gets a folder of its own, so no test sees devices an earlier one wrote.
        Dim data = Path.Combine(Path.GetTempPath(), "ixdelio" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(data, "DEVICE", "ENGINE.DEV"))
        Folders.SET_Directory_Data_ECT(data)
        sv.MyRemotableDatabaseManagementInterfaceObj.ClearDatasetDictionary()
        ' A new device list, filled from the new folder only after ENGINE's file is written.
        sv.JalvaNoObj = New JalvaNo
        Dim ds As New DataSet("ENGINE")
        ds.Tables.Add("TabCan").Columns.Add("Descrizione")
        ds.Tables("TabCan").Rows.Add("Engine ECU")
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
            .Rows.Add("0x7e0", "0x7e8", "0x7a0", "0x7a8")
        End With
        With ds.Tables.Add("Channels")
            For Each c In {"FactoryName", "VarNameL0", "DescL0", "Address", "Format", "GroupID", "Unit"}
                .Columns.Add(c)
            Next
            .Columns.Add("NByte", GetType(Integer)) : .Columns.Add("Type", GetType(Integer)) : .Columns.Add("TabAdr", GetType(Integer)) : .Columns.Add("Validated", GetType(Boolean))
            ' rpm takes 2 bytes at 0x10000, so coolant's single byte at 0x10002 follows it with no
            ' overlap.
            .Rows.Add("rpm", "Engine speed", "", "0x10000", "", "", "rpm", 2, 0, 0, False)
            .Rows.Add("coolant", "Coolant temperature", "", "0x10002", "", "", "degC", 1, 256, 1, False)
        End With
        With ds.Tables.Add("ELFData")
            For Each c In {"ELFName", "ELFDate", "ELFIDStringName", "ELFIDStringAddress", "ELFIDStringSize", "ELFIDStringValue"}
                .Columns.Add(c)
            Next
            ' One ELFData row with an empty name, so the device starts bound to no ELF.
            .Rows.Add("", "", "", "", "0", "")
        End With
        Dim changed, locked, encrypted, protectedDb As Boolean
        ZenbeDor.VerificaMemoryMap(ds, changed)
        Assert.True(sv.MyRemotableDatabaseManagementInterfaceObj.Remotable_Write_DATABASE_MACRO(Path.Combine(data, "DEVICE", "ENGINE.DEV", "ENGINE.XML"), LorneNex.DatabaseTypeEnum.Device, ds, "ENGINE", False, False, False, "", locked, encrypted, protectedDb))
        sv.JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(sv.MyRemotableDatabaseManagementInterfaceObj, sv.MyRemotable32AgentInterfaceObj, sv.MyAlterParameter, "IxdeLio.Tests", False, False, False)
        Dim device As New ECTDevice(sv, False, sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE"))
        ' the editor's load brings an older database to the current layout and saves it
        device.CheckDeviceDatabaseStructure(sv.MyRemotable32AgentInterfaceObj, 1)
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        DeviceContext.ActiveDevice.CurrentDevice = device
        Return device
    End Function
End Class

''' <summary>
''' xUnit makes one EditorSession for all classes marked Collection("Device editor") and runs their
''' tests one at a time rather than in parallel.
''' </summary>
<CollectionDefinition("Device editor")>
Public Class EditorCollection
    Implements ICollectionFixture(Of EditorSession)
End Class
