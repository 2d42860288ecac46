Imports System.Data
Imports App.Devices
Imports AppState
Imports LandaVik
Imports Microsoft.Win32

' What the displays' start (My.MyApplication's Startup handler) sets up, without its dialogs: the
' install folder, a data folder of its own holding the device ENGINE, the agent started from
' install/Bin, the database manager (in process, as 006 hosts it when no service answers), the
' communication nodes, device store, scanner, calibration editor and alarm monitor; then the main
' window (frmMDI) as the application framework shows it (it loads the language tables).
Public Class DisplaySession
    Implements IDisposable

    Public Shared Install As String
    Public Shared Data As String
    Private ReadOnly agentsBefore As Integer()
    Private ReadOnly dataBefore As String

    Public Sub New()
        Dim dir = Path.GetDirectoryName(GetType(DisplaySession).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Install = Path.Combine(dir, "install")
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Install)
        Dim server = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommServer"
        Registry.SetValue(server, "Class", "ECServer")
        Registry.SetValue(server, "WinName", "ECServer TCP/IP")
        Registry.SetValue(server, "FileName", Path.Combine(Install, "Bin", "ecucommserver"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        ' the suite's language, as the main menu keeps it (English); the main window loads its texts
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Default Language", 1)
        Data = Path.Combine(Path.GetTempPath(), "melriza" & Guid.NewGuid().ToString("N"))
        ' The code names these folders in either case (and upper-cases the paths it builds).
        For Each f In {"USER", "DEVICE", "WORKSPACE"}
            Directory.CreateDirectory(Path.Combine(Data, f))
        Next
        Process.Start("ln", $"-s USER {Data}/User").WaitForExit()
        Process.Start("ln", $"-s DEVICE {Data}/Device").WaitForExit()
        Process.Start("ln", $"-s WORKSPACE {Data}/Workspace").WaitForExit()
        dataBefore = Folders.GET_Directory_Data_ECT("")
        Folders.SET_Directory_Data_ECT(Data)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Data, "config"))
        agentsBefore = RunningAgents()
        Assert.True(GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(MdiController.RemoteAgentStarter, MdiController.RemoteAgent))
        Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, MdiController.RemoteDeviceStarter, MdiController.RemoteDeviceManager))
        WriteEngineDevice()
        MdiController.AppSettings = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "MelriZa")
        MdiController.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(False)
        MdiController.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo
        MdiController.DeviceScanner = New TalvaLor.ECTScanForDevice(MdiController.RemoteDeviceManager, MdiController.RemoteAgent)
        MdiController.CalibrationEditor = New TalvaLor.CalibrationModifier(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, CalibrationNotifications.WindowMessageNotifier.DisplayMessageManagerName(), 2)
        MdiController.DeviceTable = MdiController.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, CalibrationNotifications.WindowMessageNotifier.DisplayMessageManagerName(), False, True, False)
        MdiController.AlarmManager = New MelriZa.AlarmClass
        VallaLin.ECTCommunicationModule.GetAvailableLinesList(MdiController.RemoteAgent, StreamCopy.AppUtilities.RecentItems)
        ' the user's profile, as the main menu leaves it in the registry (another test may have left another)
        Directory.CreateDirectory(Path.Combine(Data, "USER", "DEFAULT.USR"))
        StreamCopy.AppUtilities.SetRegistryValue("UserName", "DEFAULT")
        StreamCopy.AppUtilities.LastStatusText = StreamCopy.AppUtilities.GetRegistryValue(False, "UserName", "DEFAULT")
        ' started by the main menu's button: " /ONLINE"
        DisplayState.PrintMode = DisplayState.ECT_OnlineMode.Online
        Dim main = Global.My.MyProject.Forms.frmMDI
        main.Show()
        Pump(2000)
        ' a page to hold the display windows, named as the user names a new page
        AnswerInputBox("PAGE1")
        ZenmeRix.MainModule.OpenNewPage(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Picks, in the channel dialog (FrmDeviceChannel) the program shows next, the channel
    ''' factoryName of the device ENGINE (the only one, selected at the dialog's start) and confirms.
    ''' </summary>
    Public Shared Sub PickChannel(factoryName As String)
        WhenShown(Function(x) x.Name = "ListaCanali" AndAlso x.Visible AndAlso CType(x, DataGridView).Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells("FactoryName").Value) = factoryName),
                  Sub(x)
                      Dim channels = CType(x, DataGridView)
                      Dim row = channels.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("FactoryName").Value) = factoryName)
                      channels.ClearSelection()
                      row.Selected = True
                      ' several channels at once are ticked in the Chk column
                      If channels.Columns.Contains("Chk") Then row.Cells("Chk").Value = True
                      AllControls(x.FindForm()).OfType(Of Button).First(Function(b) b.Name = "SelectB").PerformClick()
                  End Sub)
    End Sub

    ''' <summary>Writes value (size bytes) at address in the simulated ECU's memory, through the comm object.</summary>
    Public Shared Sub WriteEcu(address As ULong, value As ULong, size As Integer)
        Dim comm = MdiController.ServerNodes(0).ECTCommObj
        comm.WriteCAN_numero_versioni("ENGINE", address, value, size, comm.DevIDVAR("ENGINE").LSBMSB)
    End Sub

    ''' <summary>
    ''' An entry of the ECU's static table (6 bytes each from its start, 0x10000): the variable's
    ''' address, then its size in bytes.
    ''' </summary>
    Public Shared Sub WriteStaticTableEntry(index As Integer, address As ULong, size As Integer)
        Dim comm = MdiController.ServerNodes(0).ECTCommObj
        Dim addrSize = comm.DevIDVAR("ENGINE").GetStaticTableAddressSize
        Dim entry = &H10000UL + CULng(index * 6)
        WriteEcu(entry, address, addrSize)
        WriteEcu(entry + CULng(addrSize), CULng(size), 1)
    End Sub

    ''' <summary>
    ''' The simulated interface's permission key (32 bytes in its state file, after the client ids
    ''' and the lock; the read/write, manager and export/mail rights are bits of it): every byte
    ''' takes value. A test grants them itself; nothing in the program does.
    ''' </summary>
    Public Shared Sub SetInterfaceRights(value As Byte)
        Using f As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-server.bin"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            f.Position = 8
            f.Write(Enumerable.Repeat(value, 32).ToArray(), 0, 32)
        End Using
        hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(True)
    End Sub

    ''' <summary>Reads size bytes at address from the simulated ECU (as an unsigned number, LSB first).</summary>
    Public Shared Function ReadEcu(address As ULong, size As Integer) As ULong
        Dim bytes() As Byte = {}
        MdiController.ServerNodes(0).ECTCommObj.SCO_ReadCAN_ArrayBytes_Versioni(True, "ENGINE", address, bytes, size)
        Dim v As ULong = 0
        For i = size To 1 Step -1
            v = (v << 8) Or bytes(i)
        Next
        Return v
    End Function

    ''' <summary>
    ''' A display window with a measure box of rpm (2 bytes at 0x20000 through the ECU's static
    ''' table, holding value), as the channel dialog adds it.
    ''' </summary>
    Public Shared Function OpenRpmDisplay(name As String, value As ULong, ByRef rpm As VallaLin.CtrlWinClass) As Integer
        Assert.True(PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(WriteEmptyDisplay(name))
        PickChannel("rpm")
        DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        rpm = DisplayState.ControlCache(w).Values.Single()
        ' the ECU's static table (at 0x10000): entry 0, rpm, 2 bytes at 0x20000; the window reads
        ' the device's addresses again as after a change of the table
        WriteStaticTableEntry(0, &H20000UL, 2)
        WriteEcu(&H20000UL, value, 2)
        ' FUEL_MAP's axes' channels map_rpm and map_load: entries 4 and 5, 1 byte each at 0x20030 and 0x20031
        WriteStaticTableEntry(4, &H20030UL, 1)
        WriteStaticTableEntry(5, &H20031UL, 1)
        DisplayState.DisplayForms(w).ReactivateDevice("ENGINE", False)
        Return w
    End Function

    ''' <summary>Types text into the next input box the program shows and confirms it.</summary>
    Public Shared Sub AnswerInputBox(text As String)
        WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo" AndAlso c.Visible,
                  Sub(c)
                      c.Text = text
                      AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "_comandi_0").PerformClick()
                  End Sub)
    End Sub

    ''' <summary>Lets the main window's timers and the poll loop run for ms milliseconds.</summary>
    Public Shared Sub Pump(ms As Integer)
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Pumps until cond holds (at most ms milliseconds); True when it does.</summary>
    Public Shared Function PumpUntil(cond As Func(Of Boolean), ms As Integer) As Boolean
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            If cond() Then Return True
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return cond()
    End Function

    ''' <summary>The device ENGINE: rpm (2 bytes, 0 to 65535), coolant (1 byte, -40 to 215), torque (2 bytes, signed), gear (hex) and flags (binary).</summary>
    Private Shared Sub WriteEngineDevice()
        Directory.CreateDirectory(Path.Combine(Data, "DEVICE", "ENGINE.DEV"))
        Dim ds As New DataSet("ENGINE")
        ' (no colours of its own: the measure boxes take the program's defaults)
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
            For Each c In {"FactoryName", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Address", "Format", "GroupID", "Unit"}
                .Columns.Add(c)
            Next
            .Columns.Add("NByte", GetType(Integer)) : .Columns.Add("Type", GetType(Integer)) : .Columns.Add("TabAdr", GetType(Integer)) : .Columns.Add("Validated", GetType(Boolean))
            .Columns.Add("MinGraph", GetType(Double)) : .Columns.Add("MaxGraph", GetType(Double))
            .Columns.Add("Default", GetType(Long)) : .Columns.Add("CorrectionType", GetType(Integer))
            ' the scaling (G1 * x + O1) / (G2 * x + O2): rpm as read, coolant offset by -40
            For Each c In {"G1", "O1", "G2", "O2"}
                .Columns.Add(c, GetType(Double))
            Next
            .Rows.Add("rpm", "Giri motore", "Engine speed", "", "", "0x10000", "", "", "rpm", 2, 0, 0, False, 0, 65535, 0, 0, 1, 0, 0, 1)
            .Rows.Add("coolant", "Temperatura", "Coolant temperature", "", "", "0x10002", "", "", "degC", 1, 256, 1, False, -40, 215, 0, 0, 1, -40, 0, 1)
            ' a signed 2-byte channel (static table entry 6)
            .Rows.Add("torque", "Coppia", "Engine torque", "", "", "0x10024", "", "", "Nm", 2, 256, 6, False, -32768, 32767, 0, 0, 1, 0, 0, 1)
            ' a hexadecimal and a binary 1-byte channel (static table entries 7 and 8)
            .Rows.Add("gear", "Marcia", "Gear", "", "", "0x1002A", "", "", "", 1, 512, 7, False, 0, 255, 0, 0, 1, 0, 0, 1)
            .Rows.Add("flags", "Stati", "Flags", "", "", "0x10030", "", "", "", 1, 768, 8, False, 0, 255, 0, 0, 1, 0, 0, 1)
            ' FUEL_MAP's axes' reference channels (static table entries 4 and 5; the editor's data names 1 and 2, here the engine's)
            .Rows.Add("map_rpm", "Giri mappa", "Map rpm", "", "", "0x10018", "", "", "rpm", 1, 0, 4, False, 0, 255, 0, 0, 1, 0, 0, 1)
            .Rows.Add("map_load", "Carico mappa", "Map load", "", "", "0x1001E", "", "", "%", 1, 0, 5, False, 0, 255, 0, 0, 1, 0, 0, 1)
        End With
        With ds.Tables.Add("ELFData")
            For Each c In {"ELFName", "ELFDate", "ELFIDStringName", "ELFIDStringAddress", "ELFIDStringSize", "ELFIDStringValue"}
                .Columns.Add(c)
            Next
            .Rows.Add("", "", "", "", "0", "")
        End With
        ' engine on/off: its status and command through the ECU's static table entries 1 and 2
        With ds.Tables.Add("TabEngineOnOff")
            .Columns.Add("XA_StatusAddress") : .Columns.Add("XA_CommandAddress")
            .Rows.Add("*1", "*2")
        End With
        ' its calibrations: those of the calibration editor's test device (descriptor T at 0x4000: the
        ' values IDLE_SPEED and MAX_LOAD, the maps FUEL_MAP of 3 rpm by 2 load breakpoints and SPARK_MAP,
        ' 1-byte cells); their byte offsets are numbers (Int32) as in the devices the program builds, not
        ' the file's text (the display finds a calibration by "OffsetByte=n")
        Dim calibrations As New DataSet
        Dim engineXml = Path.Combine(Install, "..", "tests", "DalmeTra.Tests", "data", "ENGINE.XML")
        calibrations.ReadXmlSchema(engineXml)
        For Each t In {"CalibrationValues", "CalibrationMaps"}
            calibrations.Tables(t).Columns("OffsetByte").DataType = GetType(Integer)
        Next
        calibrations.ReadXml(engineXml, XmlReadMode.IgnoreSchema)
        For Each t In {"Groups", "CalibrationTypes", "MemoryMap", "CalibrationScalings", "CalibrationValues", "CalibrationMaps"}
            ds.Merge(calibrations.Tables(t))
        Next
        For Each m In ds.Tables("CalibrationMaps").Select("FactoryName='FUEL_MAP'")
            m("BreakPoint1_ReferenceChannel") = "4" : m("BreakPoint2_ReferenceChannel") = "5"
        Next
        ' its first calibration can learn: the learn state through the ECU's static table entry 3
        With ds.Tables("MemoryMap")
            If Not .Columns.Contains("XA_DefaultStatusAddress") Then .Columns.Add("XA_DefaultStatusAddress")
            Dim learn = .Select("CalibrationType=1", "Counter ASC")(0)
            learn("LearnEnable") = True : learn("XA_EnableAddress") = "*3" : learn("XA_DefaultStatusAddress") = ""
            ' the calibration T holds its maps (SPARK_MAP ends at byte 38): its length is stop - start - 1
            For Each t In .Select("CalibrationType=1")
                t("XA_AMMStopAddress") = "4040"
            Next
        End With
        ' the calibrations' and their objects' names in the two languages
        ds.Tables("MemoryMap").Columns.Add("DescL0", GetType(String), "'Mappa ' + Counter")
        ds.Tables("MemoryMap").Columns.Add("DescL1", GetType(String), "'Map ' + Counter")
        For Each t In {"CalibrationValues", "CalibrationMaps"}
            For Each c In {"VarNameL0", "VarNameL1", "DescL0", "DescL1"}
                ds.Tables(t).Columns.Add(c, GetType(String), "FactoryName")
            Next
            ds.Tables(t).Columns.Add("ELFVarType", GetType(Byte), "0")
        Next
        Dim changed, locked, encrypted, protectedDb As Boolean
        ECTDbClassLibrary.ZenbeDor.VerificaMemoryMap(ds, changed)
        Assert.True(MdiController.RemoteDeviceManager.Remotable_Write_DATABASE_MACRO(Path.Combine(Data, "DEVICE", "ENGINE.DEV", "ENGINE.XML"), LorneNex.DatabaseTypeEnum.Device, ds, "ENGINE", False, False, False, "", locked, encrypted, protectedDb))
    End Sub

    ''' <summary>A display file with no controls yet (its geometry only), as a saved empty display.</summary>
    Public Shared Function WriteEmptyDisplay(name As String, Optional folder As String = Nothing) As String
        Dim file = Path.Combine(If(folder, Path.Combine(Data, "USER")), name & ".WDBX")
        Dim ds As New DataSet("DataWindow")
        With ds.Tables.Add("Main")
            For Each c In {"WindowState", "Top", "Left", "Width", "Height", "SmoothingLevel"}
                .Columns.Add(c, GetType(Integer))
            Next
            .Columns.Add("Loggable", GetType(Boolean)) : .Columns.Add("ZoomRatio", GetType(Double))
            .Columns.Add("StripChartVisible", GetType(Boolean)) : .Columns.Add("StripChartSingleTrack", GetType(Boolean)) : .Columns.Add("StripChartSecondsInterval", GetType(Double))
            .Rows.Add(0, 10, 20, 400, 300, 0, True, 1.0, False, True, 8.0)
        End With
        ' one (empty) table per kind of control the display can hold
        For Each t In {"Text", "Value", "MemoryAddress", "MemoryView", "Led", "Gauge", "Slider"}
            ds.Tables.Add(t).Columns.Add("DeviceName")
        Next
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Folders.SET_Directory_Data_ECT(dataBefore)
        MdiController.RemoteAgentStarter.EndRemoting()
        For Each started In RunningAgents().Except(agentsBefore)
            Process.GetProcessById(started).Kill()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: it is found by its command line.
    Private Shared Function RunningAgents() As Integer()
        Return Process.GetProcesses().Where(Function(p) File.Exists($"/proc/{p.Id}/cmdline") AndAlso
                                                File.ReadAllText($"/proc/{p.Id}/cmdline").Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function
End Class

<CollectionDefinition("Displays")>
Public Class DisplayCollection
    Implements ICollectionFixture(Of DisplaySession)
End Class
