' Runs the application's three recording sessions (general, fixed-area and manual) and exports
' one-off snapshots of the current display values to a text file or an Excel workbook. Each
' session lives in module-level fields: a LogClass instance, an active flag and a modal FrmLog
' dialog. The toggle methods create or tear down a session, and RequestLogUpdate raises pending
' flags. ProcessLogUpdates consumes those flags on its next call by reprinting session headers,
' then lets every active session and every display's strip chart decide whether to record.
' BuildLogEntryIndex compiles which controls on which displays are recorded and in what order, and
' both instant exports walk that index. Status-bar text, icons and strip visibility are all
' recomputed from the same active flags.
Imports App.Devices
Imports AppState
Imports BitSequenceConversion
Imports ControlConfiguration
Imports Dialogs
Imports TalvaLor
Imports VallaLin
Imports MelriZa
Imports GallaNor
Imports LandaVik
Imports ZenmeRix
Imports StreamCopy


Namespace DisplayLogging
Module LogManager
    ''' <summary>
    ''' ANSI entry point of the Win32 shell call. SaveInstantLogText uses it with the "open" verb
    ''' and show command 1 to let the system open the exported file in its associated application.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' RequestLogUpdate raises these three pending flags and ProcessLogUpdates clears them. Each
    ''' flag is cleared even when its session is not active, so a request made while a log is
    ''' stopped is dropped rather than kept for later.
    ''' </summary>
    Public GeneralUpdatePending As Boolean = False
    Public ManualUpdatePending As Boolean = False
    Public FixedAreaUpdatePending As Boolean = False
    ''' <summary>
    ''' Declared with upper bound 5, so each of these arrays has six slots, indices 0 to 5.
    ''' </summary>
    Public LogParametersByDisplay(5) As LogClass.LogParameters
    Public LogSlotIndexes(5) As Integer

    ''' <summary>
    ''' Each array holds six list references that stay Nothing until InitializeLogRowBuffers creates
    ''' them. That call has to run before any code adds rows to them.
    ''' </summary>
    Public LogRowsBuffer(5) As List(Of String), LogRowsBackup(5) As List(Of String), LogRowsSpare(5) As List(Of String)
    ''' <summary>
    ''' When False, the manual-log main command stays hidden, because both visibility expressions
    ''' AND with this flag. UpdateLogStatusIcons also stops updating the FrameDelay item image on
    ''' non-fixed displays.
    ''' </summary>
    Public AutoLogIconsEnabled As Boolean = True
    'Variabile globale contenente la lista compilata delle variabili stampabili per scrivere i logs
    Public LogEntryIndex(,) As Integer
    ''' <summary>
    ''' Holds My.Computer.Clock.TickCount as taken after an export. Both instant exports return at
    ''' once when the current tick count still equals it, so a second request within the same tick
    ''' writes nothing.
    ''' </summary>
    Public LastExportTick As Long
    Public SpareCounter As Integer


    ''' <summary>
    ''' Flipped by ToggleLogBlink and forced to False by ClearLogBlink. Both then call
    ''' UpdateLoadedDisplays, and the value takes effect when each loaded display refreshes its back
    ''' colour.
    ''' </summary>
    Public LogBlinkOn As Boolean

    'variabili globali che si riferiscono ai tre oggetti Log generale, fixed area e manuale
    Public GeneralLogForm As FrmLog
    ''' <summary>
    ''' Each dialog's Name is set on creation to "frmLog_generale", "frmLog_FixedArea" or
    ''' "frmLog_manuale". The Close…LogForms methods test CommonHelpers.IsFormOpen with exactly
    ''' those strings but close the form held in the field, so the names and fields must stay
    ''' paired.
    ''' </summary>
    Public FixedAreaLogForm As FrmLog
    Public ManualLogForm As FrmLog

    Public SpareFlag As Boolean

    ''' <summary>
    ''' Each Active flag tells whether its LogClass field holds a live session. The stop paths end,
    ''' dispose and set the LogClass to Nothing while clearing the flag. ProcessLogUpdates, the
    ''' Print…Log methods and the Update…LogStatus methods use the LogClass without a null check, so
    ''' they depend on being reached only while the matching flag is True.
    ''' </summary>
    Public GeneralLogActive As Boolean
    Public GeneralLog As LogClass
    Public FixedAreaLogActive As Boolean
    Public FixedAreaLog As LogClass

    Public ManualLogActive As Boolean
    Public ManualLog As LogClass


    ''' <summary>
    ''' Inverts the blink state and repaints every loaded display, so each call produces one visible
    ''' blink step.
    ''' </summary>
    Public Sub ToggleLogBlink()
        LogBlinkOn = Not LogBlinkOn
        UpdateLoadedDisplays()

    End Sub

    ''' <summary>
    ''' Only LogModeEnum.GENERAL updates the general icon; any other logKind, including MANUAL,
    ''' updates the fixed-area icon. isRecording True shows the record image, otherwise the pause
    ''' image is shown.
    ''' </summary>
    Public Sub SetLogAutoIcon(ByVal isRecording As Boolean, ByVal logKind As Integer)
        If logKind = LogModeEnum.GENERAL Then
            If isRecording = True Then
                MdiController.MdiForm.SBL_LogAutoIco.Image = My.Resources.record
            Else
                MdiController.MdiForm.SBL_LogAutoIco.Image = My.Resources.pause_16
            End If
        Else
            If isRecording = True Then
                MdiController.MdiForm.SBL_LogFixedAreaAutoIco.Image = My.Resources.record
            Else
                MdiController.MdiForm.SBL_LogFixedAreaAutoIco.Image = My.Resources.pause_16
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks every slot of DisplayState.FormStates and calls RefreshBackColor only on forms whose
    ''' state is marked Loaded. The blink methods rely on this to make LogBlinkOn visible.
    ''' </summary>
    Public Sub UpdateLoadedDisplays()
        Dim i As Integer

        For i = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i).Loaded Then
                DisplayState.DisplayForms(i).RefreshBackColor()
            End If
        Next


    End Sub

    ''' <summary>
    ''' Used when the general log stops, both in ToggleGeneralLog and in StopAllLogs, so displays go
    ''' back to the non-blinking colour.
    ''' </summary>
    Public Sub ClearLogBlink()

        LogBlinkOn = False

        UpdateLoadedDisplays()

    End Sub

    ''' <summary>
    ''' A fixed-area request marks only the fixed-area session. Any other request marks both the
    ''' general and the manual sessions, because both of them cover the non-fixed displays.
    ''' </summary>
    Public Sub RequestLogUpdate(ByVal fixedArea As Boolean)
        If fixedArea = True Then
            FixedAreaUpdatePending = True
        Else
            GeneralUpdatePending = True
            ManualUpdatePending = True
        End If
    End Sub

    ''' <summary>
    ''' Polling step: pending header reprints come first, then each active session's record check,
    ''' then the per-display strip-chart check. Reprints and checks within one call therefore see
    ''' the same display layout.
    ''' </summary>
    Public Sub ProcessLogUpdates()

        ' A pending header reprint runs only while its session is active, but the flag is cleared
        ' either way, as the next two blocks do too.
        If GeneralUpdatePending = True Then
            If GeneralLogActive = True Then
                PrintGeneralLog()
            End If
            GeneralUpdatePending = False
        End If
        If ManualUpdatePending = True Then
            If ManualLogActive = True Then
                PrintManualLog()
            End If
            ManualUpdatePending = False
        End If

        If FixedAreaUpdatePending = True Then
            If FixedAreaLogActive = True Then
                PrintFixedAreaLog()
            End If
            FixedAreaUpdatePending = False
        End If

        ' Each active session checks every display, from index 0 to the last FormStates index. For
        ' the manual session a True result from the check raises the MSG60 toast. The manual
        ' record button is re-enabled on every pass while that session runs, undoing the disable
        ' done when the session is started.
        If GeneralLogActive = True Then
            GeneralLog.Metodo_verifica_se_effettuare_il_log(0, UBound(DisplayState.FormStates))
        End If

        If FixedAreaLogActive Then
            FixedAreaLog.Metodo_verifica_se_effettuare_il_log(0, UBound(DisplayState.FormStates))
        End If

        If ManualLogActive = True Then
            If ManualLog.Metodo_verifica_se_effettuare_il_log(0, UBound(DisplayState.FormStates)) Then
                AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG60", Nothing))
            End If

            MdiController.MdiForm.SBL_LogManRec.Enabled = True
        End If

        Dim k As Short

        ' Strip-chart recording is handled per display, passing k as both the first and the last
        ' display, independently of the three shared sessions.
        For k = 0 To UBound(DisplayState.FormStates)
            'Verifica se effettuare le Log del dato
            If DisplayState.FormStates(k).StatoLogEnable_StripChart Then
                ' When the chart's check returns True, the recording is ended and its file is
                ' added to the display's snapshot gallery. The logger reference is dropped and the
                ' chart's StartLogging is called, so the next recording begins at once.
                If DisplayState.DisplayForms(k).StripChartLog.Metodo_verifica_se_effettuare_il_log(k, k) Then

                    Dim nomefile As String = ""
                    ' nomefile starts empty and is passed to Gestione_Log_End.
                    ' AddSnapshotGalleryItem then uses whatever file name the variable holds after
                    ' that call.
                    DisplayState.DisplayForms(k).StripChartLog.Gestione_Log_End(k, k, False, nomefile, "")
                    DisplayState.DisplayForms(k).StripChartLog = Nothing
                    AddSnapshotGalleryItem(k, nomefile)
                    DisplayState.DisplayForms(k).GetStripChart().StartLogging()

                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Metodo che ritorna il numero di grafici presenti
    ''' </summary>
    ''' <param name="logKind"></param>
    ''' <returns></returns>
    Public Function CountLogDisplays(ByVal logKind As Integer) As Integer
        ' Counts loaded, log-enabled displays whose fixed-area flag fits logKind, leaving out
        ' calibration displays that hold a calibration scalar or array. The toggles use the count
        ' to decide whether a session may start, and the status bar shows it as the number of
        ' logged displays.
        Dim count As Integer = 0
        Dim i As Integer

        For i = 0 To UBound(DisplayState.FormStates)
            ' A display matches when its fixed-area flag agrees with the requested kind. FIXEDAREA
            ' counts only fixed-area displays, and every other kind counts only the rest, so
            ' GENERAL and MANUAL return the same number.
            If DisplayState.FormStates(i).Loaded And DisplayState.FormStates(i).LogEnable Then
                '8-3 trasformo .StatoLogEnable_StripChart in .LogEnable
                If (DisplayState.DisplayForms(i).IsFixedArea And logKind = LogModeEnum.FIXEDAREA) Or ((Not DisplayState.DisplayForms(i).IsFixedArea) And (Not logKind = LogModeEnum.FIXEDAREA)) Then

                    ' ln starts True, so a matching display is counted unless the calibration scan
                    ' below clears it.
                    Dim ln As Boolean = True

                    ' VB Select Case does not fall through. The empty MODALITA_SCAMBIO_VARIABILI
                    ' case and every other mode skip the scan and are counted; only
                    ' MODALITA_COMUNICAZIONE_CALIBRAZIONE displays have their controls examined.
                    Select Case DisplayState.FormStates(i).Sottomodalita_comunicazione
                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_SCAMBIO_VARIABILI
                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                            ' A calibration display with no window objects skips the scan and is
                            ' still counted.
                            If DisplayState.FormStates(i).QuantitaOggettiFinestra > 0 Then

                                For Each item As CtrlWinClass In DisplayState.ControlCache(i).Values

                                    Select Case item.tipo
                                        Case CtrlTypeEnum.CALIBRATION_SCALAR, CtrlTypeEnum.CALIBRATION_ARRAY

                                            ln = False
                                            Exit For
                                    End Select
                                    ' The For Each stops at the first calibration scalar or array,
                                    ' which leaves the calibration display out.

                                Next

                            End If
                    End Select

                    If ln = True Then
                        count += 1
                    End If
                End If

            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Metodo che ritorna il numero di grafici Fast presenti
    ''' </summary>
    ''' <returns></returns>
    Public Function CountUnmanagedLogs() As Integer
        ' Counts loaded, log-enabled non-fixed displays without the calibration exclusion used by
        ' CountLogDisplays, so the result can exceed CountLogDisplays(LogModeEnum.GENERAL).
        Dim count As Integer = 0
        Dim i As Integer

        For i = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i).Loaded And DisplayState.FormStates(i).LogEnable Then
                '8-3 trasformo .StatoLogEnable_StripChart in .LogEnable
                If DisplayState.DisplayForms(i).IsFixedArea = False Then
                    count += 1
                End If
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Closes the manual dialog if it is open, then resets the manual-log state through
    ''' MainModule.SetManualLogStopped. The name is then tested again, and the form is closed a
    ''' second time if it is open after that call.
    ''' </summary>
    Public Sub CloseManualLogForms()
        Dim isOpen As Boolean = CommonHelpers.IsFormOpen("frmLog_manuale")

        If isOpen Then
            ManualLogForm.Close()
        End If
        MainModule.SetManualLogStopped()
        isOpen = CommonHelpers.IsFormOpen("frmLog_manuale")
        If isOpen Then
            ManualLogForm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Same two-step close as CloseManualLogForms, for "frmLog_generale", with
    ''' MainModule.SetLogF3Stopped in between.
    ''' </summary>
    Public Sub CloseGeneralLogForms()
        Dim isOpen As Boolean = CommonHelpers.IsFormOpen("frmLog_generale")

        If isOpen Then
            GeneralLogForm.Close()
        End If
        MainModule.SetLogF3Stopped()
        isOpen = CommonHelpers.IsFormOpen("frmLog_generale")
        If isOpen Then
            GeneralLogForm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Same two-step close for "frmLog_FixedArea", with MainModule.SetLogFixedAreaButton in
    ''' between.
    ''' </summary>
    Public Sub CloseFixedAreaLogForms()
        Dim isOpen As Boolean = CommonHelpers.IsFormOpen("frmLog_FixedArea")
        If isOpen Then
            FixedAreaLogForm.Close()
        End If
        MainModule.SetLogFixedAreaButton()
        isOpen = CommonHelpers.IsFormOpen("frmLog_FixedArea")
        If isOpen Then
            FixedAreaLogForm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Starts the general session when none is running and at least one display qualifies;
    ''' otherwise it stops the running one. The call does nothing at all when
    ''' MdiController.IsStopwatchRecent reports True.
    ''' </summary>
    Public Sub ToggleGeneralLog()
        If MdiController.IsStopwatchRecent() Then
            Return
        End If

        ' The count is taken before the session changes state and is reused for command visibility
        ' at the end. For example, stopping with two qualifying displays leaves the F3 command
        ' visible, while stopping with zero hides it, since GeneralLogActive is then False.
        Dim cnt As Integer = CountLogDisplays(LogModeEnum.GENERAL)


        If GeneralLogActive = True Then
            ' Stop order: remember the remote-session flag and lower it, wait in
            ' BitSequenceHelper, then close the dialog. After that the log is ended over all
            ' displays, disposed and released, the blink is cleared and the saved flag is put
            ' back.
            Dim sessionOpen As Boolean = MdiController.IsRemoteSessionOpen
            MdiController.IsRemoteSessionOpen = False
            BitSequenceHelper.WaitForPendingCheck()
            CloseGeneralLogForms()

            GeneralLog.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")
            GeneralLog.Dispose()
            GeneralLog = Nothing
            GeneralLogActive = False
            ClearLogBlink()
            MdiController.IsRemoteSessionOpen = sessionOpen
            UpdateLogStripVisibility()
        Else

            ' IsModalDialogOpen is raised for the life of the modal FrmLog and restored to its
            ' earlier value rather than to False. A dialog already marked open underneath
            ' therefore keeps its mark.
            If cnt > 0 Then
                Dim dialogOpen As Boolean = MdiController.IsModalDialogOpen
                MdiController.IsModalDialogOpen = True
                GeneralLog = New LogClass(LogModeEnum.GENERAL, "Log")
                GeneralLogForm = New FrmLog(GeneralLog)
                GeneralLogForm.Name = "frmLog_generale"
                ' The active flag is left False when the dialog opens. The icon and visibility
                ' updates after ShowDialog read whatever value the flag holds once the dialog
                ' returns.
                GeneralLogActive = False
                GeneralLogForm.ShowDialog(My.Forms.frmMDI)
                MdiController.IsModalDialogOpen = dialogOpen
            Else
                ' With no qualifying display, no LogClass is created and only the stopped state is
                ' reset through MainModule.
                MainModule.SetLogF3Stopped()
            End If
        End If
        UpdateLogStatusIcons()
        ' Commands are recomputed on both paths. The manual main command also needs
        ' AutoLogIconsEnabled. Both write-readable commands need at least one loaded, log-enabled
        ' non-fixed display, and the Excel one also needs IsExcelVersionSupported to return True.
        MdiController.MdiForm.LogF3CommandVisible = cnt > 0 Or GeneralLogActive
        MdiController.MdiForm.LogManMainCommandVisible = AutoLogIconsEnabled And (cnt > 0 Or ManualLogActive)

        MdiController.MdiForm.WriteReadablePageCommandVisible = CountUnmanagedLogs() > 0
        MdiController.MdiForm.WriteReadableXLSPageCommandVisible = CountUnmanagedLogs() > 0 And CalibrationWindowLoader.IsExcelVersionSupported()

        MainModule.RefreshPageLayout()
        MdiController.UpdateWindowMenus()

    End Sub

    ''' <summary>
    ''' Follows the same start/stop sequence as ToggleGeneralLog for the fixed-area session, created
    ''' with the "BackGroundLog" name. Stopping here does not clear the blink state, and only the
    ''' fixed-area command's visibility and the page layout are refreshed afterwards.
    ''' </summary>
    Public Sub ToggleFixedAreaLog()
        If MdiController.IsStopwatchRecent() Then
            Return
        End If
        Dim cnt As Integer = CountLogDisplays(LogModeEnum.FIXEDAREA)

        If FixedAreaLogActive = True Then

            Dim sessionOpen As Boolean = MdiController.IsRemoteSessionOpen
            MdiController.IsRemoteSessionOpen = False
            BitSequenceHelper.WaitForPendingCheck()
            CloseFixedAreaLogForms()

            FixedAreaLog.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")
            FixedAreaLog.Dispose()
            FixedAreaLog = Nothing
            FixedAreaLogActive = False
            MdiController.IsRemoteSessionOpen = sessionOpen
            UpdateLogStripVisibility()
        Else

            If cnt > 0 Then
                Dim dialogOpen As Boolean = MdiController.IsModalDialogOpen
                MdiController.IsModalDialogOpen = True
                FixedAreaLog = New LogClass(LogModeEnum.FIXEDAREA, "BackGroundLog")
                FixedAreaLogForm = New FrmLog(FixedAreaLog)
                FixedAreaLogForm.Name = "frmLog_FixedArea"
                FixedAreaLogActive = False
                FixedAreaLogForm.ShowDialog(My.Forms.frmMDI)
                MdiController.IsModalDialogOpen = dialogOpen
            Else
                MainModule.SetLogFixedAreaButton()
            End If
        End If
        UpdateLogStatusIcons()
        MdiController.MdiForm.LogFixedAreaCommand.Visible = cnt > 0 Or FixedAreaLogActive
        MainModule.RefreshPageLayout()
    End Sub

    ''' <summary>
    ''' Same sequence for the manual session. The manual record button is hidden and disabled both
    ''' when stopping and before the dialog opens; ProcessLogUpdates re-enables it on each pass
    ''' while ManualLogActive is True.
    ''' </summary>
    Public Sub ToggleManualLog()

        If MdiController.IsStopwatchRecent() Then
            Return
        End If
        Dim cnt As Integer = CountLogDisplays(LogModeEnum.MANUAL)

        If ManualLogActive = True Then
            Dim sessionOpen As Boolean = MdiController.IsRemoteSessionOpen
            MdiController.IsRemoteSessionOpen = False
            BitSequenceHelper.WaitForPendingCheck()
            CloseManualLogForms()
            ManualLog.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")
            ManualLog.Dispose()
            ManualLog = Nothing
            ManualLogActive = False
            MdiController.MdiForm.SBL_LogManRec.Visible = False
            MdiController.MdiForm.SBL_LogManRec.Enabled = False
            MdiController.IsRemoteSessionOpen = sessionOpen
            UpdateLogStripVisibility()
        Else
            If cnt > 0 Then

                Dim dialogOpen As Boolean = MdiController.IsModalDialogOpen
                MdiController.IsModalDialogOpen = True
                ManualLog = New LogClass(LogModeEnum.MANUAL, "ManualLog")
                ManualLogForm = New FrmLog(ManualLog)
                ManualLogForm.Name = "frmLog_manuale"
                ManualLogActive = False

                MdiController.MdiForm.SBL_LogManRec.Visible = False
                MdiController.MdiForm.SBL_LogManRec.Enabled = False
                ManualLogForm.ShowDialog(My.Forms.frmMDI)
                MdiController.IsModalDialogOpen = dialogOpen

            Else
                MainModule.SetManualLogStopped()
            End If
        End If

        UpdateLogStatusIcons()
        MdiController.MdiForm.LogF3CommandVisible = cnt > 0 Or GeneralLogActive
        MdiController.MdiForm.LogManMainCommandVisible = AutoLogIconsEnabled And (cnt > 0 Or ManualLogActive)
        MdiController.MdiForm.WriteReadablePageCommandVisible = CountUnmanagedLogs() > 0
        MdiController.MdiForm.WriteReadableXLSPageCommandVisible = CountUnmanagedLogs() > 0 And CalibrationWindowLoader.IsExcelVersionSupported()

        MainModule.RefreshPageLayout()

    End Sub

    ''' <summary>
    ''' Re-reads the three clock images from each loaded display and places them in that display's
    ''' status strip. Fixed-area displays get only the first image, with the other two items
    ''' cleared. Non-fixed displays also get the second image when AutoLogIconsEnabled is set, and
    ''' always the third.
    ''' </summary>
    Public Sub UpdateLogStatusIcons()

        Dim s1 As Short
        For s1 = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(s1).Loaded Then
                Dim p1 As Image = Nothing, p2 As Image = Nothing, p3 As Image = Nothing
                DisplayState.DisplayForms(s1).GetClockImages(p1, p2, p3)
                ' The strip is looked up as the control named "info" in the display's content
                ' panel and cast with DirectCast, so a display without such a StatusStrip raises
                ' an exception here.
                DirectCast(DisplayState.DisplayForms(s1).ContentPanel.Controls("info"), StatusStrip).Items(CalibrationWindowLoader.ClockItemIndex).Image = p1
                If DisplayState.DisplayForms(s1).IsFixedArea Then
                    DirectCast(DisplayState.DisplayForms(s1).ContentPanel.Controls("info"), StatusStrip).Items(CalibrationWindowLoader.FrameDelay).Image = Nothing
                    DirectCast(DisplayState.DisplayForms(s1).ContentPanel.Controls("info"), StatusStrip).Items(CalibrationWindowLoader.MinWidth).Image = Nothing
                Else
                    If AutoLogIconsEnabled Then DirectCast(DisplayState.DisplayForms(s1).ContentPanel.Controls("info"), StatusStrip).Items(CalibrationWindowLoader.FrameDelay).Image = p2
                    DirectCast(DisplayState.DisplayForms(s1).ContentPanel.Controls("info"), StatusStrip).Items(CalibrationWindowLoader.MinWidth).Image = p3
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Exports only when at least one loaded, log-enabled non-fixed display exists and a remote
    ''' session is open; otherwise nothing happens. The session flag is lowered, pending work is
    ''' awaited, and one forced communication pass refreshes the values. The text export then runs
    ''' with mode 0 and the flag is set back to True.
    ''' </summary>
    Public Sub RequestInstantLogText()

        If MdiController.IsStopwatchRecent() Then
            Return
        End If

        Dim cnt As Integer = CountUnmanagedLogs()

        If cnt > 0 Then
            If MdiController.IsRemoteSessionOpen = True Then
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                BitSequenceHelper.ForceRefresh = True
                BitSequenceHelper.RunCommunicationTasks(DisplayState.IsTooltipShown)
                BitSequenceHelper.ForceRefresh = False
                SaveInstantLogText(0)

                MdiController.IsRemoteSessionOpen = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Same refresh-then-export sequence as RequestInstantLogText, ending in the Excel export with
    ''' mode 0.
    ''' </summary>
    Public Sub RequestInstantLogExcel()
        If MdiController.IsStopwatchRecent() Then
            Return
        End If

        Dim cnt As Integer = CountUnmanagedLogs()

        If cnt > 0 Then
            If MdiController.IsRemoteSessionOpen = True Then
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                BitSequenceHelper.ForceRefresh = True
                BitSequenceHelper.RunCommunicationTasks(DisplayState.IsTooltipShown)
                BitSequenceHelper.ForceRefresh = False
                SaveInstantLogExcel(0)
                MdiController.IsRemoteSessionOpen = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes a plain-text snapshot. It contains a timestamp, the list of included displays, the
    ''' arguments from CalibrationWindowLoader, one formatted line per recorded control and
    ''' calibration label, and the calibration tables. mode 0 uses each control's custom title as
    ''' the line header; any other value uses the variable's FactoryName, except for calibration
    ''' variables, which always use the custom title.
    ''' </summary>
    Public Sub SaveInstantLogText(ByVal mode As Integer)

        ' Compares against the tick stored by the previous export, so a repeat call within the
        ' same tick is ignored.
        If My.Computer.Clock.TickCount = LastExportTick Then
            Return
        End If

        Dim logDir As String
        Dim fileNum As Integer, displayIndex As Integer


        Dim windowIndex As Integer
        Dim ctrlOrder As Integer, display As Integer, varTitle As String, argIndex As Short, row As Integer, ctrl As CtrlWinClass, calArray As Controllo_tipo_CalibrationArray, auxText As String, intestazione As String
        Dim outrow As String, valueText As String, creationTime As Date
        Dim found As Boolean

        Dim fileName As String, filter As String

        'Inizio dall'estrazione del path per la trace

        '8.3
        Dim settingError As Boolean = False
        ' The target directory comes from the device's stored "InstantLog"/"Directory" setting. A
        ' directory that does not exist is treated as empty and replaced by the data folder's
        ' USER\<LastStatusText>.USR path.
        logDir = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "InstantLog", "Directory", settingError)
        If IO.Directory.Exists(logDir) = False Then
            logDir = ""
        End If
        If String.IsNullOrEmpty(logDir) Then
            logDir = Folders.GET_Directory_Data_ECT("") & "\USER\" & AppUtilities.LastStatusText & ".USR"
        End If

        ' The extension defaults to "PRT" when no registry value is stored. The filter then
        ' becomes "PRT|*.PRT|*|*.*": a PRT entry and an all-files entry.
        Dim myFileExtension As String = AppUtilities.GetRegistryValue(False, "InstantLogExtension", "PRT")

        creationTime = Now

        ' The suggested file name is the creation time as fourteen digits, year down to seconds.
        ' The same creationTime is later written on the first line of the file in a
        ' slash-and-colon format.
        fileName = Format(creationTime, "yyyyMMddHHmmss")

        Dim title As String = MdiController.GetLocalizedText("CmdOpenFile", "SAVE_INSTANTLOG_TITLE", Nothing)
        Dim initialPath = ""

        'devo determinare il nome del file di destinazione
        filter = myFileExtension & "|*." & myFileExtension & "|*|*.*"


        ' initialPath goes in empty and is used afterwards as the destination path. Cancelling
        ' returns before any setting, registry value or file is written.
        If DialogModule.SalvaFile(MdiController.ActiveChildForm, initialPath, title, fileName, myFileExtension, filter, logDir, True) = False Then
            Return
        End If


        'salvo le impostazioni nel file di configurazione
        settingError = False
        ' The chosen folder and extension are stored before writing, so the next export starts in
        ' the same place with the same extension, even if writing then fails.
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "InstantLog", "Directory", FileModule.GetPath(initialPath), settingError, False)


        AppUtilities.SetRegistryValue("InstantLogExtension", FileModule.GetExtension(initialPath))

        ' OpenMode.Output creates the file or truncates an existing one. OpenShare.LockWrite keeps
        ' other writers out while it is open.
        fileNum = FreeFile()
        'apro il file in scrittura
        FileOpen(fileNum, initialPath, OpenMode.Output, OpenAccess.Default, OpenShare.LockWrite)
        ' The Finally closes the file handle even when a write throws. The exception still
        ' propagates, so LastExportTick and the confirmation message below are skipped in that
        ' case.
        Try
        '8.3 standardizzo la data/ora
        PrintLine(fileNum, Format(creationTime, "yyyy/MM/dd HH:mm:ss"))
        PrintLine(fileNum, " ")

        'scrivo la lista dei display logged

        For displayIndex = 0 To UBound(DisplayState.FormStates)
            ' The header lists standard and variable-exchange displays only when they are loaded,
            ' log-enabled, non-fixed, hold objects and have at least one enabled updatable
            ' control. Calibration displays are listed whatever their Loaded or LogEnable state.
            Select Case DisplayState.FormStates(displayIndex).Sottomodalita_comunicazione
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_STANDARD, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_SCAMBIO_VARIABILI
                    If DisplayState.FormStates(displayIndex).Loaded And DisplayState.FormStates(displayIndex).LogEnable Then
                        If Not DisplayState.DisplayForms(displayIndex).IsFixedArea Then
                            'ho escluso lo Strip chart perche' e' sullo stesso display del Fast
                            '8-3 trasformo StatoLogEnable_StripChart in .LogEnable
                            If DisplayState.FormStates(displayIndex).QuantitaOggettiFinestra > 0 Then
                                If CalibrationWindowLoader.CountEnabledUpdatableControls(CShort(displayIndex)) > 0 Then
                                    ' RenumberControlOrder runs for every listed display before
                                    ' BuildLogEntryIndex is called further down, so any order it
                                    ' assigns is in place when that index is built and searched by
                                    ' order.
                                    CalibrationWindowLoader.RenumberControlOrder(CShort(displayIndex))
                                    PrintLine(fileNum, MdiController.GetLocalizedText("frmInfoECU", "DISPLAY", Nothing) & " " & DisplayState.DisplayForms(displayIndex).Title)

                                End If
                            End If
                        End If
                    End If

                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    PrintLine(fileNum, MdiController.GetLocalizedText("frmInfoECU", "CALIBRATION_DISPLAY", Nothing) & " " & DisplayState.DisplayForms(displayIndex).Title)
            End Select
        Next

        PrintLine(fileNum, " ")
        PrintLine(fileNum, " ")

        ' BuildReportFileList fills CalibrationWindowLoader.Arguments. Entries are printed from
        ' index 1, trimmed and with one leading space, so element 0 is not written.
        CalibrationWindowLoader.BuildReportFileList(-1)

        For argIndex = 1 To UBound(CalibrationWindowLoader.Arguments)
            PrintLine(fileNum, " " & Trim(CalibrationWindowLoader.Arguments(argIndex)))
        Next argIndex


        PrintLine(fileNum, " ")
        PrintLine(fileNum, " ")

        ' Built over all displays with strings and 8-byte values included and disabled displays
        ' left out. With LogModeEnum.ONE only non-fixed displays are accepted, the same set the
        ' loop below prints.
        BuildLogEntryIndex(LogEntryIndex, True, 0, UBound(DisplayState.FormStates), LogModeEnum.ONE, False, True)


        For display = 0 To UBound(DisplayState.FormStates)
            Select Case DisplayState.FormStates(display).Sottomodalita_comunicazione
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_STANDARD, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_SCAMBIO_VARIABILI


                    If DisplayState.FormStates(display).Loaded And DisplayState.FormStates(display).LogEnable Then
                        '8-3 trasformo StatoLogEnable_StripChart in .LogEnable
                        If Not DisplayState.DisplayForms(display).IsFixedArea Then
                            ' Row 0 is unused, so rows start at 1. The whole index is scanned once
                            ' per display and only rows whose display column matches are printed,
                            ' which keeps each display's lines in the sorted write order.
                            For row = 1 To UBound(LogEntryIndex)
                                ctrlOrder = LogEntryIndex(row, 1)
                                windowIndex = LogEntryIndex(row, 2)
                                If windowIndex = display Then
                                    ' The found flag is not checked here; the control is used
                                    ' directly.
                                    ctrl = CalibrationWindowLoader.GetCtrlByOrder(CShort(windowIndex), ctrlOrder, found)
                                    intestazione = ""
                                    auxText = ""
                                    valueText = ""

                                    ' Only the four value types and the complex button receive a
                                    ' header and unit text; an operating label leaves all three
                                    ' strings empty. The unit is included only when UMisEn is
                                    ' non-zero.
                                    Select Case ctrl.tipo
                                        Case CtrlTypeEnum.MEASURE_SWITCH, CtrlTypeEnum.VARIABLE_SWITCH, CtrlTypeEnum.LEVEL_VARIABLE, CtrlTypeEnum.CALIBRATION_VARIABLE
                                            If ctrl.tipo = CtrlTypeEnum.CALIBRATION_VARIABLE Then
                                                varTitle = ctrl.CustomTitle
                                            Else
                                                If mode = 0 Then
                                                    varTitle = ctrl.CustomTitle
                                                Else
                                                    varTitle = ctrl.VarAddressAndSize.VarSource.FactoryName
                                                End If
                                            End If
                                            intestazione = varTitle
                                            If ctrl.UMisEn <> 0 Then
                                                auxText = ctrl.CustomAuxiliaryText
                                            End If

                                        Case CtrlTypeEnum.COMPLEX_VARIABLE_BUTTON
                                            If (mode = 0) Then
                                                varTitle = ctrl.CustomTitle
                                            Else
                                                varTitle = ctrl.VarAddressAndSize.VarSource.FactoryName
                                            End If

                                            ' A complex button with format "T" gets no header and,
                                            ' below, no value. FormatLogLine("", "", "") then
                                            ' yields 70 underscores followed by a single space
                                            ' padded to 10 characters.
                                            If ctrl.CustomFormat <> "T" Then
                                                intestazione = varTitle
                                                If ctrl.UMisEn <> 0 Then
                                                    auxText = ctrl.CustomAuxiliaryText

                                                End If
                                            End If

                                        Case CtrlTypeEnum.OPERATING_LABEL

                                    End Select

                                    ' The value follows the representation. Hex and enum data
                                    ' print the interpreted hex text, binary strings are expanded
                                    ' from hex, and ASCII strings are decoded from hex using the
                                    ' variable's CustomSize. Anything else is formatted from the
                                    ' scaled engineering value with the control's CustomFormat.
                                    Select Case ctrl.tipo

                                        Case CtrlTypeEnum.VARIABLE_SWITCH, CtrlTypeEnum.LEVEL_VARIABLE
                                            valueText = StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)

                                        Case CtrlTypeEnum.MEASURE_SWITCH
                                            If ctrl.RepresentationAndControlType = ECTBlockClass.DATA_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.ENUM_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_BIN Then
                                                valueText = StringModule.BIN_FROM_HEX(ctrl.DatoHex_Interpretato)
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_ASCII Then

                                                valueText = StringModule.STRING_FROM_HEX(ctrl.DatoHex_Interpretato, ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))
                                            Else
                                                valueText = StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)
                                            End If

                                        Case CtrlTypeEnum.CALIBRATION_VARIABLE
                                            If ctrl.RepresentationAndControlType = ECTBlockClass.DATA_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.ENUM_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_BIN Then
                                                valueText = StringModule.BIN_FROM_HEX(ctrl.DatoHex_Interpretato)
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_ASCII Then

                                                valueText = StringModule.STRING_FROM_HEX(ctrl.DatoHex_Interpretato, ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))

                                            Else
                                                valueText = StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)
                                            End If

                                        Case CtrlTypeEnum.COMPLEX_VARIABLE_BUTTON
                                            If ctrl.CustomFormat <> "T" Then
                                                Select Case ctrl.CustomFormat
                                                    ' Formats "B0" and "B1" print the hex data as bits.
                                                    ' Any other format prints the scaled value with 3
                                                    ' significant decimals and "." as separator,
                                                    ' ignoring CustomFormat.
                                                    Case "B0", "B1"
                                                        valueText = StringModule.BIN_FROM_HEX(ctrl.DatoHex_Interpretato)

                                                    Case Else
                                                        valueText = StringModule.NUM_to_STRINGA_decimali_significativi(ctrl.Dato_ING_Scaled, 3, ".")

                                                End Select

                                            End If

                                        Case CtrlTypeEnum.OPERATING_LABEL

                                    End Select

                                    outrow = FormatLogLine(intestazione, valueText, auxText)

                                    PrintLine(fileNum, outrow)
                                End If
                            Next row
                        End If
                    End If


                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE


                    ' Calibration displays bypass LogEntryIndex and walk their control cache
                    ' directly. Integer, analog and ASCII calibration labels print through
                    ' GetValueText with header and unit; other label representations print
                    ' nothing.
                    For Each ctrl In DisplayState.ControlCache(display).Values
                        Select Case ctrl.tipo
                            Case CtrlTypeEnum.CALIBRATION_LABEL
                                Select Case ctrl.RepresentationAndControlType
                                    Case ECTBlockClass.DATA_INTEGER, ECTBlockClass.DATA_ANALOG, ECTBlockClass.STRING_ASCII

                                        intestazione = ""
                                        auxText = ""
                                        valueText = ""
                                        intestazione = ctrl.CustomTitle
                                        auxText = ctrl.CustomAuxiliaryText
                                        valueText = DisplayState.DisplayForms(display).GetValueText(ctrl)
                                        outrow = FormatLogLine(intestazione, valueText, auxText)
                                        PrintLine(fileNum, outrow)
                                End Select

                            Case CtrlTypeEnum.CALIBRATION_SCALAR, CtrlTypeEnum.CALIBRATION_ARRAY
                                ' The form is chosen by the control's own windowindex rather than
                                ' the loop's display index. The one-element array is filled with
                                ' table lines that are printed from index 1, so element 0 is not
                                ' written.
                                calArray = DisplayState.DisplayForms(ctrl.windowindex).GetCalibrationArrayControl(ctrl.MyKeyInCollection, found)
                                Dim securityArray() As String = Array.Empty(Of String)()
                                ReDim securityArray(0)
                                calArray.Ricava_vettore_stringolone_per_stampa_tabella(securityArray)

                                Dim i1 As Integer
                                For i1 = 1 To UBound(securityArray)
                                    PrintLine(fileNum, securityArray(i1))
                                Next


                            Case Else


                        End Select
                    Next
                Case Else

            End Select
            ' One blank line follows every display slot, including slots that printed nothing.
            PrintLine(fileNum, " ")
        Next display


        PrintLine(fileNum, " ")
        Finally
            FileClose(fileNum)
        End Try
        ' Set only after the file was closed without an exception.
        LastExportTick = My.Computer.Clock.TickCount
        '8-3 informo l'utente della correttà creazione
        '9-6 comunico automaticamente dove sono stati creati i Logs
        Dim albFiles() As String = {initialPath}

        ' Message 201 is shown with the written path. Answering Yes hands the file to ShellExecute
        ' with the "open" verb.
        Dim answer As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.YesNo, 201, albFiles)

        If answer = vbYes Then
            ShellExecute(0, "open", initialPath, "", "", 1)
        End If

    End Sub

    ''' <summary>
    ''' Fills a user-chosen workbook template with the current values and saves it under a new name.
    ''' Each recorded control is written to the named range equal to its sanitised header on every
    ''' sheet. The workbook stays open in Excel after a successful save, and every failure path
    ''' quits Excel.
    ''' </summary>
    Public Sub SaveInstantLogExcel(ByVal mode As Integer)

        If My.Computer.Clock.TickCount = LastExportTick Then
            Return
        End If
        Dim ctrlOrder As Integer, windowIndex As Integer, display As Integer, varTitle As String, row As Integer, ctrl As CtrlWinClass, intestazione As String, valueText As String
        Dim appPath As String, appFileName As String, auxText As String
        Dim found As Boolean
        Dim appProcessType As GallaNor.ProcessAndWindowModule.BinaryType

        appPath = ""
        ' The template dialog starts in the USER\<LastStatusText>.USR data folder. When the stored
        ' "InstantLogXLT"/"File" path points to an existing file, its name and folder are offered
        ' instead.
        appPath = Folders.GET_Directory_Data_ECT("") & "\USER\" & AppUtilities.LastStatusText & ".USR"
        Dim key As String = "XLT"
        appFileName = ""

        '8.3
        Dim settingError As Boolean = False
        Dim strd As String = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "InstantLogXLT", "File", settingError)
        If IO.File.Exists(strd) Then
            appFileName = IO.Path.GetFileName(strd)
            appPath = IO.Path.GetDirectoryName(strd)
        End If
        '8.3


        Dim title As String = MdiController.GetLocalizedText("CmdOpenFile", "OPEN_INSTANTLOGXLT_TITLE", Nothing)


        Dim albFiles(0) As String
        Dim filter As String = key & "|*." & key & "|*|*.*"

        'devo selezionare il file di origine

        If DialogModule.ApriFile(MdiController.ActiveChildForm, albFiles, title, appFileName, key, appPath, filter, False) = False Then
            Return
        End If
        '8.3
        settingError = False
        ' The chosen template path is stored before Excel is started, so it is remembered even if
        ' Excel or the workbook then fails to open.
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "InstantLogXLT", "File", albFiles(0), settingError, False)

        Dim myAppXL As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim myWorkBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

        ' Creating the Excel COM application fails when Excel is not available. That case shows
        ' message 400 and returns before anything is written.
        Try
            myAppXL = New Microsoft.Office.Interop.Excel.Application()
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 400, Nothing)
            myAppXL = Nothing
            Return
        End Try


        Dim appPath1 = ""

        'se excel è già caricato verifico che sia x32 o x64
        GallaNor.ProcessAndWindowModule.GetapplicationPathandTypeByProcessName("EXCEL", appPath1, appProcessType)

        Try
            ' A template that cannot be opened shows message 401 and quits the Excel instance
            ' created above, so no hidden Excel process is left behind.
            myWorkBook = myAppXL.Workbooks.Open(albFiles(0))

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 401, Nothing)
            myWorkBook = Nothing

            myAppXL.Quit()
            myAppXL = Nothing

            Return
        End Try


        'prima calcolo la scrittura in parallelo per ogni singola sheet

        'trovo la lista dei dati da loggare
        BuildLogEntryIndex(LogEntryIndex, True, 0, UBound(DisplayState.FormStates), LogModeEnum.ONE, False, True)

        ' The display and control walk matches SaveInstantLogText: same index, same header choice
        ' and same value formatting. Values go into workbook cells instead of text lines.
        For display = 0 To UBound(DisplayState.FormStates)
            Select Case DisplayState.FormStates(display).Sottomodalita_comunicazione
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_STANDARD, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_SCAMBIO_VARIABILI


                    If DisplayState.FormStates(display).Loaded And DisplayState.FormStates(display).LogEnable Then
                        '8-3 trasformo StatoLogEnable_StripChart in .LogEnable
                        If Not DisplayState.DisplayForms(display).IsFixedArea Then
                            For row = 1 To UBound(LogEntryIndex)
                                ctrlOrder = LogEntryIndex(row, 1)
                                windowIndex = LogEntryIndex(row, 2)
                                If windowIndex = display Then
                                    ctrl = CalibrationWindowLoader.GetCtrlByOrder(CShort(windowIndex), ctrlOrder, found)

                                    intestazione = "" : auxText = "" : valueText = ""
                                    Select Case ctrl.tipo
                                        Case CtrlTypeEnum.MEASURE_SWITCH, CtrlTypeEnum.VARIABLE_SWITCH, CtrlTypeEnum.LEVEL_VARIABLE, CtrlTypeEnum.CALIBRATION_VARIABLE
                                            If ctrl.tipo = CtrlTypeEnum.CALIBRATION_VARIABLE Then
                                                varTitle = ctrl.CustomTitle
                                            Else
                                                If mode = 0 Then
                                                    varTitle = ctrl.CustomTitle
                                                Else
                                                    varTitle = ctrl.VarAddressAndSize.VarSource.FactoryName
                                                End If
                                            End If
                                            intestazione = varTitle
                                            If ctrl.UMisEn <> 0 Then
                                                auxText = ctrl.CustomAuxiliaryText
                                            End If

                                        Case CtrlTypeEnum.COMPLEX_VARIABLE_BUTTON
                                            If (mode = 0) Then
                                                varTitle = ctrl.CustomTitle
                                            Else
                                                varTitle = ctrl.VarAddressAndSize.VarSource.FactoryName

                                            End If

                                            If ctrl.CustomFormat <> "T" Then
                                                intestazione = varTitle
                                                If ctrl.UMisEn <> 0 Then
                                                    auxText = ctrl.CustomAuxiliaryText
                                                End If

                                            End If

                                        Case CtrlTypeEnum.OPERATING_LABEL

                                    End Select

                                    'devo togliere da intestazione almeno gli spazi e porre ad underscore  le   ( ) { } [ ]
                                    intestazione = intestazione.Replace(" ", "_")
                                    ' The header becomes a range name. Spaces, parentheses and
                                    ' braces turn into "_", "[" turns into "." and "]" is dropped.
                                    ' For example "Engine Speed (rpm)" becomes
                                    ' "Engine_Speed__rpm_" and "Map[3]" becomes "Map.3".
                                    intestazione = intestazione.Replace("(", "_")
                                    intestazione = intestazione.Replace(")", "_")
                                    intestazione = intestazione.Replace("{", "_")
                                    intestazione = intestazione.Replace("}", "_")
                                    intestazione = intestazione.Replace("[", ".")
                                    intestazione = intestazione.Replace("]", "")


                                    Select Case ctrl.tipo

                                        Case CtrlTypeEnum.VARIABLE_SWITCH, CtrlTypeEnum.LEVEL_VARIABLE
                                            valueText = StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)

                                        Case CtrlTypeEnum.MEASURE_SWITCH
                                            If ctrl.RepresentationAndControlType = ECTBlockClass.DATA_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.ENUM_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_BIN Then
                                                valueText = StringModule.BIN_FROM_HEX(ctrl.DatoHex_Interpretato)
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_ASCII Then
                                                valueText = StringModule.STRING_FROM_HEX(ctrl.DatoHex_Interpretato, ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))
                                            Else
                                                valueText = StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)
                                            End If

                                        Case CtrlTypeEnum.CALIBRATION_VARIABLE
                                            If ctrl.RepresentationAndControlType = ECTBlockClass.DATA_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.ENUM_HEX Then
                                                valueText = ctrl.DatoHex_Interpretato
                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_BIN Then
                                                valueText = StringModule.BIN_FROM_HEX(ctrl.DatoHex_Interpretato)

                                            ElseIf ctrl.RepresentationAndControlType = ECTBlockClass.STRING_ASCII Then
                                                valueText = StringModule.STRING_FROM_HEX(ctrl.DatoHex_Interpretato, ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))


                                            Else
                                                valueText = StringModule.NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)
                                            End If

                                        Case CtrlTypeEnum.COMPLEX_VARIABLE_BUTTON
                                            If ctrl.CustomFormat <> "T" Then
                                                Select Case ctrl.CustomFormat
                                                    Case "B0", "B1"
                                                        valueText = StringModule.BIN_FROM_HEX(ctrl.DatoHex_Interpretato)

                                                    Case Else
                                                        valueText = StringModule.NUM_to_STRINGA_decimali_significativi(ctrl.Dato_ING_Scaled, 3, ".")

                                                End Select
                                            End If

                                        Case CtrlTypeEnum.OPERATING_LABEL

                                    End Select

                                    ' The value is written to the same range name on every sheet.
                                    ' The workbook's author decides where each value lands by
                                    ' defining names; a name absent from a sheet only costs a
                                    ' caught exception.
                                    If Not myWorkBook Is Nothing Then


                                        Dim mysheets As Integer = myWorkBook.Sheets.Count

                                        Dim ns As Integer
                                        'scrivo il valore nella cella corretta
                                        For ns = 1 To mysheets

                                            Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = myWorkBook.Sheets(ns)
                                            ' Range lookup throws for an undefined or invalid
                                            ' name, for example the empty header of a "T" button.
                                            ' The exception is printed for debugging and the loop
                                            ' goes on with the next sheet.
                                            Try
                                                xlSheet.Range(intestazione).Value = valueText
                                            Catch ex As Exception
                                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                            End Try

                                        Next
                                    End If

                                End If
                            Next row

                        End If
                    End If


                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                    For Each ctrl In DisplayState.ControlCache(display).Values
                        Select Case ctrl.tipo

                            Case CtrlTypeEnum.CALIBRATION_LABEL
                                Select Case ctrl.RepresentationAndControlType

                                    Case ECTBlockClass.DATA_INTEGER, ECTBlockClass.DATA_ANALOG, ECTBlockClass.STRING_ASCII
                                        intestazione = ""
                                        auxText = ""
                                        valueText = ""
                                        ' Calibration label titles are used as range names without
                                        ' the character replacement applied above, so they match
                                        ' only names defined with the title exactly as written.
                                        intestazione = ctrl.CustomTitle
                                        auxText = ctrl.CustomAuxiliaryText
                                        valueText = DisplayState.DisplayForms(display).GetValueText(ctrl)
                                        If Not myWorkBook Is Nothing Then


                                            Dim mysheets As Integer = myWorkBook.Sheets.Count

                                            Dim ns As Integer
                                            'scrivo il valore nella cella corretta
                                            For ns = 1 To mysheets

                                                Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = myWorkBook.Sheets(ns)
                                                Try
                                                    xlSheet.Range(intestazione).Value = valueText
                                                Catch ex As Exception
                                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try

                                            Next
                                        End If


                                End Select

                            ' Calibration scalars and arrays have no cell mapping and are skipped
                            ' in the workbook export.
                            Case CtrlTypeEnum.CALIBRATION_SCALAR, CtrlTypeEnum.CALIBRATION_ARRAY


                            Case Else


                        End Select
                    Next


                Case Else

            End Select
        Next display

        ' Recorded before the save dialog, so the duplicate-call guard applies even when the user
        ' then cancels.
        LastExportTick = My.Computer.Clock.TickCount

        Dim myfileName = ""
        Dim FileWorkBookName = ""
        'mi interessa salvare su di una directory di lavoro eventualmente con altro nome  e informo l'utente

        Dim creationTime As Date = Now
        ' A new timestamp is taken here for the suggested workbook name, fourteen digits from year
        ' to seconds, separate from any time used above.
        myfileName = Format(creationTime, "yyyyMMddHHmmss")
        Dim FileWorkBookTitle As String = MdiController.GetLocalizedText("CmdOpenFile", "SAVE_INSTANTLOGXLS_TITLE", Nothing)
        key = "XLS"
        settingError = False
        ' Same directory fallback as the text export, using the separate "InstantLogXLS" setting.
        appPath = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "InstantLogXLS", "Directory", settingError)
        If Not IO.Directory.Exists(appPath) Then
            appPath = ""
        End If
        If String.IsNullOrEmpty(appPath) Then
            appPath = Folders.GET_Directory_Data_ECT("") & "\USER\" & AppUtilities.LastStatusText & ".USR"
        End If

        filter = key & "|*." & key & "|*|*.*"
        ' Cancelling closes the workbook without saving and quits Excel, so the filled template is
        ' discarded and the template file itself is left unchanged.
        If DialogModule.SalvaFile(MdiController.ActiveChildForm, FileWorkBookName, FileWorkBookTitle, myfileName, key, filter, appPath, True) = False Then
            'chiudo il workbook senza salvare

            Try
                myWorkBook.Close(False)

            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            myAppXL.Quit()
            Return
        Else

            'salvo il workbook sul file
            Try
                ' Saving under the new name leaves the template untouched. Only then is Excel made
                ' visible, so on success the user sees the filled workbook.
                myWorkBook.SaveAs(FileWorkBookName)
                'visualizzo il workbook
                myAppXL.Visible = True
            Catch ex As Exception
                ' When SaveAs or showing Excel fails, the workbook is closed unsaved, Excel quits
                ' and message 402 is shown. The folder setting below is still stored.
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Try
                    myWorkBook.Close(False)

                Catch ex1 As Exception
                    CommonModuleAC.SuperDebugPrint(ex1.Message)
                End Try
                myAppXL.Quit()

                CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 402, Nothing)
            End Try


            '8.3
            settingError = False
            ' Runs whether or not SaveAs succeeded and stores the folder of the name chosen in the
            ' dialog.
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "InstantLogXLS", "Directory", FileModule.GetPath(FileWorkBookName), settingError, False)


        End If

    End Sub

    ''' <summary>
    ''' Builds a sorted index of recorded controls into entries. Row s holds the write order in
    ''' column 1 and the display index in column 2, and the return value is the number of rows
    ''' including row 0. includeNotEnabled admits displays whose LogEnable is off; includeStrings
    ''' and include64Bit are passed to ShouldLogChannel.
    ''' </summary>
    Public Function BuildLogEntryIndex(ByRef entries As Integer(,), ByVal includeStrings As Boolean, ByVal firstDisplay As Integer, ByVal lastDisplay As Integer, ByVal logKind As Integer, ByVal includeNotEnabled As Boolean, ByVal include64Bit As Boolean) As Integer
        'quest'ultima variabile mi serve per prendere nella lista anche quelle non loggabili

        Dim MyList As New List(Of String)
        Dim s As Integer, quanti As Integer
        Dim lb As Integer = firstDisplay

        Dim item As CtrlWinClass

        For lb = firstDisplay To lastDisplay
            ' Only loaded displays are considered; LogEnable is required unless includeNotEnabled
            ' is True.
            If DisplayState.FormStates(lb).Loaded = True And (DisplayState.FormStates(lb).LogEnable = True Or includeNotEnabled = True) Then
                '8-3 trasformo .StatoLogEnable_StripChart in .LogEnable
                If (DisplayState.DisplayForms(lb).IsFixedArea = True And (logKind = LogModeEnum.FIXEDAREA Or logKind = LogModeEnum.STRIPCHARTSNAPSHOT)) Or (DisplayState.DisplayForms(lb).IsFixedArea = False And Not (logKind = LogModeEnum.FIXEDAREA)) Then

                    ' FIXEDAREA and STRIPCHARTSNAPSHOT accept fixed-area displays, and every kind
                    ' except FIXEDAREA accepts non-fixed ones. STRIPCHARTSNAPSHOT therefore covers
                    ' both, GENERAL, MANUAL and ONE cover only non-fixed displays, and FIXEDAREA
                    ' only fixed ones.
                    For Each item In DisplayState.ControlCache(lb).Values
                        If item.CtrlAggiornabile Then

                            Dim b1 As Boolean = False
                            b1 = ShouldLogChannel(item, includeStrings, include64Bit)
                            If b1 = True Then
                                ' Each entry is a string of fixed-width fields: write order in
                                ' characters 1–4, display index in 5–6, control ID in 7–10, then
                                ' the collection key from character 11. Sorting the strings later
                                ' orders entries by write order, then display, then ID.
                                MyList.Add(StringModule.StriZeri(item.OrdineScritturaPerLogStoreEChart, 4) & StringModule.StriZeri(lb, 2) & StringModule.StriZeri(item.ID, 4) & item.MyKeyInCollection)
                            Else
                                'esco senza considerare la variabile
                            End If
                        End If

                    Next item

                End If


            End If
        Next lb
        ' With no candidates, entries becomes a single empty row 0 and 0 is returned. Callers
        ' looping from 1 to UBound then run zero times.
        If MyList.Count = 0 Then
            ReDim entries(0, 2)
            BuildLogEntryIndex = 0
            Return BuildLogEntryIndex

        End If


        'cerco se per caso tra le variabili ci siano le duplicazioni (deve essere difficile MA POTREBBE ESSERE
        'inoltre cerco di togliere le variabili loggabili considerando lo stesso strumento e stesso keyname

        Dim itemName1 As String
        Dim trovatoDoppione As Boolean, iexclude As Integer, itemSel1 As CtrlWinClass, itemName2 As String,
            itemSel2 As CtrlWinClass

        ' When duplicate removal is switched on, each entry is compared with all earlier ones. A
        ' later entry that duplicates an earlier one is removed, and the whole scan restarts after
        ' every removal.
        If BitSequenceHelper.bRemoveDuplicateChannelsFromRecording Then

            Do

                trovatoDoppione = False

                'confronto ogni elemento con i precedenti

                quanti = MyList.Count

                For s = 2 To quanti

                    ' Characters 11 to 27 hold the collection key. FindCtrlByKey resolves it to
                    ' the control without regard to which display it came from.
                    itemName1 = Mid(MyList(s - 1), 11, 17)
                    'il numero d'ordine della variabile e il numero di window (2 caratteri da 5,2) vengono esclusi:
                    ' dall'11 c'e' la chiave del controllo

                    Dim b1 As Boolean = False
                    itemSel1 = CalibrationWindowLoader.FindCtrlByKey(itemName1, b1)

                    For iexclude = 1 To s - 1
                        itemName2 = Mid(MyList(iexclude - 1), 11, 17)
                        Dim b2 As Boolean = False
                        itemSel2 = CalibrationWindowLoader.FindCtrlByKey(itemName2, b2)

                        ' Two entries count as duplicates when DbMisCompleto_get, the variable
                        ' source and the custom scaling all match. For example, with A, B and A2
                        ' where A2 duplicates A, the comparison at s = 3 removes A2 and keeps A.
                        If itemSel1.DbMisCompleto_get = itemSel2.DbMisCompleto_get And itemSel1.VarAddressAndSize.VarSource = itemSel2.VarAddressAndSize.VarSource And itemSel1.CustomScaling.IsEqual(itemSel2.CustomScaling) Then
                            'eliminare dalla lista il record s

                            MyList.RemoveAt(s - 1)
                            trovatoDoppione = True
                            Exit For

                        End If
                    Next

                    ' Removing an entry shifts the later positions, so the For is left and the Do
                    ' starts again from s = 2. It stops after a full pass without a removal.
                    If trovatoDoppione Then
                        'le posizioni sono ora slittate: ricomincio il confronto

                        Exit For
                    End If
                Next
            Loop Until trovatoDoppione = False

        End If

        ' The sort happens after duplicate removal, so the kept copy is the one that appeared
        ' first in display order, and the final order follows the write-order field.
        MyList.Sort()
        ' Upper bound MyList.Count in the first dimension means rows 1 to Count are filled and row
        ' 0 stays zero. Column 0 is likewise unused.
        ReDim entries(MyList.Count, 2)

        For s = 1 To MyList.Count
            ' Column 1 receives the write order from characters 1–4, which callers pass to
            ' GetCtrlByOrder. Column 2 receives the display index from characters 5–6.
            quanti = Val(Mid(MyList(s - 1), 1, 4))
            lb = Val(Mid(MyList(s - 1), 5, 2))
            entries(s, 1) = quanti
            entries(s, 2) = lb
        Next s


        ' Count + 1 equals the number of rows in entries, counting the unused row 0. For example,
        ' 5 kept entries give rows 0 to 5 and a return value of 6.
        Return MyList.Count + 1

    End Function

    ''' <summary>
    ''' Aligns a line so that the title, underscores and value fill 70 characters, followed by the
    ''' unit with one leading space padded to 10. Title "Speed" with value "120": l0 = 70 − 8 = 62,
    ''' so the title is padded to 67 and the value ends at column 70. When title plus value reach 70
    ''' or more, a single underscore separates them; a 60-character title with a 15-character value
    ''' gives an 85-character body.
    ''' </summary>
    Public Function FormatLogLine(ByVal title As String, ByVal value As String, ByVal unit As String) As String
        Dim l1 As String

        unit = " " & unit

        Dim l0 As Integer = 70 - (Len(title) + Len(value))

        Dim l3 As Integer
        If l0 > 0 Then
            l3 = Len(title) + l0
        Else
            l3 = Len(title) + 1
        End If


        l1 = title.PadRight(l3, "_"c) & value & unit.PadRight(10)


        Return l1
    End Function

    ''' <summary>
    ''' Reprints the fixed-area session's header only when at least one fixed-area display
    ''' qualifies. The session parts, then the scales, then the first rows are written, in that
    ''' order, over all displays.
    ''' </summary>
    Public Sub PrintFixedAreaLog()

        If CountLogDisplays(LogModeEnum.FIXEDAREA) > 0 Then
            FixedAreaLog.AddPartToSession(0, UBound(DisplayState.FormStates))
            'stampo le scale
            FixedAreaLog.Stampa_scale(0, UBound(DisplayState.FormStates))
            'stampo le prime linee
            FixedAreaLog.Stampa_prime_righe_log(0, UBound(DisplayState.FormStates))

        End If

    End Sub

    ''' <summary>
    ''' Same header reprint for the general session, gated on CountLogDisplays(GENERAL).
    ''' </summary>
    Public Sub PrintGeneralLog()


        If CountLogDisplays(LogModeEnum.GENERAL) > 0 Then
            GeneralLog.AddPartToSession(0, UBound(DisplayState.FormStates))
            'stampo le scale
            GeneralLog.Stampa_scale(0, UBound(DisplayState.FormStates))
            'stampo le prime linee
            GeneralLog.Stampa_prime_righe_log(0, UBound(DisplayState.FormStates))

        End If

    End Sub

    ''' <summary>
    ''' Same header reprint for the manual session. Because MANUAL counts like GENERAL, it runs
    ''' whenever at least one loaded, log-enabled non-fixed display qualifies.
    ''' </summary>
    Public Sub PrintManualLog()

        If CountLogDisplays(LogModeEnum.MANUAL) > 0 Then
            ManualLog.AddPartToSession(0, UBound(DisplayState.FormStates))
            'stampo le scale
            ManualLog.Stampa_scale(0, UBound(DisplayState.FormStates))
            'stampo le prime linee
            ManualLog.Stampa_prime_righe_log(0, UBound(DisplayState.FormStates))

        End If

    End Sub


    ''' <summary>
    ''' Refreshes the general status text at most once per new elapsed second. The elapsed time is
    ''' converted from ticks to milliseconds and divided by 1000, and CLng rounds rather than
    ''' truncates: 11.6 s already counts as second 12, so the text updates when that exceeds
    ''' LastLogSecond.
    ''' </summary>
    Public Sub UpdateGeneralLogStatus(tNowLog As Date)
        If CLng((TicksToMilliseconds(tNowLog.Ticks) - TicksToMilliseconds(GeneralLog.InizioLog.Ticks)) / 1000) > GeneralLog.LastLogSecond Then
            Dim quantiSecondi As String = StringModule.NUM_to_STRINGA_decimali((TicksToMilliseconds(tNowLog.Ticks) - TicksToMilliseconds(GeneralLog.InizioLog.Ticks)) / 1000, 3)
            ' Str adds a leading space before positive numbers, which is why the localised labels
            ' are trimmed and the numbers still come out separated. The text shows whole seconds,
            ' the session's row count and the current CountLogDisplays result.
            Dim tempo As String = Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_LOGTIME", Nothing)) & Str(CLng(Val(quantiSecondi))) & ", " & Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_LOGROWS", Nothing)) & Str(GeneralLog.LogRows) & ", " & Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_LOGDISPLAYS", Nothing)) & Str(CountLogDisplays(LogModeEnum.GENERAL))
            ' The trigger result is shown only while trigger mode is enabled; the current interval
            ' is always appended.
            If GeneralLog.triggerModeLogging.Enabled Then tempo &= ", Working = " & GeneralLog.triggerModeLogging.currentResult
            tempo &= ", Current interval = " & GeneralLog.Interval_Condition_Current_Value
            Dim mustUpdateStatusBar As Boolean = False
            ' The status strip is redrawn only when the text changed or a label had to be made
            ' visible, which avoids a repaint on every second.
            If MdiController.MdiForm.SBL_LogGeneraleInfo.Text <> tempo Then
                MdiController.MdiForm.SBL_LogGeneraleInfo.Text = tempo
                mustUpdateStatusBar = True
            End If
            If MdiController.MdiForm.SBL_LogGeneraleInfo.Visible = False Then
                MdiController.MdiForm.SBL_LogGeneraleInfo.Visible = True
                mustUpdateStatusBar = True
            End If
            If MdiController.MdiForm.SBL_LogAutoIco.Visible = False Then
                MdiController.MdiForm.SBL_LogAutoIco.Visible = True
                mustUpdateStatusBar = True
            End If
            If mustUpdateStatusBar Then MdiController.MdiForm.MainStatusStrip.Refresh()
            UpdateLogStripVisibility()
            GeneralLog.LastLogSecond = Val(quantiSecondi)
        End If
    End Sub

    ''' <summary>
    ''' Same once-per-second status update for the fixed-area session, using its own labels and
    ''' icon.
    ''' </summary>
    Public Sub UpdateFixedAreaLogStatus(tNowLog As Date)


        If CLng((TicksToMilliseconds(tNowLog.Ticks) - TicksToMilliseconds(FixedAreaLog.InizioLog.Ticks)) / 1000) > FixedAreaLog.LastLogSecond Then
            Dim quantiSecondi As String = StringModule.NUM_to_STRINGA_decimali((TicksToMilliseconds(tNowLog.Ticks) - TicksToMilliseconds(FixedAreaLog.InizioLog.Ticks)) / 1000, 3)
            Dim tempo As String = Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_LOGTIME", Nothing)) & Str(CLng(Val(quantiSecondi))) & ", " & Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_LOGROWS", Nothing)) & Str(FixedAreaLog.LogRows) & ", " & Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_LOGDISPLAYS", Nothing)) & Str(CountLogDisplays(LogModeEnum.FIXEDAREA))
            If FixedAreaLog.triggerModeLogging.Enabled Then tempo &= ", Working = " & FixedAreaLog.triggerModeLogging.currentResult
            tempo &= ", Current interval = " & FixedAreaLog.Interval_Condition_Current_Value
            Dim mustUpdateStatusBar As Boolean = False
            If MdiController.MdiForm.SBL_LogFixedAreaInfo.Text <> tempo Then
                MdiController.MdiForm.SBL_LogFixedAreaInfo.Text = tempo
                mustUpdateStatusBar = True
            End If
            If MdiController.MdiForm.SBL_LogFixedAreaInfo.Visible = False Then
                MdiController.MdiForm.SBL_LogFixedAreaInfo.Visible = True
                mustUpdateStatusBar = True
            End If
            If MdiController.MdiForm.SBL_LogFixedAreaAutoIco.Visible = False Then
                MdiController.MdiForm.SBL_LogFixedAreaAutoIco.Visible = True
                mustUpdateStatusBar = True
            End If
            If mustUpdateStatusBar Then MdiController.MdiForm.MainStatusStrip.Refresh()
            If mustUpdateStatusBar Then MdiController.MdiForm.MainStatusStrip.Refresh()
            UpdateLogStripVisibility()
            FixedAreaLog.LastLogSecond = Val(quantiSecondi)
        End If
    End Sub

    ''' <summary>
    ''' Brings the log strips' visibility in line with the active flags. The page layout is
    ''' refreshed only when a strip's visibility actually changes.
    ''' </summary>
    Public Sub UpdateLogStripVisibility()
        If MdiController.MdiForm.LogStatusStrip.Visible <> (GeneralLogActive) Or ManualLogActive Then
            MdiController.MdiForm.LogStatusStrip.Visible = (GeneralLogActive) Or ManualLogActive
            MainModule.RefreshPageLayout()
        End If
        ' The separator between the general and manual info labels shows only when both sessions
        ' run.
        MdiController.MdiForm.SBL_LogInfoSeparator.Visible = GeneralLogActive And ManualLogActive

        If Not (MdiController.MdiForm.LogFixedAreaStatusStrip.Visible = (FixedAreaLogActive)) Then
            MdiController.MdiForm.LogFixedAreaStatusStrip.Visible = FixedAreaLogActive
            MainModule.RefreshPageLayout()
        End If

    End Sub

    ''' <summary>
    ''' Same once-per-second update for the manual session. It has no trigger or interval part and
    ''' no icon of its own.
    ''' </summary>
    Public Sub UpdateManualLogStatus(tNowLog As Date)
        If CLng((TicksToMilliseconds(tNowLog.Ticks) - TicksToMilliseconds(ManualLog.InizioLog.Ticks)) / 1000) > ManualLog.LastLogSecond Then
            Dim quantiSecondi As String = StringModule.NUM_to_STRINGA_decimali((TicksToMilliseconds(tNowLog.Ticks) - TicksToMilliseconds(ManualLog.InizioLog.Ticks)) / 1000, 3)
            Dim tempo As String = Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_MANLOGTIME", Nothing)) & Str(CLng(Val(quantiSecondi))) & ", " & Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_MANLOGROWS", Nothing)) & Str(ManualLog.LogRows) & ", " & Trim(MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "STATUSBAR_MANLOGDISPLAYS", Nothing)) & Str(CountLogDisplays(LogModeEnum.MANUAL))
            Dim mustUpdateStatusBar As Boolean = False
            If MdiController.MdiForm.SBL_LogManualeInfo.Text <> tempo Then
                MdiController.MdiForm.SBL_LogManualeInfo.Text = tempo
                mustUpdateStatusBar = True
            End If
            If MdiController.MdiForm.SBL_LogManualeInfo.Visible = False Then
                MdiController.MdiForm.SBL_LogManualeInfo.Visible = True
                mustUpdateStatusBar = True
            End If
            If mustUpdateStatusBar Then MdiController.MdiForm.MainStatusStrip.Refresh()
            UpdateLogStripVisibility()
            ManualLog.LastLogSecond = Val(quantiSecondi)
        End If
    End Sub

    ''' <summary>
    ''' Adds a clickable entry for a finished strip-chart file to the display's snapshot gallery and
    ''' brings the gallery tab to the front. The entry text is the next position number, so with two
    ''' items already present it starts "3) ", followed by the file's time.
    ''' </summary>
    Public Sub AddSnapshotGalleryItem(displayIndex As Integer, snapshotFile As String)

        Dim galleryItem As New DevComponents.DotNetBar.ButtonItem With {.Text = CStr(DisplayState.DisplayForms(displayIndex).ContentPanel.SnapshotsGalleryContainer.SubItems.Count + 1).Trim & ") "}
        Try
            ' When the file's date cannot be read, the error is printed and the entry keeps only
            ' its number.
            galleryItem.Text &= Format(FileDateTime(snapshotFile), "yyyy-MM-dd HH-mm-ss")
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ' The file path travels in Tag; OpenTaggedFile on the display's form handles the click.
        galleryItem.Tag = snapshotFile
        AddHandler galleryItem.Click, AddressOf DisplayState.DisplayForms(displayIndex).OpenTaggedFile
        ' Inserting at position 0 puts the newest snapshot first, while its number still counts up
        ' from the oldest.
        DisplayState.DisplayForms(displayIndex).ContentPanel.SnapshotsGalleryContainer.SubItems.Add(galleryItem, 0)
        DisplayState.DisplayForms(displayIndex).ContentPanel.RollToolBar_R.Height = 150
        DisplayState.DisplayForms(displayIndex).ContentPanel.RollToolBar_R.RecalcLayout()
        DisplayState.DisplayForms(displayIndex).ContentPanel.RollToolBar_R.Refresh()
        DisplayState.DisplayForms(displayIndex).ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Visible = True
        DisplayState.DisplayForms(displayIndex).ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.RaiseClick()
        DisplayState.DisplayForms(displayIndex).ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.RecalcSize()
        DisplayState.DisplayForms(displayIndex).ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Refresh()
        ' The ribbon width is derived from the gallery tab's width after the tab is shown and
        ' resized, leaving a 20-pixel margin.
        DisplayState.DisplayForms(displayIndex).ContentPanel.GalleryRibbonBar.Width = DisplayState.DisplayForms(displayIndex).ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Size.Width - 20
        DisplayState.DisplayForms(displayIndex).ContentPanel.GalleryRibbonBar.RecalcLayout()
        DisplayState.DisplayForms(displayIndex).ContentPanel.GalleryRibbonBar.Refresh()
        DisplayState.DisplayForms(displayIndex).ContentPanel.SnapshotsGalleryContainer.RecalcSize()
        DisplayState.DisplayForms(displayIndex).ContentPanel.SnapshotsGalleryContainer.Refresh()
        DisplayState.DisplayForms(displayIndex).RealTimeStripChartObject.LayoutChart()

    End Sub

    ''' <summary>
    ''' Starts the charting tool with the given arguments only when no window with its title is
    ''' found and its executable exists in the installation Bin folder. A running instance therefore
    ''' does not receive the arguments.
    ''' </summary>
    Public Sub LaunchChartingTool(arguments As String)

        If GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool").ToInt32 = 0 Then

            If IO.File.Exists(Folders.GET_Directory_Installation_ECT("Bin") & "\ECTChartingTool.exe") Then
                GallaNor.ProcessAndWindowModule.ExecProcess(Folders.GET_Directory_Installation_ECT("Bin") & "\ECTChartingTool.exe", arguments, False)
            End If

        End If

    End Sub


    ''' <summary>
    ''' routine di terminazione dei loggs
    ''' </summary>

    Public Sub StopAllLogs()
        ' Stops every running session. Unlike the toggles, it does not lower the remote-session
        ' flag or wait on BitSequenceHelper first, and it also clears and hides each session's
        ' status text.
        If GeneralLogActive Then
            CloseGeneralLogForms()
            GeneralLog.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")
            GeneralLog.Dispose()

            GeneralLog = Nothing
            GeneralLogActive = False
            ClearLogBlink()
            MdiController.MdiForm.SBL_LogGeneraleInfo.Text = ""
            MdiController.MdiForm.SBL_LogGeneraleInfo.Visible = False
            UpdateLogStripVisibility()

        End If

        If FixedAreaLogActive Then
            CloseFixedAreaLogForms()
            FixedAreaLog.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")
            FixedAreaLog.Dispose()

            FixedAreaLog = Nothing
            FixedAreaLogActive = False
            MdiController.MdiForm.SBL_LogFixedAreaInfo.Text = ""
            MdiController.MdiForm.SBL_LogFixedAreaInfo.Visible = False
            UpdateLogStripVisibility()

        End If

        If ManualLogActive Then
            ' The manual record button is disabled before the session is torn down, so it cannot
            ' be used during the close.
            MdiController.MdiForm.SBL_LogManRec.Enabled = False
            MdiController.MdiForm.SBL_LogManRec.Visible = False
            CloseManualLogForms()
            ManualLog.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")
            ManualLog.Dispose()

            ManualLog = Nothing
            ManualLogActive = False
            MdiController.MdiForm.SBL_LogManualeInfo.Text = ""
            MdiController.MdiForm.SBL_LogManualeInfo.Visible = False
            UpdateLogStripVisibility()

        End If
    End Sub


    ''' <summary>
    ''' conversione di tick in millisecondi
    ''' </summary>
    ''' <param name="ticks"></param>
    ''' <returns></returns>

    Public Function TicksToMilliseconds(ByVal ticks As Long) As Long

        ' One tick is 100 ns, so dividing by 10000 gives milliseconds. The Double quotient is
        ' converted back to Long with round-half-to-even: 15000 ticks give 2 and 25000 ticks also
        ' give 2.
        Return ticks / 10000
    End Function


    ''' <summary>
    ''' Loops over the length of LogRowsBuffer, so all three arrays are assumed to have the same
    ''' bounds, which their declarations give them.
    ''' </summary>
    Public Sub InitializeLogRowBuffers()
        Dim lb As Integer
        For lb = 0 To LogRowsBuffer.Length - 1
            LogRowsBuffer(lb) = New List(Of String)
            LogRowsBackup(lb) = New List(Of String)
            LogRowsSpare(lb) = New List(Of String)
        Next

    End Sub


    ''' <summary>
    ''' Sets the manual session's OneSingleRow flag only while that session is both active and
    ''' present; otherwise the request is ignored.
    ''' </summary>
    Public Sub EnableManualSingleRow()
        If ManualLogActive Then
            If (Not ManualLog Is Nothing) Then
                ManualLog.OneSingleRow = True
            End If
        End If

    End Sub



    ''' <summary>
    ''' Decides whether a control is recorded from its type, representation and byte size. Sizes 1,
    ''' 2 and 4 are accepted, and 8 only with include64Bit. Other sizes are rejected, except hex,
    ''' enum and binary representations, which follow includeStrings; ASCII strings follow
    ''' includeStrings whatever their size. Complex buttons are recorded unless their format is "T",
    ''' and operating labels and unlisted types are not recorded.
    ''' </summary>
    Public Function ShouldLogChannel(ctrl As CtrlWinClass, includeStrings As Boolean, include64Bit As Boolean) As Boolean
        Dim result As Boolean = False
        Select Case ctrl.tipo
            Case CtrlTypeEnum.VARIABLE_SWITCH, CtrlTypeEnum.LEVEL_VARIABLE
                Select Case ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                    Case 1, 2, 4
                        result = True
                    Case 8
                        result = include64Bit
                    Case Else
                        result = False
                End Select
            Case CtrlTypeEnum.MEASURE_SWITCH, CtrlTypeEnum.CALIBRATION_VARIABLE, CtrlTypeEnum.CALIBRATION_LABEL
                Select Case ctrl.RepresentationAndControlType
                    Case ECTBlockClass.STRING_ASCII
                        result = includeStrings
                    Case ECTBlockClass.DATA_HEX, ECTBlockClass.STRING_BIN, ECTBlockClass.ENUM_HEX
                        Select Case ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                            Case 1, 2, 4
                                result = True
                            Case 8
                                result = include64Bit
                            Case Else
                                result = includeStrings
                        End Select
                    Case Else
                        Select Case ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                            Case 1, 2, 4
                                result = True
                            Case 8
                                result = include64Bit
                            Case Else
                                result = False
                        End Select
                End Select
            Case CtrlTypeEnum.COMPLEX_VARIABLE_BUTTON
                If Not ctrl.CustomFormat = "T" Then
                    result = True
                End If
            Case CtrlTypeEnum.OPERATING_LABEL

        End Select
        Return result
    End Function
End Module


End Namespace
