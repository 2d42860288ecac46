Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' A calibration window as the editor opens one from a file: the objects of descriptor T read from the device file
''' data/ENGINE.XML (IDLE_SPEED 500..1500 rpm, MAX_LOAD, a byte-sum checksum, the map FUEL_MAP), the table's 17 bytes, the window with its
''' tree of groups and objects, the program's database manager and a data folder of its own (given back by Close).
''' </summary>
Public Class EngineWindow
    Implements IDisposable

    Public ReadOnly Calibration As TalvaLor.Calibration
    Public ReadOnly Data As String
    Public ReadOnly Device As New DataSet
    Private ReadOnly dataBefore As String

    Public Sub New(table As Byte())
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
        Calibration = New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        Calibration.BasicCalibrationInfo.Devicename = "ENGINE"
        Calibration.Notes = ""
        Calibration.descriptorName = "T"
        Calibration.memorySize = table.Length
        App.State.ApplicationState.Calibrations = {Calibration}
        ' English, as the editor runs with the installer's language 1033.
        App.State.ApplicationState.LanguageIndex = 1
        App.State.ApplicationState.LanguageCode = "L1"
        ' The editor's texts (the tree's object kinds, "Map" among them), as its start loads them.
        App.Data.StartupModule.SettingsDataSet = New DataSet
        GallaNor.EvneZa.CaricaFileMenu("DalmeTra", App.Data.StartupModule.SettingsDataSet)
        Assert.True(Calibration.Leggi_descrittore_dtb(False, True, Nothing, "All", Device, "T", 0, True))
        ' A table of the single values alone ends in zeros for the map.
        ReDim Preserve table(Math.Max(table.Length, Calibration.BasicCalibrationInfo.num_bytes_descrittore) - 1)
        Calibration.Calibration_0based_Array = table
        Calibration.BasicCalibrationInfo.num_bytes_tabella = table.Length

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
        App.State.ApplicationState.CalibrationEditors = {New DalmeTra.CalibC(0, Nothing)}
        App.State.ApplicationState.CalibrationEditors(0).ConfiguraBarra()
        Calibration.JalvaNoObj = App.Data.StartupModule.DeviceXmlStore
        Calibration.Device_della_calibrazione_fullPathDeviceName = IO.Path.Combine(Data, "DEVICE", "ENGINE.DEV", "ENGINE.XML")
        App.State.ApplicationState.PixelColors = New Drawing.Color(4, 2, 2) {}
        CalibrationTreeView.CalibrationTreeBuilder.RebuildGroupTree(0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
    End Sub
End Class
