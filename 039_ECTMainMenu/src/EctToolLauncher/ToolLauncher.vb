' Launches the external tool executables from the main menu and keeps a table of per-tool enabled
' flags in step with the menu items. Each Start routine stops MainMenuForm.MainTimer and disables
' the tool's menu entry through SetToolEnabled. It then starts the executable from the
' installation Bin folder if the file exists, and only on a successful launch records a tick count
' and sets a one-instance flag on MainMenuStartup, before turning the timer back on.
' SetToolEnabled and RefreshToolEnabled gate most entries on HasDeviceRows, and both end in
' UpdateMenuState, which derives the profile, update and tools menu states from the flags and from
' IsAnyToolRunning.
Option Compare Text

Namespace EctToolLauncher
Friend Module ToolLauncher
    ''' <summary>
    ''' When True, forces the ZenteVex entry off in both SetToolEnabled and RefreshToolEnabled,
    ''' whatever state is requested or stored.
    ''' </summary>
    Public MemInterfaceDisabled As Boolean
    ''' <summary>
    ''' Declared with upper bound 20, so it holds 21 flags, indices 0 to 20; the code reads and
    ''' writes indices 2, 3, 4, 6, 7, 8, 9 and 10. All start False until EnableAllToolStates runs.
    ''' </summary>
    Private toolEnabledStates(20) As Boolean
    ''' <summary>
    ''' Changes only the flags; no menu item is touched until SetToolEnabled, RefreshToolEnabled or
    ''' UpdateMenuState runs.
    ''' </summary>
    Public Sub EnableAllToolStates()
        For f = 0 To UBound(toolEnabledStates)
            toolEnabledStates(f) = True
        Next
    End Sub
    ''' <summary>
    ''' vIndex must lie in 0 to 20, otherwise the array access throws IndexOutOfRangeException.
    ''' </summary>
    Public Function IsToolEnabled(ByVal vIndex As Integer) As Boolean
        Return toolEnabledStates(vIndex)
    End Function

    ''' <summary>
    ''' Unlike the other launchers there is no one-instance flag: it checks for an existing window
    ''' named ECU_Logger instead, and stores the launch result in IsStartupCheckDone. The menu entry
    ''' is disabled even when the logger is not installed.
    ''' </summary>
    Public Sub StartEcuLogger()
        MainMenuForm.MainTimer.Enabled = False
        SetToolEnabled("ECU_Logger", False)
        If EcuMainMenuApp.MainMenuStartup.EcuLoggerInstalled Then
            Dim vProcessExists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECU_Logger")
            If Not vProcessExists Then
                EcuMainMenuApp.MainMenuStartup.IsStartupCheckDone = GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(EcuMainMenuApp.MainMenuStartup.EcuLoggerPath, "")
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartDeviceEditor(ByVal vCommandLineArguments As String)
        ' The guard flag is set only after a successful launch, so a missing executable or failed
        ' start leaves the entry disabled but allows another attempt. MaximumVoltage receives the
        ' tick count of that launch.
        If EcuMainMenuApp.MainMenuStartup.IsMaximumVoltageActive Then Exit Sub 'Let only one instance run
        MainMenuForm.MainTimer.Enabled = False
        SetToolEnabled("IxdeLio", False)
        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\IxdeLio.exe") Then
            ' OnlineArgument and the caller's text are joined with no separator, so the caller
            ' must supply any leading space, e.g. " /X" rather than "/X".
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\IxdeLio.exe", EcuMainMenuApp.MainMenuStartup.OnlineArgument & vCommandLineArguments) Then
                EcuMainMenuApp.MainMenuStartup.MaximumVoltage = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsMaximumVoltageActive = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartDisplays(ByVal vCommandLineArguments As String)
        ' Same pattern as StartDeviceEditor, with IsDataLoggingEnabled as the guard and GainValue
        ' holding the launch tick.
        If EcuMainMenuApp.MainMenuStartup.IsDataLoggingEnabled Then Exit Sub 'Let only one instance run
        MainMenuForm.MainTimer.Enabled = False
        SetToolEnabled("MelriZa", False)
        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\MelriZa.exe") Then
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\MelriZa.exe", EcuMainMenuApp.MainMenuStartup.OnlineArgument & vCommandLineArguments) Then
                EcuMainMenuApp.MainMenuStartup.GainValue = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsDataLoggingEnabled = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartCalibrationEditor(ByVal vCommandLineArguments As String)
        ' Same pattern, guarded by IsAutoSaveEnabled with the tick in OffsetValue.
        If EcuMainMenuApp.MainMenuStartup.IsAutoSaveEnabled Then Exit Sub 'Let only one instance run
        MainMenuForm.MainTimer.Enabled = False

        SetToolEnabled("DalmeTra", False)
        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\DalmeTra.exe") Then
            ' " /LINE" is placed between OnlineArgument and the caller's arguments;
            ' StartMemInterface and StartAsap3 build their command lines the same way.
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\DalmeTra.exe", EcuMainMenuApp.MainMenuStartup.OnlineArgument & " /LINE" & vCommandLineArguments) Then
                EcuMainMenuApp.MainMenuStartup.OffsetValue = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsAutoSaveEnabled = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartMemInterface(ByVal vCommandLineArguments As String)
        ' Guarded by IsMinimumVoltageActive with the launch tick in MinimumVoltage.
        If EcuMainMenuApp.MainMenuStartup.IsMinimumVoltageActive Then Exit Sub 'Let only one instance run
        MainMenuForm.MainTimer.Enabled = False

        SetToolEnabled("ZenteVex", False)
        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\ZenteVex.exe") Then
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\ZenteVex.exe", EcuMainMenuApp.MainMenuStartup.OnlineArgument & " /LINE" & vCommandLineArguments) Then
                EcuMainMenuApp.MainMenuStartup.MinimumVoltage = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsMinimumVoltageActive = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartAsap3(ByVal vCommandLineArguments As String)
        ' Guarded by IsCalibrationLocked with the launch tick in ThresholdValue.
        If EcuMainMenuApp.MainMenuStartup.IsCalibrationLocked Then Exit Sub 'Let only one instance run
        MainMenuForm.MainTimer.Enabled = False

        SetToolEnabled("ECTASAP3", False)

        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\ECTASAP3.exe") Then
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\ECTASAP3.exe", EcuMainMenuApp.MainMenuStartup.OnlineArgument & " /LINE" & vCommandLineArguments) Then
                EcuMainMenuApp.MainMenuStartup.ThresholdValue = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsCalibrationLocked = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartChartingTool()
        ' Takes no arguments; guarded by IsDeviceConnected with the launch tick in SamplingRate.
        If EcuMainMenuApp.MainMenuStartup.IsDeviceConnected Then Exit Sub
        MainMenuForm.MainTimer.Enabled = False

        ' SetToolEnabled forces the ECTChartingTool entry to True, so this call leaves the menu
        ' item enabled rather than disabling it.
        SetToolEnabled("ECTChartingTool", False)
        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\ECTChartingTool.exe") Then
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\ECTChartingTool.exe", "") Then
                EcuMainMenuApp.MainMenuStartup.SamplingRate = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsDeviceConnected = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    Public Sub StartOscilloscope()
        ' Guarded by IsProgrammerBusy with the launch tick in ProgrammerBusyTick; no arguments are
        ' passed.
        If EcuMainMenuApp.MainMenuStartup.IsProgrammerBusy Then Exit Sub
        MainMenuForm.MainTimer.Enabled = False

        SetToolEnabled("EvteLio", False)
        If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\EvteLio.exe") Then
            If GallaNor.ProcessAndWindowModule.ExecProcessAndLetGo(LandaVik.Folders.GET_Directory_Installation_ECT("Bin") & "\EvteLio.exe", "") Then
                EcuMainMenuApp.MainMenuStartup.ProgrammerBusyTick = My.Computer.Clock.TickCount
                EcuMainMenuApp.MainMenuStartup.IsProgrammerBusy = True
            End If
        End If
        MainMenuForm.MainTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' True only when the Devices table exists and holds at least one row. Any exception raised
    ''' while reaching the table is logged and yields False, so callers treat it as no profile
    ''' loaded.
    ''' </summary>
    Public Function HasDeviceRows() As Boolean
        Try
            If EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.deviceListDataSet.Tables("Devices") IsNot Nothing Then
                Return EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.deviceListDataSet.Tables("Devices").Rows.Count > 0
            Else
                Return False
            End If
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' For most tools the requested state is ANDed with HasDeviceRows; IxdeLio takes the request as
    ''' given and ECTChartingTool is always set True. Example: SetToolEnabled("MelriZa", True) with
    ''' an empty Devices table gives False, so toolEnabledStates(3) and displayT become disabled.
    ''' </summary>
    Public Sub SetToolEnabled(ByVal vExe As String, ByVal vEnabled As Boolean)
        Dim vProfileIsLoaded As Boolean = HasDeviceRows()
        ' Option Compare Text makes these Case labels match regardless of letter case, so
        ' "melriza" selects the same branch as "MelriZa". An unknown name changes no entry
        ' but still refreshes the menu state.
        Select Case vExe
            Case "ECU_Logger"
                vEnabled = vEnabled And vProfileIsLoaded
                toolEnabledStates(7) = vEnabled
                MainMenuForm.ECU_LoggerT.Enabled = vEnabled
            Case "MelriZa"
                vEnabled = vEnabled And vProfileIsLoaded
                toolEnabledStates(3) = vEnabled
                MainMenuForm.displayT.Enabled = vEnabled
            Case "DalmeTra"
                vEnabled = vEnabled And vProfileIsLoaded
                toolEnabledStates(2) = vEnabled
                MainMenuForm.mapeditorT.Enabled = vEnabled
            Case "ECTASAP3"
                vEnabled = vEnabled And vProfileIsLoaded
                toolEnabledStates(9) = vEnabled
                MainMenuForm.ASAP3T.Enabled = vEnabled
            Case "EvteLio"
                vEnabled = vEnabled And vProfileIsLoaded
                toolEnabledStates(10) = vEnabled
                MainMenuForm.EvteLioT.Enabled = vEnabled
            Case "ZenteVex"
                vEnabled = vEnabled And vProfileIsLoaded And Not MemInterfaceDisabled
                toolEnabledStates(6) = vEnabled
                MainMenuForm.meminterfaceT.Enabled = vEnabled
            Case "IxdeLio"
                toolEnabledStates(4) = vEnabled
                MainMenuForm.deviceT.Enabled = vEnabled
            Case "ECTChartingTool"
                vEnabled = True
                toolEnabledStates(8) = vEnabled
                MainMenuForm.ECTChartingToolT.Enabled = vEnabled
            Case Else
        End Select
        UpdateMenuState()
    End Sub
    ''' <summary>
    ''' Can only keep or lower a flag, since the stored value is ANDed with the current profile
    ''' state; turning an entry back on needs SetToolEnabled or EnableAllToolStates. Only five tools
    ''' are handled, and any other name just refreshes the menu state.
    ''' </summary>
    Public Sub RefreshToolEnabled(ByVal vExe As String)
        Dim vProfileIsLoaded As Boolean = HasDeviceRows()
        Dim vEnabled As Boolean
        Select Case vExe
            Case "MelriZa"
                vEnabled = toolEnabledStates(3) And vProfileIsLoaded
                toolEnabledStates(3) = vEnabled
                MainMenuForm.displayT.Enabled = vEnabled
            Case "DalmeTra"
                vEnabled = toolEnabledStates(2) And vProfileIsLoaded
                toolEnabledStates(2) = vEnabled
                MainMenuForm.mapeditorT.Enabled = vEnabled
            Case "ECTASAP3"
                vEnabled = toolEnabledStates(9) And vProfileIsLoaded
                toolEnabledStates(9) = vEnabled
                MainMenuForm.ASAP3T.Enabled = vEnabled
            Case "ZenteVex"
                vEnabled = toolEnabledStates(6) And vProfileIsLoaded And Not MemInterfaceDisabled
                toolEnabledStates(6) = vEnabled
                MainMenuForm.meminterfaceT.Enabled = vEnabled
            Case "EvteLio"
                vEnabled = toolEnabledStates(10) And vProfileIsLoaded
                toolEnabledStates(10) = vEnabled
                MainMenuForm.EvteLioT.Enabled = vEnabled
            Case Else
        End Select
        UpdateMenuState()
    End Sub
    ''' <summary>
    ''' Indices 3, 2, 9 and 6 are the MelriZa, DalmeTra, ECTASAP3 and ZenteVex entries; all four
    ''' must be enabled.
    ''' </summary>
    Public Function AreCoreManagersEnabled() As Boolean
        Return toolEnabledStates(3) And toolEnabledStates(2) And toolEnabledStates(9) And toolEnabledStates(6)
    End Function
    Public Sub UpdateMenuState()
        ' Enabled when all four core entries are on, or when the IxdeLio entry is on and there are
        ' no device rows. Example: with an empty Devices table the core entries are forced off,
        ' yet profilefunctions stays enabled if deviceT was enabled.
        MainMenuForm.profilefunctions.Enabled = AreCoreManagersEnabled() Or (toolEnabledStates(4) And Not HasDeviceRows())
        Dim vAlreadyInstanceRunning As Boolean = IsAnyToolRunning()
        ' Checking for updates needs both that no tool is running and that no profile import is
        ' pending.
        MainMenuForm.CheckForUpdates.Enabled = (Not vAlreadyInstanceRunning) And (Not EcuMainMenuApp.MainMenuStartup.IsProfileImportPending)
        MainMenuForm.ToolsT.Enabled = Not vAlreadyInstanceRunning
        ' The width is 400 when a tool is running or a power check is pending, and 5000 otherwise.
        If vAlreadyInstanceRunning Or EcuMainMenuApp.MainMenuStartup.IsPowerCheckPending Then
            EcuMainMenuApp.MainMenuStartup.MinimumMenuWidth = 400
        Else
            EcuMainMenuApp.MainMenuStartup.MinimumMenuWidth = 5000
        End If
    End Sub
    Public Function IsAnyToolRunning() As Boolean
        ' Or does not short-circuit, so all seven lookups run every call: five by window name and
        ' two by process name.
        Return GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DEVICELIST_MSG_MANAGER") _
           Or GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DISPLAY_MSG_MANAGER") _
           Or GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_CALIBRATION_MSG_MANAGER") _
           Or GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_PROGRAMMER_MSG_MANAGER") _
           Or GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_ASAP3_MSG_MANAGER") _
           Or GallaNor.ProcessAndWindowModule.ProcessDefinedByProcessNameExists(LandaVik.LorneNex.EctChartingTool_processname) _
           Or GallaNor.ProcessAndWindowModule.ProcessDefinedByProcessNameExists(LandaVik.LorneNex.EvteLio_processname)
    End Function
    Public Sub LoadLanguageSetting()
        Try
            ' If the registry read throws, the index falls back to 0.
            EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex = LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Default Language", 0)
        Catch ex As Exception
            EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex = 0
        End Try

        Dim vInstallerLanguage As String = LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Installer Language 1", "0")
        ' A positive installer value overrides the stored default once. 1040 maps to index 0 and
        ' any other positive value to 1. The installer value is then reset to "0" and the chosen
        ' index is saved as Default Language. A non-numeric value gives Val 0 and is ignored.
        If Val(vInstallerLanguage) > 0 Then
            If Val(vInstallerLanguage) = 1040 Then
                EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex = 0
            Else
                EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex = 1
            End If
            LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("Installer Language 1", "0")
            LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("Default Language", EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex)

        End If
        ' Str puts a leading space before non-negative numbers and Trim removes it, so index 1
        ' gives "L1".
        EcuMainMenuApp.MainMenuStartup.LanguageCode = "L" & Trim(Str(EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex))
        ' Only indices 0 and 1 update the checkmarks; any other value leaves both menu items as
        ' they were.
        Select Case EcuMainMenuApp.MainMenuStartup.HelpLanguageIndex
            Case 0
                MainMenuForm.Language_0_t.Checked = True
                MainMenuForm.Language_1_T.Checked = False
            Case 1
                MainMenuForm.Language_0_t.Checked = False
                MainMenuForm.Language_1_T.Checked = True
        End Select
    End Sub

End Module

End Namespace
