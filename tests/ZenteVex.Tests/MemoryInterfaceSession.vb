Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports Microsoft.Win32
Imports VallaLin
Imports Session = AppSession.DeviceSetupModule

''' <summary>
''' The memory interface's session as its start makes it: the agent (ECT32Agent.exe from the install folder), the
''' database manager hosted in process, the communication node online with the simulated ECU, the device list,
''' the scanner, the menus and the programming engine; a device database (PRGECU) with one area of 256 bytes at &amp;H5000 written
''' through memory requests, in the device list.
''' </summary>
Public Class MemoryInterfaceSession
    Implements IDisposable

    Public Const Device As String = "PRGECU"
    Public ReadOnly DeviceFile As String
    ' A device whose firmware (.FW, 512 bytes of flash code area at &H20000, programmed by the pseudo-programmer) the binary generator exports as an HDR, with a new-kernel area.
    Public ReadOnly FirmwareDeviceFile As String
    Public ReadOnly DataFolder As String
    Private ReadOnly agentsBefore As Integer()

    Public Sub New()
        Dim dir = Path.GetDirectoryName(GetType(MemoryInterfaceSession).Assembly.Location)
        While Not File.Exists(Path.Combine(dir, "install", "Bin", "ECT32Agent.exe"))
            dir = Path.GetDirectoryName(dir)
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        ' the pseudo-programmer as the installer registers it (its stand-in, stubs/EcbClientDLL/ecucommprog.c)
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommProg", "FileName", Path.Combine(dir, "install", "Bin", "ecucommprog"))
        agentsBefore = RunningAgents()
        Session.ServerNodes = ECTCommunicationModule.GetIps(False)
        Assert.True(ECT32AgentLibrary.Inizializzazione32AgentRemoting(Session.Remotable32AgentStarter, Session.Remotable32Agent))
        Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, Session.RemoteDeviceStarter, Session.RemoteDevice))
        Assert.True(Session.ServerNodes(0).ECTCommObj.SCO_InitComunicazione("ZenteVex.Tests"))
        EcuInterfaceControl.MainFormHelper.IsOnlineMode = True

        DataFolder = Path.Combine(Path.GetTempPath(), "zv" & Guid.NewGuid().ToString("N"))
        Folders.SET_Directory_Data_ECT(DataFolder)
        DeviceFile = WriteDevice(Device, False)
        FirmwareDeviceFile = WriteDevice("FWECU", True)

        Session.DevicesXml = New JalvaNo
        Session.ScanForDevice = New TalvaLor.ECTScanForDevice(Session.RemoteDevice, Session.Remotable32Agent)
        Session.DeviceListTable = Session.DevicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(Session.RemoteDevice, Session.Remotable32Agent, Session.AlterDevice, "ZenteVex.Tests", False, False, False)
        Constants.DeviceHelpers.SettingsSection = "DEFAULT"
        MenuData.MenuItems.CreateDataSets()
        ' the menus and messages, as the main form's start loads them
        EvneZa.CaricaFileMenu("ZenteVex", MenuData.MenuItems.MainMenuData)
        EvneZa.CaricaFileMenu("ECTCommon", MenuData.MenuItems.ContextMenuData)
        EcuInterfaceControl.MainFormHelper.LoadLanguageSetting()
        ECTCommunicationModule.GetAvailableLinesList(Session.Remotable32Agent, Constants.DeviceHelpers.ErrorMessages)
        Constants.DeviceHelpers.ProgrammingContext = New TalvaLor.Programming(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, Session.LanguageCode, Session.ServerNodes(0).ECTCommObj, Session.DevicesXml, Session.RemoteDevice, Session.Remotable32Agent)
    End Sub

    ' A device database with one area: 256 bytes at &H5000 of the ECU, written in pages of 16 (as the programmer's own tests make it).
    Private Function WriteDevice(name As String, firmware As Boolean) As String
        Dim ds As New DataSet(name)
        ds.Tables.Add("TabCan").Columns.Add("Descrizione")
        ' the answer the ECU gives to a learn reset (its two bytes, high first)
        ds.Tables("TabCan").Columns.Add("AnswerToLearnReset")
        ds.Tables("TabCan").Rows.Add("Programmed ECU", "SR")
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
        ds.Tables.Add("CalibrationTypes").Columns.Add("Category", GetType(Integer))
        ' the calibration descriptors LRNCS and MAPCS: a checksum (byte sum, 2 bytes) in the last two bytes of the map
        With ds.Tables.Add("CalibrationValues")
            .Columns.Add("Type", GetType(Integer)) : .Columns.Add("CalibrationTypeID") : .Columns.Add("OffsetByte", GetType(Integer)) : .Columns.Add("NByte", GetType(Integer)) : .Columns.Add("SubType", GetType(Integer))
            .Rows.Add(10, "LRNCS", 254, 2, 1)
            .Rows.Add(10, "MAPCS", 254, 2, 1)
            ' and the main map's name field: its first 32 bytes
            .Rows.Add(50, "MAPCS", 0, 32, 0)
        End With
        ' the diagnostic memory (default mode): two items of 48 bytes from &H5000, in the learn map's area
        With ds.Tables.Add("TabDiagReset")
            .Columns.Add("Mode") : .Columns.Add("XA_Address") : .Columns.Add("ItemCount")
            .Rows.Add("", "0x5000", "2")
        End With
        If Not firmware Then
            ' the output diagnosis (static-table entries 10-14: repeats, off time, on time, command, status) and a counter reset
            With ds.Tables.Add("TabDiagOUT")
                For Each c In {"ID", "Output", "Command", "CommandOffset", "CommandST", "DiagONTimeBits", "DiagONTimeBitsST", "DiagONTimeMult", "DiagONTimeRes", "DiagOFFTimeBits", "DiagOFFTimeBitsST", "DiagOFFTimeMult", "DiagOFFTimeRes", "DiagTimes", "DiagTimesST", "DiagStatusST"}
                    .Columns.Add(c, If(c.EndsWith("Res"), GetType(String), GetType(Integer)))
                Next
                .Rows.Add(1, 1, 3, 16, 13, 10, 12, 1, "ms", 20, 11, 1, "ms", 2, 10, 14)
            End With
            ' its address as a plain static-table reference: the code takes only addresses protected with its own key
            With ds.Tables.Add("TabCounterReset")
                .Columns.Add("ID") : .Columns.Add("XA_Address")
                .Rows.Add("Hours", "*6")
            End With
        End If
        Dim changed As Boolean
        ZenbeDor.VerificaMemoryMap(ds, changed)
        Dim area = ds.Tables("MemoryMap").NewRow()
        For Each c As DataColumn In area.Table.Columns
            If c.DataType Is GetType(String) Then area(c) = ""
        Next
        area("Counter") = 1 : area("ID") = "LRN" : area("ToDeviceVia") = LorneNex.ToDeviceVia.l5_fram
        area("CalibrationType") = LorneNex.SoftwareCategory.Lrn : area("Editable") = False
        area("XA_AMMStartAddress_PermanentWrite") = "e(0x5000)" : area("XAV_SizeValue_PermanentWrite") = "e(256)" : area("XAV_PageSizeValue") = "16" : area("ByteUpdateDelay") = 0
        ' the learn map is learn-enabled: its reset word is the static table's entry 5
        For Each c In {"LearnEnable", "XA_ResetAddress"}
            If Not area.Table.Columns.Contains(c) Then area.Table.Columns.Add(c)
        Next
        area("LearnEnable") = True : area("XA_ResetAddress") = "*5"
        ' read back from the same place
        area("XA_AMMStartAddress") = "e(0x5000)" : area("XAV_SizeValue") = "e(256)"
        ds.Tables("MemoryMap").Rows.Add(area)
        ' and a binary (calibration type 0): 512 bytes at &H6000, written the same way
        Dim binary = ds.Tables("MemoryMap").NewRow()
        binary.ItemArray = area.ItemArray
        binary("Counter") = 2 : binary("ID") = "BIN" : binary("CalibrationType") = LorneNex.SoftwareCategory.NotACalibration
        binary("XA_AMMStartAddress_PermanentWrite") = "e(0x6000)" : binary("XAV_SizeValue_PermanentWrite") = "e(512)"
        ds.Tables("MemoryMap").Rows.Add(binary)
        ' and a main map: 256 bytes at &H7000, its checksum by the descriptor MAPCS
        Dim main = ds.Tables("MemoryMap").NewRow()
        main.ItemArray = area.ItemArray
        main("Counter") = 5 : main("ID") = "ECF" : main("CalibrationType") = LorneNex.SoftwareCategory.Main
        main("XA_AMMStartAddress_PermanentWrite") = "e(0x7000)" : main("XA_AMMStartAddress") = "e(0x7000)"
        ds.Tables("MemoryMap").Rows.Add(main)
        If firmware Then
            With ds.Tables.Add("PrgProgrammerHeader")
                .Columns.Add("KernelID") : .Columns.Add("PhysicalLayer") : .Columns.Add("FrameDelay", GetType(Integer)) : .Columns.Add("EcuInfo")
                .Rows.Add("3", "1", 10, "ECU")
            End With
            If Not ds.Tables("MemoryMap").Columns.Contains("FlashCodeStart") Then ds.Tables("MemoryMap").Columns.Add("FlashCodeStart", GetType(Long))
            If Not ds.Tables("MemoryMap").Columns.Contains("FlashCodeSize") Then ds.Tables("MemoryMap").Columns.Add("FlashCodeSize", GetType(Long))
            Dim fw = ds.Tables("MemoryMap").NewRow()
            For Each c As DataColumn In fw.Table.Columns
                fw(c) = area(c.ColumnName)
            Next
            fw("Counter") = 3 : fw("ID") = "FW" : fw("CalibrationType") = LorneNex.SoftwareCategory.NotACalibration : fw("ToDeviceVia") = 2
            fw("FlashCodeStart") = &H20000 : fw("FlashCodeSize") = 512
            ds.Tables("MemoryMap").Rows.Add(fw)
            ' and a new-kernel image area (ToDeviceVia 4), which lists the device on the HDP/CRP page
            Dim nk = ds.Tables("MemoryMap").NewRow()
            nk.ItemArray = fw.ItemArray
            nk("Counter") = 4 : nk("ID") = "NKF" : nk("ToDeviceVia") = 4
            ds.Tables("MemoryMap").Rows.Add(nk)
        End If

        Dim folder = Path.Combine(DataFolder, "DEVICE", name & ".DEV")
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, name & ".XML")
        Dim locked, encrypted, protectedDb As Boolean
        Assert.True(Session.RemoteDevice.Remotable_Write_DATABASE_MACRO(file, LorneNex.DatabaseTypeEnum.Device, ds, name, False, False, False, "", locked, encrypted, protectedDb))
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Session.ServerNodes(0).ECTCommObj.LiberaClientEChiudiServer()
        Session.Remotable32AgentStarter.EndRemoting()
        For Each started In RunningAgents().Except(agentsBefore)
            Dim p = Process.GetProcessById(started)
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line, this checkout's agent only.
    Private Shared Function RunningAgents() As Integer()
        Dim agent = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(MemoryInterfaceSession).Assembly.Location), "..", "..", "..", "install"))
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

' One session for every class that uses it: the agent and the communication node are the module's own, made once.
<CollectionDefinition("memory interface")>
Public Class MemoryInterfaceCollection
    Implements ICollectionFixture(Of MemoryInterfaceSession)
End Class
