' Configures the Visual Basic application object and builds the shared state in Asap3MainModule
' before the main form opens. The constructor fixes the app-wide behaviour, and OnCreateMainForm
' picks Asap3MainForm as the main form. The Startup handler does its work only when the ECT
' database service check passes. It then fills Asap3MainModule in a set order: settings, server
' nodes, the database server and the remote agent come first, then the scanner and calibration
' objects that use them, then the command-line flags, and InitializeMainForm runs last.
Namespace My

    Partial Friend Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' The process ends when the main form closes, even if other forms are still open.
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.Asap3MainForm
        End Sub

        Private Sub StartupApplication_Startup(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' All setup sits inside this check, so when it returns False none of the
            ' Asap3MainModule fields below are set.
            If LandaVik.System.CheckECTDbServiceMain("ECT", IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin")) Then
                ' The DPI-awareness call is made only on OS versions whose major number is 6 or
                ' higher.
                If Environment.OSVersion.Version.Major >= 6 Then
                    TorriRix.Dpi.SetProcessDPIAware()
                End If
                Asap3App.Asap3MainModule.AboutDialog = New IxneLor.AboutBox(My.Application.Info)
                ' Carries user settings over from an earlier install when this version has none yet;
                ' must run before settings are read.
                If Not Global.System.Configuration.ConfigurationManager.OpenExeConfiguration(Global.System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal).HasFile Then
                    My.Settings.Upgrade()
                End If
                Asap3App.Asap3MainModule.GeneralSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)
                ' Contains matches a whole argument exactly, without the Trim that the loop below
                ' applies.
                Asap3App.Asap3MainModule.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(e.CommandLine.Contains("/DEBUGFILE"))
                ' If the search fails, End stops the process at once and the rest of startup is
                ' skipped.
                If Not ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, Asap3App.Asap3MainModule.RemoteDeviceStarter, Asap3App.Asap3MainModule.RemoteDeviceManager) Then
                    End
                End If
                ' Runs before the scanner and calibration modifier because both take RemoteAgent
                ' as an argument.
                GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(Asap3App.Asap3MainModule.RemoteAgentStarter, Asap3App.Asap3MainModule.RemoteAgent)
                Asap3App.Asap3MainModule.DevicesXml = New ECTDbClassLibrary.JalvaNo()
                Asap3App.Asap3MainModule.DeviceScanner = New TalvaLor.ECTScanForDevice(Asap3App.Asap3MainModule.RemoteDeviceManager, Asap3App.Asap3MainModule.RemoteAgent)
                Asap3App.Asap3MainModule.CalibrationModifier = New TalvaLor.CalibrationModifier(Asap3App.Asap3MainModule.RemoteDeviceManager, Asap3App.Asap3MainModule.RemoteAgent, ConfigServices.WindowMessaging.GetAsap3ManagerName(), 2)
                Asap3App.Asap3MainModule.UserFolderPath = My.Application.Info.DirectoryPath
                ' Simulation is the default, and only a /LOADWORKSPACE argument turns it off and
                ' marks the device list as loaded.
                Asap3App.Asap3MainModule.IsSimulationMode = True
                For Each arg As String In e.CommandLine
                    ' Trimming lets an argument with surrounding spaces, such as " /LA", still
                    ' match.
                    Dim r As String = Trim(arg)
                    If r = "/LA" Then
                        App.Emulation.CalibrationLoader.IsLoggingEnabled = True
                    ElseIf r = "/LOADWORKSPACE" Then
                        Asap3App.Asap3MainModule.IsSimulationMode = False
                        Asap3App.Asap3MainModule.IsDeviceListLoaded = True
                    End If
                Next
                Asap3App.Asap3MainModule.ResumeAttempts = 1
                DialogHelpers.MessageDialog.Initialize()
                ' Called last, after every shared field above has been assigned.
                Asap3App.Asap3MainModule.InitializeMainForm()
            End If
        End Sub

    End Class

End Namespace
