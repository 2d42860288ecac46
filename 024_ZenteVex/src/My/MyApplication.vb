' Startup fills DeviceSetupModule's shared fields in an order the later steps depend on. The
' server nodes and both remoting pairs come first, because the scanner, the calibration modifier
' and the programming context are built from RemoteDevice and Remotable32Agent. StartApplication
' runs before the programming context is built, and UpdateMainFormState runs last. Shutdown
' releases things in reverse order: window messaging, the first node's communication, then the
' agent remoting and the device remoting.
Imports AppSession

Namespace My
    ''' <summary>
    ''' The memory interface's start: creates the session objects (communication nodes, database
    ''' manager, 32-bit agent, device list, scanner, programming engine, window messaging), reads
    ''' the command line the main menu passes (/ONLINE, /LINE, /LOADWORKSPACE, /DEBUGFILE), runs
    ''' StartApplication and UpdateMainFormState; frmMDI is the main form. At the end the remoting
    ''' objects are shut down.
    ''' </summary>
    Partial Friend Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        ''' <summary>
        ''' Stays Nothing if startup stops early, so shutdown disposes it through a null check.
        ''' </summary>
        Private _windowMessaging As ZenteVex.ClsWindowMessaging

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' The program ends when frmMDI closes, which is how the refresh timer's tick ends it.
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.frmMDI
        End Sub

        Private Sub ZenteVex_Startup(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim online As Boolean = False
            For Each arg As String In e.CommandLine
            ' Arguments are trimmed and upper-cased, so "/online" also matches; /DEBUGFILE is
            ' tested further down by an exact, case-sensitive match on the raw arguments instead.
            Select Case Trim(arg).ToUpper
                Case "/ONLINE"
                    online = True
                Case "/LOADWORKSPACE"
                    MainMenuMessaging.MainMenuMessenger.IsCancelRequested = True
            End Select
            Next

            DeviceSetupModule.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(e.CommandLine.Contains("/DEBUGFILE"))
            ' Without a database server the program ends here, before any other session object is
            ' created.
            If Not ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, DeviceSetupModule.RemoteDeviceStarter, DeviceSetupModule.RemoteDevice) Then
                End
            End If
            GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(DeviceSetupModule.Remotable32AgentStarter, DeviceSetupModule.Remotable32Agent)
            DeviceSetupModule.DevicesXml = New ECTDbClassLibrary.JalvaNo()
            DeviceSetupModule.ScanForDevice = New TalvaLor.ECTScanForDevice(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent)
            DeviceSetupModule.Modifier = New TalvaLor.CalibrationModifier(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, MainMenuMessaging.MainMenuMessenger.GetProgrammerWindowName(), 2)
            DeviceSetupModule.AboutForm = New IxneLor.AboutBox(My.Application.Info)
            VallaLin.ECTCommunicationModule.GetAvailableLinesList(DeviceSetupModule.Remotable32Agent, Constants.DeviceHelpers.ErrorMessages)
            ' A close request (WM_CLOSE, WM_ECTDN_CLOSE) starts this timer; its tick closes the program.
            AddHandler Constants.DeviceHelpers.RefreshTimer.Tick, Sub() My.Forms.frmMDI.Close()
            GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
            _windowMessaging = New ZenteVex.ClsWindowMessaging()

            DeviceSetupModule.StartApplication()
            ' Uses the first server node's communication object, so GetIps must have returned at
            ' least one node.
            Constants.DeviceHelpers.ProgrammingContext = New TalvaLor.Programming(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceSetupModule.DevicesXml, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent)
            ' The resume question comes only after the programming context exists.
            If online Then EcuInterfaceControl.MainFormHelper.AskResumeCommunication()
            DeviceSetupModule.UpdateMainFormState()
        End Sub

        Private Sub ZenteVex_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            _windowMessaging?.Dispose()
            ' Only the first node's communication is closed; ServerNodes is Nothing if startup
            ' never reached GetIps.
            If DeviceSetupModule.ServerNodes IsNot Nothing Then DeviceSetupModule.ServerNodes(0).CloseCommunicationWithTheNode()
            DeviceSetupModule.Remotable32AgentStarter?.EndRemoting()
            DeviceSetupModule.RemoteDeviceStarter?.EndRemoting()
        End Sub
    End Class
End Namespace
