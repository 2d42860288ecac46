' Runs at application startup: it checks for the database service and a database server and ends
' the process if either check fails, then builds the shared objects kept on StartupModule and sets
' default session flags. Command-line switches then change those flags and pick up to two existing
' .TABX files. Last, the available lines are listed and StartupModule.StartApplication takes over.
' Order matters: DeviceManagement and Remotable32Agent go through the server search and remoting
' setup before the scanner and modifier receive them.
Imports Microsoft.VisualBasic.ApplicationServices
Imports App.Data
Imports App.Messages
Imports CalibrationEditorCore
Imports CalibrationMessaging
Imports DeviceHelpers

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
            ' End stops the process at once, so nothing below runs when the service check fails
            ' for the installation's Bin folder.
            If Not LandaVik.System.CheckECTDbServiceMain("ECT", System.IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin")) Then End
            ' DPI awareness is requested only when the OS major version is 6 or higher.
            If Not (Environment.OSVersion.Version.Major < 6) Then TorriRix.Dpi.SetProcessDPIAware()
            GeneralUtilities.Initialize()
            ' This match is exact and case-sensitive, unlike the switches in the loop below, which
            ' are uppercased first.
            CalibrationSession.IsOperationTraceEnabled = My.Application.CommandLineArgs.Contains("/DEBUGFILE")
            StartupModule.AboutDialog = New IxneLor.AboutBox(My.Application.Info)
            My.Settings.Upgrade()
            StartupModule.GpSettings = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name)
            StartupModule.StartupMessage = My.Application.Info.DirectoryPath
            ' As with the service check, a failed server search ends the process before any
            ' remoting or device objects exist.
            If Not ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, StartupModule.DeviceManagementHost, StartupModule.DeviceManagement) Then End
            GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(StartupModule.Remotable32AgentHost, StartupModule.Remotable32Agent)
            StartupModule.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo()
            StartupModule.DeviceScanner = New TalvaLor.ECTScanForDevice(StartupModule.DeviceManagement, StartupModule.Remotable32Agent)
            StartupModule.ActiveCalibrationModifier = New TalvaLor.CalibrationModifier(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, CalibrationBridge.GetCalibrationWindowName(), 2)
            StartupModule.ChartValueGetSetHost = New RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass()
            ' The host must exist before InitRemoting can be called on it with the shared
            ' ChartValueGetSet.
            StartupModule.ChartValueGetSetHost.InitRemoting(StartupModule.ChartValueGetSet)
            StartupModule.SharedChartChannel = New GallaNor.ECTSharedChartingTooolChannelValueClass()
            ' These defaults are set before the argument loop so that /LINE and /LOADWORKSPACE can
            ' override them; /ONLINE sets CalibrationCounterThree and leaves IsOnline False.
            CalibrationSession.IsOnline = False
            CalibrationSession.IsLineItemVisible = False
            CalibrationBridge.CalibrationFlagTen = True
            Dim o As String
            Dim s As String = ""
            ' e.CommandLine holds only the arguments, not the executable path.
            For Each argument As String In e.CommandLine
                ' Arguments are trimmed and uppercased, so switches match in any case and file
                ' names are stored uppercase; a file path keeps its folders' case (below).
                o = Trim(argument.ToUpper())
                Select Case o
                    Case "/ONLINE"
                        CalibrationBridge.CalibrationCounterThree = 1
                    Case "/LINE"
                        CalibrationSession.IsLineItemVisible = True
                    Case "/LOADWORKSPACE"
                        CalibrationBridge.CalibrationFlagTen = False
                        CalibrationBridge.CalibrationFlagNine = True
                    Case Else
                        ' The first existing .TABX path becomes the startup file and the second
                        ' the secondary one; missing files and any later ones are ignored.
                        ' Folder names are case-sensitive on some systems: only the file name is uppercased.
                        If o.EndsWith(".TABX") Then o = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Trim(argument)), System.IO.Path.GetFileName(o))
                        If StartupModule.StartupFilePath = "" Then
                            If o.EndsWith(".TABX") Then
                                If System.IO.File.Exists(o) Then StartupModule.StartupFilePath = o
                            End If
                        ElseIf StartupModule.SecondaryStartupFile = "" Then
                            If o.EndsWith(".TABX") Then
                                If System.IO.File.Exists(o) Then StartupModule.SecondaryStartupFile = o
                            End If
                        End If
                End Select
                s = s & o & " "
            Next
            ' Set only after the loop, once the startup files and flags are known.
            DeviceUtilities.IsSettingsLoaded = True
            VallaLin.ECTCommunicationModule.GetAvailableLinesList(StartupModule.Remotable32Agent, DeviceUtilities.PendingDeviceNames)
            o = s
            ' Called last, when every shared object and startup path above has been set.
            StartupModule.StartApplication()
        End Sub

    End Class
End Namespace
