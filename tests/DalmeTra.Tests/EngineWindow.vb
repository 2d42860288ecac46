Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' A calibration window as the editor opens one from a file: the objects of descriptor T read from the device file
''' data/ENGINE.XML (IDLE_SPEED 500..1500 rpm, MAX_LOAD, a byte-sum checksum, the map FUEL_MAP), the table's 17 bytes, the window with its
''' tree of groups and objects (one window per table given), the program's database manager and a data folder of its own (given back by Close).
''' </summary>
Public Class EngineWindow
    Implements IDisposable

    Public ReadOnly Calibration As TalvaLor.Calibration
    ' The descriptor the windows' tables are read with (T, or the setup descriptor S).
    Public Shared Descriptor As String = "T"
    Public ReadOnly Data As String
    Public ReadOnly Device As New DataSet
    Private ReadOnly dataBefore As String

    Public Sub New(table As Byte(), ParamArray others As Byte()())
        Dim root = IO.Path.GetDirectoryName(GetType(EngineWindow).Assembly.Location)
        While Not IO.Directory.Exists(IO.Path.Combine(root, "install", "Templates"))
            root = IO.Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", IO.Path.Combine(root, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        comm.DevIDVAR("ENGINE") = New DeviceMapClass With {.LSBMSB = True}
        Dim deviceFile = IO.Path.Combine(root, "tests", "DalmeTra.Tests", "data", "ENGINE.XML")
        Device.ReadXml(deviceFile)
        ' The editor's four window slots; the ones without a table stay empty (not loaded).
        Dim tables = {table}.Concat(others).ToArray()
        App.State.ApplicationState.Calibrations = Enumerable.Range(0, 4).Select(Function(i) New TalvaLor.Calibration(i + 1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))).ToArray()
        Calibration = App.State.ApplicationState.Calibrations(0)
        ' English, as the editor runs with the installer's language 1033.
        App.State.ApplicationState.LanguageIndex = 1
        App.State.ApplicationState.LanguageCode = "L1"
        ' The editor's texts (the tree's object kinds, "Map" among them), as its start loads them.
        App.Data.StartupModule.SettingsDataSet = New DataSet
        GallaNor.EvneZa.CaricaFileMenu("DalmeTra", App.Data.StartupModule.SettingsDataSet)
        App.Data.StartupModule.ResourceDataSet = New DataSet
        GallaNor.EvneZa.CaricaFileMenu("ECTCommon", App.Data.StartupModule.ResourceDataSet)

        Data = IO.Path.Combine(IO.Path.GetTempPath(), "dalmetra" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(Data, "DEVICE", "ENGINE.DEV"))
        IO.File.Copy(deviceFile, IO.Path.Combine(Data, "DEVICE", "ENGINE.DEV", "ENGINE.XML"))
        dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(Data)
        App.Data.StartupModule.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo() With {.DisableSettingWriteProperty = True}
        App.Data.StartupModule.GpSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "DalmeTra")
        Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, App.Data.StartupModule.DeviceManagementHost, App.Data.StartupModule.DeviceManagement))
        ' The grids' content and the value editor, as the editor's start makes them.
        App.Data.StartupModule.ContentArray = New TalvaLor.ContenutoArray(4)
        App.Data.StartupModule.ActiveCalibrationModifier = New TalvaLor.CalibrationModifier(App.Data.StartupModule.DeviceManagement, Nothing, "DalmeTra", 2)
        App.State.ApplicationState.CalibrationEditors = New DalmeTra.CalibC(3) {}
        ' The compare button's three images (off, values, bytes).
        App.Data.StartupModule.CompareImages = New ImageList
        For i = 0 To 2
            App.Data.StartupModule.CompareImages.Images.Add(New Drawing.Bitmap(16, 16))
        Next
        App.State.ApplicationState.PixelColors = New Drawing.Color(4, 2, 2) {}
        For slot = 0 To tables.Length - 1
            Dim c = App.State.ApplicationState.Calibrations(slot)
            c.BasicCalibrationInfo.Devicename = "ENGINE"
            c.Notes = ""
            c.descriptorName = Descriptor
            c.memorySize = tables(slot).Length
            Assert.True(c.Leggi_descrittore_dtb(False, True, Nothing, "All", Device, Descriptor, slot, True))
            ' A table of the single values alone ends in zeros for the map.
            Dim bytes = tables(slot)
            ReDim Preserve bytes(Math.Max(bytes.Length, c.BasicCalibrationInfo.num_bytes_descrittore) - 1)
            c.Calibration_0based_Array = bytes
            c.BasicCalibrationInfo.num_bytes_tabella = bytes.Length
            App.State.ApplicationState.CalibrationEditors(slot) = New DalmeTra.CalibC(slot, Nothing)
            App.State.ApplicationState.CalibrationEditors(slot).ConfiguraBarra()
            c.JalvaNoObj = App.Data.StartupModule.DeviceXmlStore
            c.Device_della_calibrazione_fullPathDeviceName = IO.Path.Combine(Data, "DEVICE", "ENGINE.DEV", "ENGINE.XML")
            c.Device_selezionato_fullPathDeviceName = c.Device_della_calibrazione_fullPathDeviceName
            c.FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
            CalibrationTreeView.CalibrationTreeBuilder.RebuildGroupTree(slot)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
        DialogDriver.Disarm()
    End Sub
End Class
