' Runs the device database manager and the agent once for a collection of tests and exercises
' device databases in a data folder made for each test. DeviceSession starts both and shares them
' through shared fields; the test helpers use them in order: NewSession makes the folder and
' shared variables, WriteDevice writes a dataset through the manager, OpenDevice loads the device
' list and builds an ECTDevice from its index. The manager keeps read datasets in a dictionary,
' which the tests clear before reopening so the device is read back from its file.
Imports System.Data
Imports ECTDbClassLibrary
Imports LandaVik
Imports Microsoft.Win32
Imports RemoteDeviceManagementInterface

' The database manager that 006 hosts in process when no database service answers, and the agent
' (ECT32Agent.exe) started from the install folder the way the programs start it.
Public Class DeviceSession
    Implements IDisposable

    ''' <summary>
    ''' Shared so the static helpers of DeviceDatabaseTests reach the one server and agent the
    ''' collection fixture started.
    ''' </summary>
    Public Shared Server As IRemoteDeviceManagementInterface
    Public Shared Agent As Remotable32AgentInterface.IRemotable32AgentInterface
    Private ReadOnly serverStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Private ReadOnly agentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    ''' <summary>
    ''' Agents already running before the fixture, so Dispose kills only those started afterwards.
    ''' </summary>
    Private ReadOnly agentsBefore As Integer()

    Public Sub New()
        ' The install path goes into the registry before the agent starts, as it is started from
        ' that folder.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", DeviceDatabaseTests.Install())
        agentsBefore = RunningAgents()
        ' Fills agentStarter and Agent by reference; a failed start fails the fixture.
        Assert.True(GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(agentStarter, Agent))
        Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, serverStarter, Server))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ends remoting, then kills and waits for every agent process started since the fixture
        ' began.
        agentStarter.EndRemoting()
        For Each started In RunningAgents().Except(agentsBefore)
            Dim p = Process.GetProcessById(started)
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line.
    Private Shared Function RunningAgents() As Integer()
        ' Reads each process's command line under /proc; processes without that file are skipped.
        Return Process.GetProcesses().Where(Function(p) File.Exists($"/proc/{p.Id}/cmdline") AndAlso
                                                File.ReadAllText($"/proc/{p.Id}/cmdline").Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function
End Class

''' <summary>
''' Binds the collection name to DeviceSession: xUnit makes one session for all classes in the
''' collection and runs their tests one after another, so the shared data folder setting is not
''' changed under a running test.
''' </summary>
<CollectionDefinition("Device database")>
Public Class DeviceCollection
    Implements ICollectionFixture(Of DeviceSession)
End Class

' The device databases of a data folder made for each test.
<Collection("Device database")>
Public Class DeviceDatabaseTests

    ''' <summary>
    ''' Climbs from the assembly's folder to the one holding install/Templates; TrimEnd keeps a
    ''' trailing slash from stopping the climb.
    ''' </summary>
    Friend Shared Function Install() As String
        Dim dir = Path.GetDirectoryName(GetType(DeviceDatabaseTests).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return Path.Combine(dir, "install")
    End Function

    ''' <summary>A new data folder with a DEVICE folder, and the shared variables a tool fills in.</summary>
    Friend Shared Function NewSession() As IxdeLioSharedVariablesClass
        ' Unique folder per call; SET_Directory_Data_ECT makes it the data folder for the whole
        ' process.
        Dim data = Path.Combine(Path.GetTempPath(), "ectdb" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(data, "DEVICE"))
        Folders.SET_Directory_Data_ECT(data)
        ' Drops datasets the manager kept from the previous test's folder.
        DeviceSession.Server.ClearDatasetDictionary()
        ' Shared variables in slave mode with language index 1 and the "L0" language.
        Return New IxdeLioSharedVariablesClass With {.JalvaNoObj = New JalvaNo, .MyRemotableDatabaseManagementInterfaceObj = DeviceSession.Server,
            .MyRemotable32AgentInterfaceObj = DeviceSession.Agent, .SlaveMode = True, .extern_UltimoIndicelingua = 1, .Extern_LinguaSel = "L0"}
    End Function

    ''' <summary>A device database in the layout of an older version: no Version table, channels without
    ''' the logger and scaling columns, no validation results.</summary>
    Friend Shared Function OldLayoutDevice() As DataSet
        ' The dataset name is the device name the database is written under.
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
            For Each c In {"FactoryName", "VarNameL0", "DescL0", "Address", "Format", "GroupID"}
                .Columns.Add(c)
            Next
            .Columns.Add("NByte", GetType(Integer)) : .Columns.Add("Type", GetType(Integer)) : .Columns.Add("TabAdr", GetType(Integer)) : .Columns.Add("Validated", GetType(Boolean))
            ' Two channels: rpm of 2 bytes and coolant of 1 byte, both at address 0x0 and not
            ' validated.
            .Rows.Add("rpm", "Engine speed", "", "0x0", "", "", 2, 0, 0, False)
            .Rows.Add("coolant", "Coolant temperature", "", "0x0", "", "", 1, 256, 1, False)
        End With
        With ds.Tables.Add("ELFData")
            For Each c In {"ELFName", "ELFDate", "ELFIDStringName", "ELFIDStringAddress", "ELFIDStringSize", "ELFIDStringValue"}
                .Columns.Add(c)
            Next
            .Rows.Add("", "", "", "", "0", "")
        End With
        Dim changed As Boolean
        ' Adds the memory map the structure needs; the changed flag is not used.
        ZenbeDor.VerificaMemoryMap(ds, changed)
        Return ds
    End Function

    ''' <summary>Writes a device database as &lt;data&gt;\DEVICE\name.DEV\name.XML through the database manager.</summary>
    Friend Shared Sub WriteDevice(ByVal sv As IxdeLioSharedVariablesClass, ByVal name As String, ByVal ds As DataSet)
        ' The DEVICE folder of the current data folder, so NewSession must run first.
        Dim folder = Path.Combine(Folders.GET_Directory_Data_ECT("DEVICE"), name & ".DEV")
        Directory.CreateDirectory(folder)
        Dim locked, encrypted, protectedDb As Boolean
        ' Fails the test when the manager does not write; the locked, encrypted and protected
        ' flags come back by reference and are not checked.
        Assert.True(sv.MyRemotableDatabaseManagementInterfaceObj.Remotable_Write_DATABASE_MACRO(Path.Combine(folder, name & ".XML"), LorneNex.DatabaseTypeEnum.Device, ds, name, False, False, False, "", locked, encrypted, protectedDb))
    End Sub

    Friend Shared Function OpenDevice(ByVal sv As IxdeLioSharedVariablesClass, ByVal name As String) As ECTDevice
        ' Loading the device list is what makes the device findable by name below.
        Dim list = sv.JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(sv.MyRemotableDatabaseManagementInterfaceObj, sv.MyRemotable32AgentInterfaceObj, LorneNex.AlterDeviceEnum.DeviceMfcEdit, "ECTDbClassLibrary.Tests", False, False, False)
        Dim index = sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(name)
        ' The index is negative when the name is not in the list.
        Assert.True(index >= 0, name & " is not in the device list")
        Return New ECTDevice(sv, False, index)
    End Function

    <Fact>
    Public Sub DeviceFolderIsListedWithItsDescriptionAndLines()
        Dim sv = NewSession()
        WriteDevice(sv, "ENGINE", OldLayoutDevice())
        WriteDevice(sv, "GEARBOX", OldLayoutDevice())
        ' Lists every device folder of the data folder; the names are upper-cased before
        ' comparing.
        Dim list = sv.JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(sv.MyRemotableDatabaseManagementInterfaceObj, sv.MyRemotable32AgentInterfaceObj, LorneNex.AlterDeviceEnum.DeviceMfcEdit, "ECTDbClassLibrary.Tests", False, False, False)
        Dim names = list.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DeviceName")).ToUpper).ToList
        Assert.Contains("ENGINE", names)
        Assert.Contains("GEARBOX", names)
        Dim engine = sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE")
        Assert.Equal("Engine ECU", sv.JalvaNoObj.GetDevice_Description(engine))
        Assert.Equal("CAN", sv.JalvaNoObj.GetDevice_LineString_Application(engine))
        ' the list is kept in Device.DLIX next to the device folders
        Assert.True(File.Exists(Path.Combine(Folders.GET_Directory_Data_ECT("DEVICE"), "Device.DLIX")))
    End Sub

    <Fact>
    Public Sub LegacyDdbDeviceIsConvertedToXmlAndListed()
        Dim sv = NewSession()
        Dim folder = Path.Combine(Folders.GET_Directory_Data_ECT("DEVICE"), "OLDECU.DEV")
        Directory.CreateDirectory(folder)
        ' a text table database as older versions kept a device: TabCan (built in), CAN_Id, Channels
        Dim ddb As New LorneDor.EFITBaseNET
        ' Starts an empty database in which TabCan already exists, so only its first record is
        ' filled.
        Assert.True(ddb.ELVENODtbLoad(""))
        ddb.ELVENODtbSetDatabaseFileName(Path.Combine(folder, "OLDECU.DDB"))
        ddb.ELVENODtbSetActiveTable("TabCan")
        ddb.ELVENODtbTableRecordsPointerOut = 1
        ddb("Descrizione") = "Old ECU"
        ' Each entry is table|field|value: a table is added with one text field and its first
        ' record set.
        For Each table In {"CAN_Id|ToEcu_App_CAN_Id|0x7e0", "Channels|FactoryName|rpm"}
            Dim parts = table.Split("|"c)
            ddb.ELVENODtbAddTable(parts(0))
            ddb.ELVENODtbSetActiveTable(parts(0))
            ddb.ELVENODtbTableAddField(parts(1), 10, 20)
            ddb.ELVENODtbTableRecordsPointerOut = 1
            ddb(parts(1)) = parts(2)
        Next
        ' Added to the table made active last, Channels.
        ddb.ELVENODtbTableAddField("Type", 4)
        ddb.ELVENODtbSave()

        ' Loading the list converts the DDB: the XML is written next to it in the same folder.
        sv.JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(sv.MyRemotableDatabaseManagementInterfaceObj, sv.MyRemotable32AgentInterfaceObj, LorneNex.AlterDeviceEnum.DeviceMfcEdit, "ECTDbClassLibrary.Tests", False, False, False)
        Assert.True(File.Exists(Path.Combine(folder, "OLDECU.XML")))
        Dim index = sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("OLDECU")
        Assert.Equal("Old ECU", sv.JalvaNoObj.GetDevice_Description(index))
        Dim device = New ECTDevice(sv, False, index)
        Assert.Equal("rpm", device.DeviceDataSet.Tables("Channels").Rows(0)("FactoryName"))
        ' The converted device comes with a MemoryMap table, though the DDB had none.
        Assert.True(device.DeviceDataSet.Tables.Contains("MemoryMap"))
    End Sub

    <Fact>
    Public Sub DeviceDatabaseIsReadChangedAndSaved()
        Dim sv = NewSession()
        WriteDevice(sv, "ENGINE", OldLayoutDevice())
        Dim device = OpenDevice(sv, "ENGINE")
        Assert.True(device.Loaded)
        Assert.True(device.TheCurrentLoadedDbDataSetIsAValidDevice())
        Assert.Equal("ENGINE", device.DeviceKeyWithOrWithoutMultiDeviceId)
        device.DeviceDataSet.Tables("Channels").Rows(0)("VarNameL0") = "Engine speed (rpm)"
        ' Description change made through the device, checked after the reload in the TabCan row.
        device.AggiornaDescrizioneDevice("Engine ECU v2")
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        ' A successful save clears the device's change flag.
        Assert.False(device.LogicallyDeclaredChangeFlag)
        ' Without clearing the dictionary the reopen could return the dataset kept in memory
        ' instead of the saved file.
        DeviceSession.Server.ClearDatasetDictionary()
        Dim again = OpenDevice(sv, "ENGINE")
        Assert.Equal("Engine speed (rpm)", again.DeviceDataSet.Tables("Channels").Rows(0)("VarNameL0"))
        Assert.Equal("Engine ECU v2", again.DeviceDataSet.Tables("TabCan").Rows(0)("Descrizione"))
    End Sub

    <Fact>
    Public Sub OldLayoutDatabaseIsUpgradedToTheCurrentStructure()
        Dim sv = NewSession()
        WriteDevice(sv, "ENGINE", OldLayoutDevice())
        Dim device = OpenDevice(sv, "ENGINE")
        ' Brings the older layout up to the current one and records what it changed in
        ' ModificaInizialeStruttura_string.
        device.CheckDeviceDatabaseStructure(sv.MyRemotable32AgentInterfaceObj, 1)
        Assert.True(device.ModificaInizialeStruttura)
        ' The application request id comes from the "0x7e0" text of CAN_Id, read as 0x7E0 (2016).
        Assert.Equal(&H7E0, device.DevIDVAR("ENGINE").AskBaseCANId_Application)
        Assert.Contains("add table Version", device.ModificaInizialeStruttura_string)
        Dim current = GallaNor.BriraLix.DeviceDatabaseEvolutionVersion()
        ' The file version is raised to the evolution version the library reports, on major and
        ' minor.
        Assert.Equal(current.Major, device.FileVers.Major)
        Assert.Equal(current.Minor, device.FileVers.Minor)
        For Each column In {"VarNameL1", "LoggerNBytes", "Channel_ScalingID", "UseMaxSize"}
            Assert.True(device.DeviceDataSet.Tables("Channels").Columns.Contains(column), column)
        Next
        Assert.True(device.DeviceDataSet.Tables.Contains("ValidationResult"))
        ' the translation of a new language starts from the previous one
        Assert.Equal("Engine speed", device.DeviceDataSet.Tables("Channels").Rows(0)("VarNameL1"))
        ' The upgraded structure survives a save and a read from file.
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        DeviceSession.Server.ClearDatasetDictionary()
        Dim again = OpenDevice(sv, "ENGINE")
        Assert.Equal(current.Major, again.FileVers.Major)
        Assert.True(again.DeviceDataSet.Tables("Channels").Columns.Contains("LoggerNBytes"))
    End Sub

    <Fact>
    Public Sub AnEmptyLineTableWithShortRateColumnsGetsTheDefaultRow()
        ' The table has no rows and its rate columns are Short, not Integer.
        Dim ds As New DataSet("ENGINE")
        With ds.Tables.Add("CommunicationLineSettings")
            .Columns.Add("BitRate", GetType(Short)) : .Columns.Add("Applied_BitRate", GetType(Short))
        End With
        Dim rate, dataRate, kernelRate, kernelDataRate, applied, appliedKernel As Integer
        Dim line As String = "", kernelLine As String = ""
        Dim modified As Boolean
        ' With no row to read, Carica_BitRate adds a default row and reports the dataset modified.
        Call New JalvaNo().Carica_BitRate(DeviceSession.Agent, ds, rate, dataRate, kernelRate, kernelDataRate, line, kernelLine, applied, appliedKernel, modified)
        Assert.True(modified)
        Dim row = ds.Tables("CommunicationLineSettings").Rows.Cast(Of DataRow).Single()
        ' The default rate of 1000 fits both Short columns.
        Assert.Equal(1000, CInt(row("BitRate")))
        Assert.Equal(1000, CInt(row("Applied_BitRate")))
    End Sub

End Class
