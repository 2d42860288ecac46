' Tests of the ASAP3 server's settings dialog, its refused start, device selection, workspace
' save, formula scaling and language texts, each run against the environment the constructor
' builds. The constructor climbs from the test assembly's folder to the install folder and points
' the registry path there and the client IP at the loopback. It then makes a fresh data folder
' with a DEFAULT.USR profile and fills the shared fields of Asap3MainModule that the forms and
' loaders read. Those fields, the registry values and the environment variable are process-wide
' and stay set between tests; Dispose restores only the data folder setting. Values the dialog
' stores are read back through Setting from the DEFAULT profile's ASAP3 section.
Imports Asap3App
Imports Asap3ClassLibrary
Imports Microsoft.Win32

' The ASAP3 server's modules and forms as its start sets them up: the install folder, a data folder of
' its own with the default profile, the database manager (in process, as 006 hosts it), the
' communication client of the simulated interface, the language tables.
Public Class ServerTests
    Implements IDisposable

    ''' <summary>
    ''' Data folder setting in force before the test, captured before it is replaced so Dispose can
    ''' restore it.
    ''' </summary>
    Private ReadOnly dataBefore As String
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder under the temp
    ''' path: "asap3" followed by 32 hex digits, which puts lower-case letters in every path below
    ''' it.
    ''' </summary>
    Private ReadOnly data As String = Path.Combine(Path.GetTempPath(), "asap3" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Starts at the folder of the test assembly and moves up one level per pass until a folder
        ' containing install/Templates is found.
        Dim dir = Path.GetDirectoryName(GetType(ServerTests).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            ' TrimEnd drops a trailing slash first; otherwise GetDirectoryName would only strip
            ' that slash and the loop would stay on the same folder.
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        ' Install path and server IP are taken from the registry by the libraries, so both are set
        ' before any of them starts: the install folder found above and the local machine.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        ' Profile folder of the user "DEFAULT" that UserName and Setting name below.
        Directory.CreateDirectory(Path.Combine(data, "USER", "DEFAULT.USR"))
        ' Relative symbolic link in the data folder, so the profile folder is found as both "USER"
        ' and "User" on a case-sensitive file system.
        Process.Start("ln", $"-s USER {data}/User").WaitForExit()
        ' The data folder is a machine-wide setting: it is put back at the end.
        dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(data)
        ' The settings object below is built from Environment.SpecialFolder.ApplicationData, which
        ' on Unix follows XDG_CONFIG_HOME, so its files land inside this test's data folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(data, "config"))
        ' Finds a database server or starts one in process, filling RemoteDeviceStarter and
        ' RemoteDeviceManager by reference; Setting and the device loading depend on
        ' RemoteDeviceManager.
        Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, Asap3MainModule.RemoteDeviceStarter, Asap3MainModule.RemoteDeviceManager))
        Asap3MainModule.DevicesXml = New ECTDbClassLibrary.JalvaNo()
        Asap3MainModule.GeneralSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ECTASAP3")
        Asap3MainModule.UserName = "DEFAULT"
        Asap3MainModule.LanguageCode = "L1"
        Asap3MainModule.MenuDataSet = New DataSet
        Asap3MainModule.CommonMenuDataSet = New DataSet
        ' Menu and language tables; the list-window test reads its title from MenuDataSet in the
        ' language set just above.
        GallaNor.EvneZa.CaricaFileMenu("ECTAsap3", Asap3MainModule.MenuDataSet)
        GallaNor.EvneZa.CaricaFileMenu("ECTCommon", Asap3MainModule.CommonMenuDataSet)
        ' The tests take the communication object of the first node from this list.
        Asap3MainModule.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(False)
        ' Gives the WM_ECTDN_ messages their values before the workspace test sends
        ' WM_ECTDN_SAVE_WORKSPACE.
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the data folder is put back; the registry values and XDG_CONFIG_HOME keep the
        ' test's values.
        LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
    End Sub

    ''' <summary>
    ''' One named value of the ASAP3 section of the DEFAULT profile, read through the device list
    ''' object and the database manager; values come back as strings such as "1".
    ''' </summary>
    Private Function Setting(name As String) As String
        Return Asap3MainModule.DevicesXml.Carica_SingoloSettaggio(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.DeviceAlterMode, "DEFAULT", "ASAP3", name)
    End Function

    <Fact>
    Public Sub SettingsDialogStoresTheTransportAndPortInTheProfile()
        ' Port in force before the dialog opens; the first dialog replaces it with 22333.
        Asap3MainModule.TcpPort = 22222
        Using dialog As New Asap3.FrmSetCom
            dialog.Show()
            dialog.tcptypeAsap.Checked = True
            dialog.TCPPORTASAP.Text = "22333"
            dialog.CalibrationEnabled.Checked = False
            ' Stores the dialog's state: Type "1" for TCP, the port, and "0" for the cleared
            ' calibration box.
            dialog.Gestione_frmSetCom_EXIT()
        End Using
        Assert.Equal("1", Setting("Type"))
        Assert.Equal("22333", Setting("Port"))
        Assert.Equal("0", Setting("CalibrationEnabled"))
        Assert.Equal(Asap3Shared.Transport.TCP_IP, Asap3Shared.ASAP3CommunicationMode)

        ' A port outside 1024-49151 falls back to 22222; the serial port is the other transport.
        Using dialog As New Asap3.FrmSetCom
            dialog.Show()
            dialog.serialcomtypeAsap.Checked = True
            ' 80 is below 1024, so the stored port is 22222, not 80.
            dialog.TCPPORTASAP.Text = "80"
            dialog.Gestione_frmSetCom_EXIT()
        End Using
        ' Type "0" goes with the serial transport.
        Assert.Equal("0", Setting("Type"))
        Assert.Equal("22222", Setting("Port"))
        Assert.Equal(Asap3Shared.Transport.RS232, Asap3Shared.ASAP3CommunicationMode)
    End Sub

    <Fact>
    Public Sub StartIsRefusedWhileTheInterfaceGrantsNoAsap3()
        ' Communication object of the first server node, opened for this test and released in the
        ' Finally block.
        Dim comm = Asap3MainModule.ServerNodes(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("ECTASAP3.Tests"))
        Asap3MainModule.IsServerConnected = True
        ' A port of this test's own, so the probe at the end finds nothing else listening there.
        Asap3MainModule.TcpPort = 22444
        Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.TCP_IP
        Dim told = False
        Try
            ' StartServer shows a message with an OK button; the driver presses it when it
            ' appears, so the call returns, and told proves the message was shown.
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "OK", Sub(c)
                                                                                         told = True
                                                                                         CType(c, Button).PerformClick()
                                                                                     End Sub)
            Using owner As New Form
                App.Emulation.CalibrationLoader.StartServer(owner, "ASAPECU", "ASAP3 ECU")
            End Using
            Assert.True(told)
            ' After the refusal the loader is idle, authorization is not granted and no listener
            ' was opened: the connection to the port throws.
            Assert.False(App.Emulation.CalibrationLoader.IsBusy)
            Assert.False(AuthorizationChecks.AuthorizationReader.IsAuthorized)
            Dim probe As New Net.Sockets.TcpClient
            Assert.ThrowsAny(Of Net.Sockets.SocketException)(Sub() probe.Connect(Net.IPAddress.Loopback, Asap3MainModule.TcpPort))
        Finally
            ' Restored even when an assertion fails, so later tests do not see a connected server
            ' or an open client.
            Asap3MainModule.IsServerConnected = False
            comm.LiberaClientEChiudiServer()
        End Try
    End Sub

    <Fact>
    Public Sub DeviceOfADataFolderWithLowerCaseLettersIsSelectedAndRead()
        ' A device as the device list names it (upper case), in this test's data folder (lower-case letters).
        Dim device As New DataSet("ENGINE")
        ' The TabCan description is the second argument SelectDevice gets below.
        device.Tables.Add("TabCan").Columns.Add("Descrizione")
        device.Tables("TabCan").Rows.Add("Engine ECU")
        With device.Tables.Add("CAN_Id")
            For Each c In {"ToEcu_App_CAN_Id", "App_CAN_Id", "ToEcu_Kernel_CAN_Id", "Kernel_CAN_Id"}
                .Columns.Add(c)
            Next
            .Rows.Add("0x7e0", "0x7e8", "0x7a0", "0x7a8")
        End With
        ' No channel of it is named for ASAP3.
        device.Tables.Add("Channels").Columns.Add("ASAPName")
        Dim changed As Boolean
        ' Completes the dataset's structure before it is written; the changed flag is not used.
        ECTDbClassLibrary.ZenbeDor.VerificaMemoryMap(device, changed)
        ' The device file lies under the test's data folder, whose name has lower-case letters,
        ' while the device is named in upper case.
        Dim deviceFile = Path.Combine(data, "DEVICE", "ENGINE.DEV", "ENGINE.XML")
        Directory.CreateDirectory(Path.GetDirectoryName(deviceFile))
        Dim locked, encrypted, protectedDb As Boolean
        Assert.True(Asap3MainModule.RemoteDeviceManager.Remotable_Write_DATABASE_MACRO(deviceFile, LandaVik.LorneNex.DatabaseTypeEnum.Device, device, "ENGINE", False, False, False, "", locked, encrypted, protectedDb))

        ' The port table the main form's start lays out.
        GetType(Asap3MainModule).GetField("portEntries", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, New Asap3MainModule.PortEntry(0) {})
        ' SelectDevice relies on the port table set by reflection just above to one entry, as the
        ' main form's start would lay it out.
        App.Emulation.CalibrationLoader.SelectDevice("ENGINE", "Engine ECU")
        Assert.True(File.Exists(App.Emulation.CalibrationLoader.CurrentDevice.FullPathDeviceFileName))
        Using owner As New Form
            ' Loading reads the device definition; its effect is checked through the DevIDVAR key
            ' of the first node's communication object.
            App.Emulation.CalibrationLoader.LoadSelectedDevice(owner, False)
        End Using
        ' The device's definition was read: its entry in the communication object is made from it.
        Assert.True(Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey("ENGINE"))
    End Sub

    <Fact>
    Public Sub SaveWorkspaceRequestWritesTheServersPartForTheMainMenu()
        ' The file the save writes into the workspace folder of the data folder.
        Dim export = Path.Combine(LandaVik.Folders.GetWorkspaceDirectory(""), "~Export_Asap3")
        Dim handler As New Asap3.ClsWindowMessaging
        Try
            ' WndProc is protected, so it is reached through reflection with a save-workspace
            ' message carrying zero in wParam and lParam; reading Handle creates the window
            ' handle.
            Dim save = Sub() GetType(Asap3.ClsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(handler, {Message.Create(handler.Handle, LandaVik.LorneNex.WM_ECTDN_SAVE_WORKSPACE, IntPtr.Zero, IntPtr.Zero)})
            ' Before the window is up nothing is saved.
            WorkspaceServices.WorkspaceStore.TickingEnabled = False
            save()
            Assert.False(File.Exists(export))
            ' With ticking enabled the same message does write the file.
            WorkspaceServices.WorkspaceStore.TickingEnabled = True
            save()
            Dim saved As New DataSet
            saved.ReadXml(export)
            ' The Tools row identifies the server's part of the workspace.
            Assert.Equal("Asap3", saved.Tables("Tools").Rows(0)("ID"))
            ' No device is being served: none is restored with the workspace.
            Assert.True(saved.Tables("Asap3Contents") Is Nothing OrElse saved.Tables("Asap3Contents").Rows.Count = 0)
        Finally
            ' Releases the message window even when an assertion fails.
            handler.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub LimitFormulaTakesANegativeFractionalVariable()
        ' GAIN is -1.5, so LIMIT, of {GAIN} * #B, runs from -1.5 * 255 to 0 over its 255 raw steps.
        App.Emulation.CalibrationLoader.CurrentDevice = New Asap3Device("", "ECU", Nothing)
        ' Calibration bytes of calibration 0 that the formula variable is read from.
        App.Emulation.CalibrationLoader.CurrentDevice.Calibration(0) = New Asap3Calibration With {.e4Data = {&HFD, 0}}
        ' Builds the calibration objects for descriptor "T" of calibration 0, with their scalings.
        Assert.True(App.Emulation.CalibrationLoader.LoadCalibrationObjects(Nothing, "ECU", FormulaDescriptor.Device(), "T", 0))
        Dim limit = App.Emulation.CalibrationLoader.CurrentDevice.Calibration(0).OGGETTI_ARRAY(2).riga(2).Scaling
        ' Raw 0 gives -1.5 × 255 = -382.5 and raw 255 gives 0, so the range climbs from the
        ' negative end as raw values rise.
        Assert.Equal({-382.5, 0.0}, {limit.BintoingDouble_X(0, 1, False), limit.BintoingDouble_X(255, 1, False)})
    End Sub

    ''' <summary>The list window's title row, which Carico_lingua_form reads as the device and descriptor lists load, is in the server's file.</summary>
    <Fact>
    Public Sub ListWindowTakesItsTitleFromTheServersFile()
        Using list As New IxneLor.FrmListaStringhePlain
            ' Applies the language-L1 texts of MenuDataSet for the form key
            ' "frmListaStringhePlain" to the list window, including its title.
            IxneLor.FormAndControlModule.Carico_lingua_form(Asap3MainModule.MenuDataSet, Asap3MainModule.LanguageCode, list, "frmListaStringhePlain", False)
            Assert.Equal("Selection", list.Text)
        End Using
    End Sub
End Class
