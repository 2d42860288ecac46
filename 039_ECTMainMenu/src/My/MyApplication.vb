' Prepares the main menu at startup. The process ends at once if the service check or the
' database-server search fails. The disclaimer is shown unless the registry records acceptance for
' this exact version. Shared fields on MainMenuStartup are then filled in dependency order:
' settings, server nodes, remoting, database service, 32-bit agent, then scanner and calibration
' tool. Recognized command-line switches are recorded, and startup is marked initialized before
' the startup sequence runs.
Option Compare Text

Imports System.IO

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' End stops the process immediately, so no later step runs when the check fails.
            If Not LandaVik.System.CheckECTDbServiceMain("ECT", Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin")) Then End
            ' Only major version 6 and above get the DPI-awareness call.
            If Not (Environment.OSVersion.Version.Major < 6) Then TorriRix.Dpi.SetProcessDPIAware()
            Dim disclaimerValue As String = ""
            Dim version As String = ""
            Dim s As Boolean
            ' A failed read leaves version empty, which never equals a real version string, so the
            ' disclaimer flag is reset below.
            Try
                version = CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Version", ""))
            Catch ex As Exception
            End Try
            ' A changed or missing stored version clears acceptance, so the disclaimer shows again
            ' after an upgrade; Option Compare Text makes this comparison ignore case.
            If version <> My.Application.Info.Version.ToString() Then LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("Disclaimer", 0)
            Try
                disclaimerValue = CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Disclaimer", 0))
            Catch ex As Exception
            End Try
            ' Any value other than "1", including one left by a failed read, shows the dialog
            ' modally before startup continues.
            If disclaimerValue <> "1" Then My.Forms.Disclaimer.ShowDialog()
            EcuMainMenuApp.MainMenuStartup.AboutDialog = New IxneLor.AboutBox(My.Application.Info)
            My.Settings.Upgrade()
            EcuMainMenuApp.MainMenuStartup.GeneralSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)
            EcuMainMenuApp.MainMenuStartup.LastWorkspaceName = My.Application.Info.DirectoryPath
            ' Contains matches whole arguments case-sensitively, so only an exact /DEBUGFILE
            ' affects this, unlike the upper-casing loop below.
            EcuMainMenuApp.MainMenuStartup.ServerNodes = VallaLin.ECTCommunicationModule.GetIps(e.CommandLine.Contains("/DEBUGFILE"))
            RemotingHost.RemotingServerHost.StartRemotingServer()
            EcuMainMenuApp.MainMenuStartup.ChartValueLauncher = New RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass()
            EcuMainMenuApp.MainMenuStartup.ChartValueLauncher.InitRemoting(EcuMainMenuApp.MainMenuStartup.ChartValueService)
            s = False
            ' Must come before the next line, which uses the device-management service.
            If Not ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, s, EcuMainMenuApp.MainMenuStartup.DeviceManagementLauncher, EcuMainMenuApp.MainMenuStartup.DeviceManagementService) Then End
            EcuMainMenuApp.MainMenuStartup.DeviceManagementService.ClearDatasetDictionary()
            GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(EcuMainMenuApp.MainMenuStartup.Agent32Launcher, EcuMainMenuApp.MainMenuStartup.Agent32Service)
            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore = New ECTDbClassLibrary.JalvaNo()
            EcuMainMenuApp.MainMenuStartup.DeviceScanner = New TalvaLor.ECTScanForDevice(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service)
            EcuMainMenuApp.MainMenuStartup.CalibrationTool = New TalvaLor.CalibrationModifier(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, ToolWindowManagement.ToolWindowController.GetMainMenuWindowName(), 2)
            EcuMainMenuApp.MainMenuStartup.FreezeRayName = ""
            ' Each argument is trimmed and upper-cased, so /la matches /LA. Recognized switches
            ' are appended with a leading space, for example /la then /crsc gives " /LA /CRSC".
            ' Unknown switches are ignored, and repeats are appended again.
            For Each arg As String In e.CommandLine
                Dim argument As String = Trim(arg.ToUpper())
                Select Case argument
                    Case "/CRSC"
                        EcuMainMenuApp.MainMenuStartup.FreezeRayName &= " /CRSC"
                    Case "/DEBUGFILE"
                        EcuMainMenuApp.MainMenuStartup.FreezeRayName &= " /DEBUGFILE"
                    Case "/LA"
                        EcuMainMenuApp.MainMenuStartup.FreezeRayName &= " /LA"
                    Case "/FIXEDAREA"
                        EcuMainMenuApp.MainMenuStartup.FreezeRayName &= " /FIXEDAREA"
                End Select
            Next
            EcuMainMenuApp.MainMenuStartup.IsMinimizeAllowed = True
            ' Set only after every shared object above exists, and just before the lines are
            ' listed and the startup sequence runs.
            EcuMainMenuApp.MainMenuStartup.IsInitialized = True
            VallaLin.ECTCommunicationModule.GetAvailableLinesList(EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.RecentFiles)
            CompleteStartup()
            EcuMainMenuApp.MainMenuStartup.RunStartupSequence()
        End Sub

        Private Sub CompleteStartup()
        End Sub

    End Class

End Namespace
