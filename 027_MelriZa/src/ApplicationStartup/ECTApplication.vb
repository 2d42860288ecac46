Imports App.Devices
Imports AppState
Imports CalibrationNotifications
Imports StreamCopy

' The program's application object (My.Application): the application framework runs it.
Namespace My
Partial Friend Class MyApplication
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    <DebuggerStepThrough()>
    Public Sub New()
        MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        ' A second launch raises StartupNextInstance in the running instance, so its switches
        ' never reach this handler.
        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        ' Settings are written back at exit. The Upgrade call below first carries over values
        ' saved by a previous version.
        Me.SaveMySettingsOnExit = True
        ' The application ends when frmMDI closes, even if other forms are still open.
        Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    <DebuggerStepThrough()>
    Protected Overrides Sub OnCreateMainForm()
        Me.MainForm = My.Forms.frmMDI
    End Sub

    ''' <summary>
    ''' Application startup
    ''' </summary>
    ''' <param name="b"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ECTApplication_Startup(ByVal B As Object, ByVal E As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles MyBase.Startup
        ''' <summary>
        ''' Check Database Installation
        ''' </summary>
        ''' <remarks></remarks>
        If Not LandaVik.System.CheckECTDbServiceMain("ECT", IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin")) Then
            ' Returning here skips every step below. E.Cancel is not set, so the main form is
            ' still created.
            Exit Sub

        End If

        ''' <summary>
        ''' Get Info
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.AboutDialog = New IxneLor.AboutBox(My.Application.Info)

        ''' <summary>
        ''' Upgrade Settings
        ''' </summary>
        ''' <remarks></remarks>
        My.Settings.Upgrade()

        ''' <summary>
        ''' Set Settings Folder
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.AppSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)

        ''' <summary>
        ''' Extract IP Address
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(E.CommandLine.Contains("/DEBUGFILE"))

        ''' <summary>
        ''' Check/Inizialize Database
        ''' </summary>
        ''' <remarks></remarks>
        If Not ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, MdiController.RemoteDeviceStarter, MdiController.RemoteDeviceManager) Then
            End

        End If

        ' RemoteAgent is filled here and passed to the scanner, the calibration editor and the
        ' line list below, so this call must come before them.
        GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(MdiController.RemoteAgentStarter, MdiController.RemoteAgent)

        ''' <summary>
        ''' Inizializza classe gestione XML con Devices
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo

        ''' <summary>
        ''' Inizializza Classe Gestione Device
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.DeviceScanner = New TalvaLor.ECTScanForDevice(MdiController.RemoteDeviceManager, MdiController.RemoteAgent)

        ''' <summary>
        ''' Inizializza Classe Gestione Calibrazioni
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.CalibrationEditor = New TalvaLor.CalibrationModifier(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, WindowMessageNotifier.DisplayMessageManagerName(), 2)
        ' The device list the channel dialogs and the windows' devices are looked up in (read again
        ' when the main menu reports a change of it).
        MdiController.DeviceTable = MdiController.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, WindowMessageNotifier.DisplayMessageManagerName(), False, True, False)
        ' The alarm monitor (formula over live channels) the poll loop asks on every tick (its saved
        ' condition names channels of the devices in that list).
        MdiController.AlarmManager = New AlarmClass

        ' These defaults are set before the switches are read, so a switch can change them.
        DisplayState.ToolTipText = My.Application.Info.DirectoryPath
        DisplayState.IsLocalized = True
        ' The user's profile (the main menu's active one): USER\<name>.USR holds its settings and logs.
        AppUtilities.LastStatusText = AppUtilities.GetRegistryValue(False, "UserName", "DEFAULT")
        ' and the options saved in it
        CalibrationOptions.ActiveTabTracker.ApplyOptions(True)

        For Each s In E.CommandLine
            ' Trim and ToUpper make these switches case-insensitive, so "/online" matches. Unknown
            ' switches are ignored. The /DEBUGFILE check above is an exact, case-sensitive match.
            Select Case Trim(s).ToUpper
                Case "/CRSC"
                    ''' <summary>
                    ''' Carica L'ambiente Per la modalita CRSC
                    ''' </summary>
                    ''' <remarks></remarks>
                    DisplayState.CRSC = True

                Case "/LG"
                    ''' <summary>
                    ''' Carica L'ambiente Per la modalita LG
                    ''' </summary>
                    ''' <remarks></remarks>
                    DisplayState.IsSaved = True

                Case "/ONLINE"
                    ''' <summary>
                    ''' Entra in modalita online
                    ''' </summary>
                    ''' <remarks></remarks>
                    DisplayState.PrintMode = DisplayState.ECT_OnlineMode.Online

                ' This switch overrides the IsLocalized default set before the loop, so that
                ' default must stay ahead of the loop.
                Case "/LOADWORKSPACE"
                    ''' <summary>
                    ''' Workspace Passato da linea di comando
                    ''' </summary>
                    ''' <remarks></remarks>
                    DisplayState.IsLocalized = False
                    DisplayState.ARGS_Workspace_File = True

                Case "/FIXEDAREA"
                    ''' <summary>
                    ''' Fixed File Area
                    ''' </summary>
                    ''' <remarks></remarks>
                    MdiController.IsTransferBusy = True

            End Select
        Next

        DisplayState.IsUpdating = True
        AppUtilities.LoggingEnabled = True

        VallaLin.ECTCommunicationModule.GetAvailableLinesList(MdiController.RemoteAgent, AppUtilities.RecentItems)

        ''' <summary>
        ''' Verificale le licenze
        ''' </summary>
        ''' <remarks></remarks>
        MdiController.VerifyLicense()

    End Sub
End Class
End Namespace
