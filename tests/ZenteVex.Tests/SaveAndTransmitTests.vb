Imports ECTDbClassLibrary
Imports LandaVik
Imports Setup = AppSession.DeviceSetupModule

''' <summary>
''' The programming and transmit pages with a device that holds what they list: a binary (IMG) exportable as S-records,
''' a setup map (ECF), a custom map (CST) and a firmware (FW) saved as an HDR, each in its own area of the simulated ECU;
''' its files sit in a folder of their own, named by the memory map's IDs (*.IMG, *.ECF, *.CST, *.FW), the folder kept as
''' the pages keep it and the device chosen in the list.
''' </summary>
<Collection("memory interface")>
Public Class SaveAndTransmitTests

    Public Const Device As String = "S19ECU"
    ' its setup map (ECF) sent through the bootloader
    Private Const NkDevice As String = "NKECU"
    Private ReadOnly session As MemoryInterfaceSession
    Private ReadOnly folder As String

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
        folder = Path.Combine(session.DataFolder, "files")
        Directory.CreateDirectory(folder)
        If Not File.Exists(DeviceFile(session, Device)) Then
            WriteDevice(session, Device)
            WriteDevice(session, NkDevice, LorneNex.ToDeviceVia.Bootloader)
            RebuildDeviceList()
        End If
    End Sub

    Public Shared Function DeviceFile(session As MemoryInterfaceSession, name As String) As String
        Return Path.Combine(session.DataFolder, "DEVICE", name & ".DEV", name & ".XML")
    End Function

    ' The areas, written through memory requests: IMG 512 bytes at &H6000 (S-records from &H6000, 512 bytes, fill &HFF),
    ' ECF 256 bytes at &H8000 (through the bootloader when setupVia says so, with a main map TAB at &HA000), CST 256 bytes at &H9000.
    Public Shared Sub WriteDevice(session As MemoryInterfaceSession, name As String, Optional setupVia As LorneNex.ToDeviceVia = LorneNex.ToDeviceVia.l5_fram)
        Dim ds As New DataSet(name)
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
        ' the custom descriptor, whose calibrations take its extension
        With ds.Tables.Add("CalibrationTypes")
            .Columns.Add("Category", GetType(Integer)) : .Columns.Add("CustomDescriptorCalibrationExtension")
            .Rows.Add(LorneNex.SoftwareCategory.Custom, "CST")
        End With
        Dim changed As Boolean
        ZenbeDor.VerificaMemoryMap(ds, changed)
        Dim map = ds.Tables("MemoryMap")
        For Each c In {"SRecordStartAddress", "SRecordMaxSize", "SRecordFill", "SRecordAutoGen"}
            If Not map.Columns.Contains(c) Then map.Columns.Add(c)
        Next
        For Each c In {"FlashCodeStart", "FlashCodeSize"}
            If Not map.Columns.Contains(c) Then map.Columns.Add(c, GetType(Long))
        Next
        ' the programmer's header: a firmware (FW, flash code area of 512 bytes at &H20000) is saved as an HDR
        With ds.Tables.Add("PrgProgrammerHeader")
            .Columns.Add("KernelID") : .Columns.Add("PhysicalLayer") : .Columns.Add("FrameDelay", GetType(Integer)) : .Columns.Add("EcuInfo")
            .Rows.Add("3", "1", 10, "ECU")
        End With
        Dim counter = 0
        ' a setup map sent through the bootloader is never a target (not uploadable): the save takes its target from the main
        ' maps' list, so such a device holds a main map (TAB) too
        Dim main = If(setupVia = LorneNex.ToDeviceVia.Bootloader, {("TAB", LorneNex.SoftwareCategory.MainCalibration, LorneNex.ToDeviceVia.L5_flash, &HA000, 256)}, {})
        For Each area In main.Concat({("IMG", LorneNex.SoftwareCategory.NotACalibration, LorneNex.ToDeviceVia.L5_flash, &H6000, 512),
                          ("ECF", LorneNex.SoftwareCategory.Setup, setupVia, &H8000, 256),
                          ("CST", LorneNex.SoftwareCategory.Custom, LorneNex.ToDeviceVia.l5_fram, &H9000, 256),
                          ("FW", LorneNex.SoftwareCategory.NotACalibration, LorneNex.ToDeviceVia.Bootloader, &H20000, 512)})
            Dim row = map.NewRow()
            For Each c As DataColumn In map.Columns
                If c.DataType Is GetType(String) Then row(c) = ""
            Next
            counter += 1
            row("Counter") = counter : row("ID") = area.Item1 : row("CalibrationType") = area.Item2 : row("ToDeviceVia") = area.Item3 : row("Editable") = False
            row("XA_AMMStartAddress_PermanentWrite") = $"e(0x{area.Item4:X})" : row("XAV_SizeValue_PermanentWrite") = $"e({area.Item5})"
            row("XA_AMMStartAddress") = row("XA_AMMStartAddress_PermanentWrite") : row("XAV_SizeValue") = row("XAV_SizeValue_PermanentWrite")
            row("XAV_PageSizeValue") = "16" : row("ByteUpdateDelay") = 0
            If area.Item3 = LorneNex.ToDeviceVia.Bootloader Then row("FlashCodeStart") = area.Item4 : row("FlashCodeSize") = area.Item5
            If area.Item1 = "IMG" Then
                row("SRecordStartAddress") = "e(0x6000)" : row("SRecordMaxSize") = "512" : row("SRecordFill") = "0xFF" : row("SRecordAutoGen") = "False"
            ElseIf area.Item1 = "FW" Then
                ' its HDR is also written as S-records of the image (SRecordAutoGen)
                row("SRecordStartAddress") = "e(0x20000)" : row("SRecordMaxSize") = "512" : row("SRecordFill") = "0xFF" : row("SRecordAutoGen") = "True"
            End If
            map.Rows.Add(row)
        Next
        Dim file = DeviceFile(session, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim locked, encrypted, protectedDb As Boolean
        Assert.True(Setup.RemoteDevice.Remotable_Write_DATABASE_MACRO(file, LorneNex.DatabaseTypeEnum.Device, ds, name, False, False, False, "", locked, encrypted, protectedDb))
    End Sub

    ' Opens a page on the folder it keeps in the settings, the device chosen.
    Private Function OpenPage(menu As String, Optional files As String = Nothing, Optional name As String = Device) As ZenteVex.frmTrasTable
        Dim page = UiHelpers.AppUtilities.ConvertMenuNameToPage(menu)
        Setup.DevicesXml.Salva_Settaggi(Setup.RemoteDevice, Setup.AlterDevice, Constants.DeviceHelpers.SettingsSection, page, "Directory", If(files, folder), False, False)
        ' the main window shown and enabled, as the start leaves it
        Global.My.MyProject.Forms.frmMDI.Show()
        Global.My.MyProject.Forms.frmMDI.Enabled = True
        Assert.True(MenuNavigation.MenuController.LoadMenuPage(menu))
        Dim form = Global.My.MyProject.Forms.frmMDI.MainPanel.Controls.OfType(Of ZenteVex.frmTrasTable).Single()
        ' the device clicked in the list
        form.ListaDevice.ClearSelection()
        form.ListaDevice.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("ValueColumn").Value) = name).Selected = True
        Return form
    End Function

    ' Closes the open page as the menu does before it opens another (its settings kept, its timer stopped).
    Friend Shared Sub ClosePage()
        Dim closed As Boolean
        MenuNavigation.MenuController.CloseOpenPages(closed)
        MenuNavigation.MenuController.ClearMainPanel()
    End Sub

    ' The device list as the device editor leaves it after a change: the devices' folder scanned again into the list file.
    Public Shared Sub RebuildDeviceList()
        Using editor As New JalvaNo
            editor.LoadDeviceListDataTableFromFileAndAddMultiDevice(Setup.RemoteDevice, Setup.Remotable32Agent, Setup.AlterDevice, "ZenteVex.Tests", False, False, False)
        End Using
    End Sub

    Private Shared Function ListedDevices(page As ZenteVex.frmTrasTable) As String()
        Return page.ListaDevice.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ValueColumn").Value)).ToArray()
    End Function

    Private Class MessageWindow
        Inherits ZenteVex.ClsWindowMessaging
        Public Sub Receive(msg As Integer)
            WndProc(Message.Create(Handle, msg, New IntPtr(4), New IntPtr(1)))
        End Sub
    End Class

    <Fact>
    Public Sub DeviceListIsReadAgainWhenTheMainMenuAsks()
        Dim page = OpenPage("programmenu")
        Dim w As New MessageWindow()
        Try
            Assert.DoesNotContain("NEWECU", ListedDevices(page))
            WriteDevice(session, "NEWECU")
            RebuildDeviceList()
            GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
            w.Receive(LorneNex.WM_ECTDN_RESET_DEVICE_LIST)
            ' the timer acts on the request
            EcuInterfaceControl.MainFormHelper.OnTimerTick()
            page = Global.My.MyProject.Forms.frmMDI.MainPanel.Controls.OfType(Of ZenteVex.frmTrasTable).Single()
            Assert.Contains("NEWECU", ListedDevices(page))
        Finally
            w.Dispose()
            ClosePage()
        End Try
    End Sub

    ' The S-records of a file: each record's checksum as the format defines it (the complement of the low byte of the
    ' sum of its count, address and data bytes) checked, and the data records' bytes by address.
    Private Shared Function ReadSRecords(file As String) As SortedDictionary(Of Long, Byte)
        Dim data As New SortedDictionary(Of Long, Byte)
        For Each line In IO.File.ReadAllLines(file).Where(Function(l) l <> "")
            Assert.Equal("S"c, line(0))
            Dim bytes = Enumerable.Range(0, (line.Length - 2) \ 2).Select(Function(i) Convert.ToByte(line.Substring(2 + 2 * i, 2), 16)).ToArray()
            Assert.Equal(bytes.Length - 1, CInt(bytes(0)))
            Assert.Equal(CByte(&HFF - (bytes.Take(bytes.Length - 1).Sum(Function(b) CInt(b)) And &HFF)), bytes.Last())
            Dim addressBytes = {2, 2, 3, 4, 0, 2, 3, 4, 3, 2}(AscW(line(1)) - AscW("0"c))
            If "123".Contains(line(1)) Then
                Dim address = bytes.Skip(1).Take(addressBytes).Aggregate(0L, Function(a, b) a * 256 + b)
                For i = 1 + addressBytes To bytes.Length - 2
                    data(address + i - 1 - addressBytes) = bytes(i)
                Next
            End If
        Next
        Return data
    End Function

    <Fact>
    Public Sub BinarySavedAsSRecordsReadsBackWithValidChecksums()
        Dim image(511) As Byte
        Call New Random(201).NextBytes(image)
        File.WriteAllBytes(Path.Combine(folder, "APP.IMG"), image)
        Dim output = Path.Combine(folder, "APP.S19")
        Dim page = OpenPage("programmenu")
        Try
            ' the binary is listed; chosen, its save is enabled (its memory-map row has the S-record range)
            Assert.Equal("APP.IMG", CStr(page.ListaBin.Rows.Cast(Of DataGridViewRow).Single().Cells(1).Value))
            page.ListaBin.Rows(0).Selected = True
            Assert.True(page.SalvaSRecord_B.Enabled)
            ' the save dialog takes the file, the address-space dialog its default (2 address bytes)
            FileChooser.Choose("Save", output)
            DialogDriver.Press("_comandi_0")
            page.SalvaSRecord_B.PerformClick()

            Dim back = ReadSRecords(output)
            Assert.Equal(Enumerable.Range(&H6000, 512).Select(Function(a) CLng(a)), back.Keys)
            Assert.Equal(image, back.Values.ToArray())
            Assert.StartsWith("S1", File.ReadAllLines(output)(1))
        Finally
            ClosePage()
        End Try
    End Sub

    ' The simulated interface's permission key (its state file, $TMPDIR/EcbClientDLL-server.bin, from byte 8): the
    ' feature bits of its sixth byte, as the test grants them.
    Private Shared Sub GrantFeatures(bits As Byte)
        Using state As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-server.bin"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            state.Position = 8 + 5
            state.WriteByte(bits)
        End Using
    End Sub

    ' A map file as the program writes one: its byte values as text.
    Private Function WriteMap(name As String, seed As Integer) As Byte()
        Dim map(255) As Byte
        Call New Random(seed).NextBytes(map)
        Assert.True(TalvaLor.CalibrationModule.ScriviFileTabellaDaBuffer(Path.Combine(folder, name), map))
        Return map
    End Function

    Private Shared Function Upload(address As ULong) As Byte()
        Dim back() As Byte = {}
        Assert.True(MemoryDownloadTools.MemoryDownloadModule.DownloadMemoryWithProgress(0, Device, address, 256, False, False, "", 1, 256, False, back, True))
        Return back
    End Function

    Private Shared Sub EnablePage(section As String)
        Setup.DevicesXml.Salva_Settaggi(Setup.RemoteDevice, Setup.AlterDevice, Constants.DeviceHelpers.SettingsSection, section, "Enabled", "1", False, False)
        Setup.SaveDeviceSettings()
    End Sub

    <Fact>
    Public Sub SetupMapSentFromItsPageArrivesInTheEcu()
        Dim map = WriteMap("SET.ECF", 301)
        EnablePage("SetupMap")
        ' the interface's bits that enable the send button (export) and let the send go (import)
        GrantFeatures(&B11)
        Try
            Using New MessageCatcher()
                Dim page = OpenPage("transmitsetupmapmenu")
                Assert.Equal("SET.ECF", CStr(page.SetupCalibrationList.Rows.Cast(Of DataGridViewRow).Single().Cells(1).Value))
                page.SetupCalibrationList.Rows(0).Selected = True
                page.SendSetupCalibration.PerformClick()
            End Using
            Assert.Equal(map, Upload(&H8000UL))
        Finally
            GrantFeatures(0)
            ClosePage()
        End Try
    End Sub

    <Fact>
    Public Sub CustomMapIsListedButTheProgrammingEngineRefusesItsCategory()
        Dim map = WriteMap("CUS.CST", 302)
        EnablePage("CustomMap")
        ' the bits that enable the send button (export) and let it go (reports)
        GrantFeatures(&B101)
        Try
            Using New MessageCatcher()
                ' the device's custom maps are the files of its custom descriptor's extension
                Dim page = OpenPage("transmitcustommapmenu")
                Assert.Equal("CUS.CST", CStr(page.GeneralCalibrationList.Rows.Cast(Of DataGridViewRow).Single().Cells(1).Value))
                page.GeneralCalibrationList.Rows(0).Selected = True
                page.SendGeneralCalibration.PerformClick()
                ' OmniCalibration sends main, learn and setup maps only: a custom one is refused (10016), nothing is written
                Assert.NotEqual(map, Upload(&H9000UL))
                Dim changedId, newId As Boolean
                Assert.Equal(10016, DeviceTools.DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New GallaNor.HybridData(map), Path.Combine(folder, "CUS.CST"), LorneNex.SoftwareCategory.Custom, 0, DeviceFile(session, Device), "",
                                                                                  New TalvaLor.Programming.Instruction() {}, New GallaNor.CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId))
            End Using
        Finally
            GrantFeatures(0)
            ClosePage()
        End Try
    End Sub
    ' Presses the dialogs' OK buttons (_comandi_0) as they show, one after the other.
    Private Shared Sub PressInTurn(count As Integer)
        If count = 0 Then Return
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Name = "_comandi_0" AndAlso c.FindForm().Visible,
                               Sub(c)
                                   CType(c, Button).PerformClick()
                                   PressInTurn(count - 1)
                               End Sub)
    End Sub

    <Fact>
    Public Sub FirmwareSavedAsHdrIsAlsoWrittenAsSRecordsOfItsImage()
        Dim firmware = Path.Combine(folder, "firmware")
        Directory.CreateDirectory(firmware)
        Dim image(299) As Byte
        Call New Random(401).NextBytes(image)
        File.WriteAllBytes(Path.Combine(firmware, "APP.FW"), image)
        ' the communication server installed, as the installer registers it and the start finds it
        Dim install = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", ""))
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommServer", "FileName", Path.Combine(install, "Bin", "ecucommserver"))
        Setup.CheckDongleAvailability()
        Dim page = OpenPage("programmenu", firmware)
        Try
            Assert.Equal("APP.FW", CStr(page.ListaBin.Rows.Cast(Of DataGridViewRow).Single().Cells(1).Value))
            page.ListaBin.Rows(0).Selected = True
            ' the save dialog takes the HDR, the serial-number boxes (first and last) their default, the address-width dialog its
            ' default (3 address bytes: the image ends past 64 KiB)
            FileChooser.Choose("Save", Path.Combine(firmware, "APPNK.HDR"))
            PressInTurn(3)
            page.SalvaBinNk.PerformClick()

            ' saved with the extension typed
            Dim hdr = Directory.GetFiles(firmware, "APPNK.*").Single()
            Assert.Equal("APPNK.HDR", Path.GetFileName(hdr))
            Assert.Equal(image, File.ReadAllBytes(hdr).Skip(64).ToArray())
            Dim records = Path.Combine(firmware, "APPNK_hdr.S19")
            Dim back = ReadSRecords(records)
            Assert.Equal(Enumerable.Range(&H20000, 300).Select(Function(a) CLng(a)), back.Keys)
            Assert.Equal(image, back.Values.ToArray())
            Assert.StartsWith("S2", File.ReadAllLines(records)(1))
        Finally
            ClosePage()
        End Try
    End Sub
    ' An NK copy of a setup map: its memory-map row sent through the bootloader (ToDeviceVia 2, device NkDevice), the map made
    ' into an HDR by the binary generator over the row's flash code area, as a firmware is.
    <Fact>
    Public Sub SetupMapSavedAsNkCopyIsAnHdrOfItsBytes()
        Dim nk = Path.Combine(folder, "nk")
        Directory.CreateDirectory(nk)
        Dim map(255) As Byte
        Call New Random(501).NextBytes(map)
        Assert.True(TalvaLor.CalibrationModule.ScriviFileTabellaDaBuffer(Path.Combine(nk, "SET.ECF"), map))
        EnablePage("SetupMap")
        Dim install = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", ""))
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommServer", "FileName", Path.Combine(install, "Bin", "ecucommserver"))
        Setup.CheckDongleAvailability()
        Dim page = OpenPage("programmenu", nk, NkDevice)
        Try
            page.SetupCalibrationList.Rows(0).Selected = True
            Assert.True(page.SaveSetupCalibrationNK.Enabled)
            FileChooser.Choose("Save", Path.Combine(nk, "SETNK"))
            PressInTurn(2)
            page.SaveSetupCalibrationNK.PerformClick()
            Dim hdr = Directory.GetFiles(nk, "SETNK.*").Single()
            Assert.Equal(map, File.ReadAllBytes(hdr).Skip(64).ToArray())
        Finally
            ClosePage()
        End Try
    End Sub
    <Fact>
    Public Sub BinaryLargerThanItsSRecordAreaIsNotSavedUnlessConfirmed()
        Dim large = Path.Combine(folder, "large")
        Directory.CreateDirectory(large)
        File.WriteAllBytes(Path.Combine(large, "BIG.IMG"), New Byte(999) {})
        Dim page = OpenPage("programmenu", large)
        Try
            page.ListaBin.Rows(0).Selected = True
            ' the range list offers the row's area (to &H61FF) and the file's length: the area is chosen; 1000 bytes do not
            ' fit its 512, the warning (228, No by default) is answered No
            FileChooser.Choose("Save", Path.Combine(large, "BIG.S19"))
            DialogDriver.WhenShown(Function(c) c.Name = "valori_discreti",
                                   Sub(c)
                                       Dim ranges = CType(c, DataGridView)
                                       ranges.ClearSelection()
                                       ranges.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(v) CStr(v.Value) = "0x61FF")).Selected = True
                                       CType(DialogDriver.AllControls(c.FindForm()).Single(Function(o) o.Name = "ok"), Button).PerformClick()
                                   End Sub)
            Dim warning As String = Nothing
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "No" AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                                   Sub(c)
                                       Dim box = c.FindForm()
                                       warning = DialogDriver.MessageText(box)
                                       CType(c, Button).PerformClick()
                                   End Sub)
            page.SalvaSRecord_B.PerformClick()
            ' message 228 with the area's and the data's sizes (in the language an earlier test may have left)
            Assert.Matches("^\D+ 512 \D+ 1000\D+$", warning)
            Assert.False(File.Exists(Path.Combine(large, "BIG.S19")))
        Finally
            ClosePage()
        End Try
    End Sub
End Class
