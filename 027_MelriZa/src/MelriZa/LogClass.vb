' Runs one data-logging session over a range of display windows. Gestione_Log_Start clears the
' temporary files, reads the setup values and writes the header and column definitions. After
' that, Metodo_verifica_se_effettuare_il_log is called once per sampling cycle to pick the row
' interval, run mid-saves and restarts when due, and sample a row. DB_set_def_log builds each
' acquisition, and Registra_riga_acquisizione applies the trigger windows and the minimum row
' spacing before writing it. Gestione_Log_End assembles the ETL text output from three temporary
' files, has the session object write the EBL and MDF outputs, then deletes the temporaries.
Imports VallaLin
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports DisplayLogging
Imports AppState
Imports ControlConfiguration
Imports App.Devices
Imports BitSequenceConversion
Imports StreamCopy
Imports ZenmeRix
Imports Dialogs

Namespace MelriZa

''' <summary>
''' One instance is reused across Start/End cycles: Gestione_Log_Start replaces LoggerSessione and
''' resets the counters and buffers each time. Dispose releases the current session and empties the
''' pre- and post-trigger buffers.
''' </summary>
Public Class LogClass
    Implements IDisposable
    Protected disposed As Boolean = False
    Private SezioneLog As String '"Login_ECT_Logs" o "Manual_ECT_Logs"
    ''' <summary>
    ''' Recreated on every Gestione_Log_Start. It holds the parts, the channel table, the temp value
    ''' arrays and the session dates. A final save disposes it unless its saving worker is still
    ''' busy.
    ''' </summary>
    Private LoggerSessione As LoggerSessionClass
    ''' <summary>
    ''' Time the alternative-interval condition was last true. While the current time is within
    ''' triggerModeLoggingAlternativeInterval_sAfter seconds of it, the alternative interval stays
    ''' in force even though the condition has gone false.
    ''' </summary>
    Private TriggerWindow_LastResultTime As DateTime
    ''' <summary>
    ''' Timestamp of the last row actually written. Every spacing test on buffered or new rows
    ''' measures from this value.
    ''' </summary>
    Private LastLoggedRowTime As DateTime
    ''' <summary>
    ''' Holds the interval in milliseconds that was in force at the last write, not a tick count.
    ''' When the current interval is smaller than this, the post-trigger buffer is replayed.
    ''' </summary>
    Private Triggerwindow_latestWriteTicks As Long
    ''' <summary>
    ''' Suffix for the next mid-save, flipped between estensioneParte1 and estensioneParte2 after
    ''' each one. Each mid-save therefore overwrites the file from two saves earlier and leaves the
    ''' most recent copy untouched.
    ''' </summary>
    Private estensioneParteCorrente As String
    Private estensioneParte1 As String = "_A"
    Private estensioneParte2 As String = "_B"
    ''' <summary>
    ''' Forces the next cycle through the consolidation gate and the trigger test, and skips
    ''' autosave, restart and the pre-trigger replay. The spacing test still applies.
    ''' Registra_riga_acquisizione resets it at the end of every call.
    ''' </summary>
    Public OneSingleRow As Boolean
    ''' <summary>
    ''' Chooses the temporary folder, file prefix, settings section, trigger handling and which
    ''' display windows contribute columns.
    ''' </summary>
    Public MYLOGMODE As LogModeEnum

    ''' <summary>
    ''' Acquisitions seen while the trigger test fails, newest at index 0. The list is trimmed to
    ''' the last triggerModeLogging_sBefore seconds and replayed oldest first when recording
    ''' resumes.
    ''' </summary>
    Private PreTriggerAcquisizioni As List(Of Acquisizione) = New List(Of Acquisizione)
    ''' <summary>
    ''' Acquisitions that passed the trigger test but were too close to the previous written row,
    ''' newest at index 0. They are written only when the effective interval shrinks, and the list
    ''' is cleared after any normal write.
    ''' </summary>
    Private PostTriggerAcquisizioni As List(Of Acquisizione) = New List(Of Acquisizione)

    ''' <summary>
    ''' Output format switches read at start. If all three are off, EBL alone is turned on. Every
    ''' ETL writer helper does nothing while LogEtlChecked is False.
    ''' </summary>
    Private LogEblChecked As Boolean
    Private LogEtlChecked As Boolean
    Private LogMdfChecked As Boolean
    Private MDFExtension As String
    ''' <summary>
    ''' Time of the last mid-save; the next one is due when AutoSaveIntervalValue seconds have
    ''' passed since then.
    ''' </summary>
    Private LastLogTime As DateTime
    ''' <summary>
    ''' Time of the last stop-and-restart, compared with StopAndRestartIntervalValue seconds.
    ''' </summary>
    Private RestartTime As DateTime
    ''' <summary>
    ''' False until the first row is written. That write moves InizioLog to the row's timestamp, so
    ''' relative time columns start at 0.000.
    ''' </summary>
    Private ConsolidationInizialeEseguita As Boolean
    ''' <summary>
    ''' Set to Now at start, then moved to the first written row's time. It is the zero point for
    ''' relative time columns and the timestamp in suffixed file names. It also drives the search
    ''' for leftover mid-save files.
    ''' </summary>
    Public InizioLog As DateTime
    ''' <summary>
    ''' Minimum spacing between written rows in milliseconds, from LogTimeValue seconds.
    ''' ConsolidationTimeAlternative is the same for the alternative interval.
    ''' </summary>
    Private ConsolidationTime As Long
    Private ConsolidationTimeAlternative As Long
    ''' <summary>
    ''' 0 writes seconds elapsed since InizioLog in the time column; 1 writes an absolute timestamp.
    ''' </summary>
    Private TimeColumnDataTypeValue As Integer
    ''' <summary>
    ''' Time of the last pass through the consolidation gate in
    ''' Metodo_verifica_se_effettuare_il_log.
    ''' </summary>
    Private LastConsolidationTime As DateTime
    ''' <summary>
    ''' Seconds between mid-saves; 0 or less disables them. StopAndRestartIntervalValue works the
    ''' same way for splitting.
    ''' </summary>
    Public AutoSaveIntervalValue As Double
    Public StopAndRestartIntervalValue As Double
    ''' <summary>
    ''' Row interval in seconds, clamped at start between the fast poll interval and 60000.
    ''' LogAlternativeTimeValue is the same for the alternative interval.
    ''' </summary>
    Private LogTimeValue As Double
    Private LogAlternativeTimeValue As Double
    Private IncludeIDCANInNamesValue As Boolean
    Private LogDescription As String
    Private TimeColumnPresence As Boolean
    ''' <summary>
    ''' 0 names channels by custom title, 1 by factory name. Memory controls always use the custom
    ''' title.
    ''' </summary>
    Private CustomTitleAsChannelNameValue As Integer
    Private DeviceNameAsPrefixToChannelNameValue As Integer
    ''' <summary>
    ''' True inside Gestione_Log_Start until the scaling and title rows exist. DB_set_def_log
    ''' refuses rows while it is set, so no data row can precede the column definitions.
    ''' </summary>
    Private InitialLogRowFromNonRunningState As Boolean
    ''' <summary>
    ''' When True, a plain final save opens a save dialog for each enabled output.
    ''' </summary>
    Private RandomFileName As Boolean
    ''' <summary>
    ''' Target where the complete ETL is assembled at final save before being moved to its final
    ''' name.
    ''' </summary>
    Private FullFileNameTMPUnderExecution_With_Path As String
    ''' <summary>
    ''' Header temporary file, holding the per-window header blocks and the description.
    ''' </summary>
    Private FullFileNameETL_With_Path As String
    ''' <summary>
    ''' Data temporary file, holding the scaling block, title rows and every data row. WriterETL
    ''' appends to it while logging.
    ''' </summary>
    Private FullFileNameTMPReadyForMove_With_Path As String
    ''' <summary>
    ''' Single writer reopened on different temporary files in turn. It is opened only when
    ''' LogEtlChecked is True, so with ETL off it can stay Nothing.
    ''' </summary>
    Private WriterETL As IO.StreamWriter
    Private LogSoundValue As Boolean
    ''' <summary>
    ''' Text that replaces ';' (and ',' in scaling names) inside names and units, so they can't
    ''' split the separated fields.
    ''' </summary>
    Private StringFieldSeparator As String
    ''' <summary>
    ''' Rows start at 1. In every scan, column 2 is compared with the display window index and
    ''' column 1 is passed to GetCtrlByOrder together with it.
    ''' </summary>
    Private LogChannelIndexes(,) As Int32
    Public LastLogSecond As Int64
    ''' <summary>
    ''' Rows written in this session. While it is 0, the next row bypasses the spacing test and a
    ''' final save writes no files.
    ''' </summary>
    Public LogRows As Int64
    ''' <summary>
    ''' Trigger result from the previous sample, used to detect rising and falling edges in
    ''' DB_set_def_log.
    ''' </summary>
    Public CondizionetriggerPerLoggare_memorizzata As Boolean
    ''' <summary>
    ''' Condition that gates row recording when Enabled. If its channel list can't be resolved at
    ''' start, Enabled is turned off.
    ''' </summary>
    Public triggerModeLogging As CalculatedChannel
    ''' <summary>
    ''' Time of the last acquisition that passed the trigger test; the post-trigger window of
    ''' triggerModeLogging_sAfter seconds runs from here.
    ''' </summary>
    Public triggerModeLogging_LastGoodResultTime As DateTime
    ''' <summary>
    ''' Seconds of history kept in the pre-trigger buffer.
    ''' </summary>
    Public triggerModeLogging_sBefore As Double
    ''' <summary>
    ''' When True, once any row has been logged, every later acquisition passes the trigger test.
    ''' </summary>
    Public triggerModeLogging_forEver As Boolean
    Public triggerModeLogging_sAfter As Double
    Public triggerModeAlternativeInterval_AlternativeInterval As Double
    ''' <summary>
    ''' While its condition is true, or was true within triggerModeLoggingAlternativeInterval_sAfter
    ''' seconds, ConsolidationTimeAlternative replaces ConsolidationTime.
    ''' </summary>
    Public triggerModeAlternativeInterval As CalculatedChannel
    Public triggerModeLoggingAlternativeInterval_sAfter As Double
    ''' <summary>
    ''' Interval in milliseconds chosen by the latest Metodo_verifica_se_effettuare_il_log call.
    ''' </summary>
    Public Interval_Condition_Current_Value As Double

    ''' <summary>
    ''' Adds a part to the current session for the window range, using the same LogChannelIndexes
    ''' table as the existing parts.
    ''' </summary>
    Public Sub AddPartToSession(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32)
        LoggerSessione.AddPart(primafinestra, ultimafinestra, LogChannelIndexes)
    End Sub

    ''' <summary>
    ''' Per-cycle entry point: chooses the row interval, runs a mid-save or a stop-and-restart when
    ''' due, then samples through DB_set_def_log. It returns that call's result, which is whether
    ''' the acquisition passed the trigger test. The result stays True only when the consolidation
    ''' gate is not passed.
    ''' </summary>
    Function Metodo_verifica_se_effettuare_il_log(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32) As Boolean
        Dim Metodo_verifica_se_effettuare_il_log_value As Boolean
        Metodo_verifica_se_effettuare_il_log_value = True
        Dim ThisDateTime As DateTime
        ' One clock reading is used for every comparison in this cycle and for the timestamp of
        ' the row.
        ThisDateTime = Now

        Dim ActualInterval As Int64
        Dim MinimumElapsed As Int64 = 0
        ' Without the alternative condition, the normal interval always applies.
        If triggerModeAlternativeInterval.Enabled = False Then
            ActualInterval = ConsolidationTime
        Else
            ' Condition true now: use the alternative interval and restart its hold window from
            ' this cycle.
            If triggerModeAlternativeInterval.GetCalculatedChannelBooleanResult("") Then
                ActualInterval = ConsolidationTimeAlternative
                TriggerWindow_LastResultTime = ThisDateTime
            Else
                Dim delta As Double
                ' Example: condition last true at 10,000 ms, now 13,000 ms, sAfter 5 s: 3,000 <=
                ' 5,000, so the alternative interval is kept. At 16,000 ms the delta is 6,000 and
                ' the normal interval returns.
                delta = LogManager.TicksToMilliseconds(ThisDateTime.Ticks) - LogManager.TicksToMilliseconds(TriggerWindow_LastResultTime.Ticks)
                If delta <= triggerModeLoggingAlternativeInterval_sAfter * 1000 Then
                    ActualInterval = ConsolidationTimeAlternative
                Else
                    ActualInterval = ConsolidationTime
                End If
            End If
        End If
        Interval_Condition_Current_Value = ActualInterval

        ' Example: AutoSaveIntervalValue 300 means a mid-save once 300,000 ms have passed since
        ' LastLogTime. Single-row requests never trigger one.
        If Not OneSingleRow And AutoSaveIntervalValue > 0 Then
            If LogManager.TicksToMilliseconds(ThisDateTime.Ticks) - LogManager.TicksToMilliseconds(LastLogTime.Ticks) >= AutoSaveIntervalValue * 1000 Then
                Gestione_Log_Mid_Save(primafinestra, ultimafinestra)
                LastLogTime = ThisDateTime
            End If
        End If

        If Not OneSingleRow And StopAndRestartIntervalValue > 0 Then
            ' Splits the log: the end with Splitted True increments the slot index and saves under
            ' an _F suffix. A new session then starts with the parameters stored for this mode.
            ' RestartTime is set after the start because the start sets it to InizioLog.
            If LogManager.TicksToMilliseconds(ThisDateTime.Ticks) - LogManager.TicksToMilliseconds(RestartTime.Ticks) >= StopAndRestartIntervalValue * 1000 Then
                Gestione_Log_End(primafinestra, ultimafinestra, True)
                Gestione_Log_Start(LogManager.LogParametersByDisplay(MYLOGMODE), primafinestra, ultimafinestra)
                RestartTime = ThisDateTime
            End If
        End If

        ' MinimumElapsed is 0, so this gate passes whenever the clock has not gone backward. Row
        ' spacing is applied later against ActualInterval.
        If LogManager.TicksToMilliseconds(ThisDateTime.Ticks) - LogManager.TicksToMilliseconds(LastConsolidationTime.Ticks) >= MinimumElapsed Or OneSingleRow Then
            LastConsolidationTime = ThisDateTime
            Metodo_verifica_se_effettuare_il_log_value = DB_set_def_log(ThisDateTime, primafinestra, ultimafinestra, ActualInterval)
        End If
        Return Metodo_verifica_se_effettuare_il_log_value
    End Function
    ''' <summary>
    ''' The save must come before the stop, because the stop deletes the temporary files the save
    ''' assembles the ETL from. The ByRef names receive the EBL and MDF paths the save computes.
    ''' </summary>
    Sub Gestione_Log_End(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32, Splitted As Boolean, Optional ByRef SavedEBLFileName As String = "", Optional ByRef SavedMDFFileName As String = "")
        Gestione_Log_Save(primafinestra, ultimafinestra, "", SavedEBLFileName, SavedMDFFileName, False, Splitted)
        Gestione_Log_Stop(primafinestra)
    End Sub
    ''' <summary>
    ''' Saves an intermediate copy under the current _A/_B suffix. MidSave True limits the save to
    ''' the EBL through the session's saving worker. The ETL data file is then reopened because the
    ''' save closed WriterETL, and the suffix flips for the next call.
    ''' </summary>
    Sub Gestione_Log_Mid_Save(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32)
        Dim NomefileEBLDaSalvare As String = ""
        Dim NomefileMDFDaSalvare As String = ""
        Gestione_Log_Save(primafinestra, ultimafinestra, estensioneParteCorrente, NomefileEBLDaSalvare, NomefileMDFDaSalvare, True, False)
        Gestione_Log_Reopen_ETL()

        ' Sound playback errors are only printed, so a missing device never interrupts logging.
        If LogSoundValue Then
            Try
                My.Computer.Audio.Play(My.Resources.Save, AudioPlayMode.Background)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
        If estensioneParteCorrente = estensioneParte1 Then
            estensioneParteCorrente = estensioneParte2
        Else
            estensioneParteCorrente = estensioneParte1
        End If

    End Sub
    ''' <summary>
    ''' Append mode keeps the rows already written before the mid-save and lets new rows follow them
    ''' in the same data file.
    ''' </summary>
    Sub Gestione_Log_Reopen_ETL()
        Reopen_Logger(WriterETL, FullFileNameTMPReadyForMove_With_Path, OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)
    End Sub

    ''' <summary>
    ''' Computes output paths and writes the enabled outputs. MidSave writes only the EBL through
    ''' the saving worker and keeps the session alive. Splitted replaces Suffix with _F and the next
    ''' slot number and records each name for later renumbering. An empty Suffix names files by the
    ''' current time, any other suffix by InizioLog.
    ''' </summary>
    Sub Gestione_Log_Save(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32, Suffix As String, Optional ByRef SavedEBLFileName As String = "", Optional ByRef SavedMDFFileName As String = "", Optional MidSave As Boolean = False, Optional Splitted As Boolean = False)
        Dim PercorsoDefault As String

        Dim FileNameETLwithoutPath As String
        Dim FileNameEBLwithoutPath As String
        Dim FileNameMDFwithoutPath As String

        Dim FullFileNameETL As String
        Dim FullFileNameEBL As String
        Dim FullFileNameMDF As String
        ' Example: slot index 2 becomes 3 and Suffix becomes "_F3"; the caller's suffix is
        ' discarded.
        If Splitted Then
            LogManager.LogSlotIndexes(MYLOGMODE) += 1
            Suffix = "_F" & CStr(LogManager.LogSlotIndexes(MYLOGMODE)).Trim()
        End If

        ' Closes the data writer so the data file can be read for copying. A caller that keeps
        ' logging has to reopen it, as Gestione_Log_Mid_Save does.
        Close_Logger(WriterETL)

        ' ETL assembly, skipped on mid-saves. The header file is copied, then the first
        ' acquisition time is appended. The data file follows, copied byte for byte, and the last
        ' acquisition time closes it.
        If LogEtlChecked And Not MidSave Then
            If IO.File.Exists(FullFileNameTMPUnderExecution_With_Path) Then
                Try
                    IO.File.Delete(FullFileNameTMPUnderExecution_With_Path)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            ' File.Copy without overwrite fails if the target exists, which is why the old
            ' assembly file is deleted just above.
            IO.File.Copy(FullFileNameETL_With_Path, FullFileNameTMPUnderExecution_With_Path)

            Reopen_Logger(WriterETL, FullFileNameTMPUnderExecution_With_Path, OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)
            ETLLogPrintLine(WriterETL, " ")
            ' The session start date is written as month/day/year and 24-hour time.
            ETLLogPrintLine(WriterETL, "First Acquisition Time : " & CommonHelpers.FormatValue(Me.LoggerSessione.Sessione_DataInizioSessione, "MMM/dd/yyyy") & " , " & CommonHelpers.FormatValue(Me.LoggerSessione.Sessione_DataInizioSessione, "HH:mm:ss"))
            Close_Logger(WriterETL)

            ' Copying raw bytes appends the data file exactly as written, after the header and the
            ' first-time line.
            Dim BinaryReadersource As New IO.BinaryReader(New IO.FileStream(FullFileNameTMPReadyForMove_With_Path, IO.FileMode.Open, IO.FileAccess.Read))
            Dim BinaryWriterDestination As New IO.BinaryWriter(New IO.FileStream(FullFileNameTMPUnderExecution_With_Path, IO.FileMode.Append, IO.FileAccess.Write))
            AppUtilities.CopyStreamFromReader(BinaryReadersource, BinaryWriterDestination)
            BinaryReadersource.Close()
            BinaryWriterDestination.Close()

            Reopen_Logger(WriterETL, FullFileNameTMPUnderExecution_With_Path, OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)
            ETLLogPrintLine(WriterETL, " ")
            ' Sessione_DataFineSessione starts equal to the start date and is updated as rows are
            ' written, so it marks the last written row.
            ETLLogPrintLine(WriterETL, "Last Acquisition Time : " & CommonHelpers.FormatValue(Me.LoggerSessione.Sessione_DataFineSessione, "MMM/dd/yyyy") & " , " & CommonHelpers.FormatValue(Me.LoggerSessione.Sessione_DataFineSessione, "HH:mm:ss"))
            Close_Logger(WriterETL)
        End If 'LogEtlChecked

        ' Fallback folder under the data directory, named after the current status text with a
        ' .USR ending. It is used when no saved directory exists.
        PercorsoDefault = Folders.GET_Directory_Data_ECT("") & "\USER\" & AppUtilities.LastStatusText & ".USR"
        ' All three names come from the same timestamp rule, so outputs of one save share a base
        ' name and differ only by extension.
        FileNameETLwithoutPath = Suggerisci_Nomefile("ETL", Suffix)
        FileNameEBLwithoutPath = Suggerisci_Nomefile("EBL", Suffix)
        FileNameMDFwithoutPath = Suggerisci_Nomefile(MDFExtension, Suffix)

        ' Snapshots go into a SNAPSHOTS subfolder. If it can't be created, they go directly into
        ' the fallback folder.
        If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
            If Not System.IO.Directory.Exists(PercorsoDefault & "\SNAPSHOTS") Then
                Try
                    System.IO.Directory.CreateDirectory(PercorsoDefault & "\SNAPSHOTS")
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            If System.IO.Directory.Exists(PercorsoDefault & "\SNAPSHOTS") Then
                FullFileNameETL = PercorsoDefault & "\SNAPSHOTS\" & FileNameETLwithoutPath
                FullFileNameEBL = PercorsoDefault & "\SNAPSHOTS\" & FileNameEBLwithoutPath
                FullFileNameMDF = PercorsoDefault & "\SNAPSHOTS\" & FileNameMDFwithoutPath
            Else
                FullFileNameETL = PercorsoDefault & "\" & FileNameETLwithoutPath
                FullFileNameEBL = PercorsoDefault & "\" & FileNameEBLwithoutPath
                FullFileNameMDF = PercorsoDefault & "\" & FileNameMDFwithoutPath
            End If

        Else
            Dim PercorsoCaricato As String
            ' Other modes use the directory last saved under SezioneLog, but only if it still
            ' exists on disk.
            PercorsoCaricato = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, SezioneLog, "Directory", False)
            If System.IO.Directory.Exists(PercorsoCaricato) Then PercorsoDefault = PercorsoCaricato
            FullFileNameETL = PercorsoDefault & "\" & FileNameETLwithoutPath
            FullFileNameEBL = PercorsoDefault & "\" & FileNameEBLwithoutPath
            FullFileNameMDF = PercorsoDefault & "\" & FileNameMDFwithoutPath
        End If

        ' These outputs are assigned before the zero-row check, so they hold the computed paths
        ' even when no file is written.
        SavedEBLFileName = FullFileNameEBL
        SavedMDFFileName = FullFileNameMDF

        ' No rows logged: every name is blanked, so none of the write blocks below runs.
        If LogRows = 0 Then
            FullFileNameETL = ""
            FileNameETLwithoutPath = ""
            FullFileNameEBL = ""
            FileNameEBLwithoutPath = ""
            FullFileNameMDF = ""
            FileNameMDFwithoutPath = ""
        Else
            ' Interactive naming happens only on a plain final save, and only when
            ' BriraLix.GetFreezeRayStatus() returns False. A cancelled dialog blanks that format's
            ' name, which skips it below.
            If RandomFileName And Not MidSave And Not Splitted And Not BriraLix.GetFreezeRayStatus() Then
                If LogEtlChecked And Not MidSave Then
                    If Not GallaNor.DialogModule.SalvaFile(MdiController.ActiveChildForm, FullFileNameETL, MdiController.GetLocalizedText("CmdOpenFile", "SAVE_LOG_TITLE", Nothing), FileNameETLwithoutPath, "ETL", "", PercorsoDefault, True) Then
                        FullFileNameETL = ""
                        FileNameETLwithoutPath = ""
                    End If
                End If

                If LogEblChecked Then
                    If Not GallaNor.DialogModule.SalvaFile(MdiController.ActiveChildForm, FullFileNameEBL, MdiController.GetLocalizedText("CmdOpenFile", "SAVE_LOG_TITLE", Nothing), FileNameEBLwithoutPath, "EBL", "", PercorsoDefault, True) Then
                        FullFileNameEBL = ""
                        FileNameEBLwithoutPath = ""
                    End If
                End If

                If LogMdfChecked And Not MidSave Then
                    If Not GallaNor.DialogModule.SalvaFile(MdiController.ActiveChildForm, FullFileNameMDF, MdiController.GetLocalizedText("CmdOpenFile", "SAVE_LOG_TITLE", Nothing), FileNameMDFwithoutPath, MDFExtension, "", PercorsoDefault, True) Then
                        FullFileNameMDF = ""
                        FileNameMDFwithoutPath = ""
                    End If
                End If
            End If
        End If

        ' Final ETL: remember its folder for the next session (snapshots and split parts
        ' excluded). Replace any existing file, then move the assembled temporary file into place.
        If LogEtlChecked And FullFileNameETL <> "" And Not MidSave Then
            Select Case MYLOGMODE
                Case LogModeEnum.STRIPCHARTSNAPSHOT
                Case Else
                    If Not MidSave And Not Splitted Then
                        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, SezioneLog, "Directory", FileModule.GetPath(FullFileNameETL), False, False)
                        Try
                            RegistryUtilityModule.SetECTClientSettingRegistryValue("LogDirectory", FileModule.GetPath(FullFileNameETL))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                    End If
            End Select


            If System.IO.File.Exists(FullFileNameETL) Then
                Try
                    System.IO.File.Delete(FullFileNameETL)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            ' If the move fails, the assembled file is moved into the system temp folder under the
            ' final file name, replacing any older copy there.
            Try
                System.IO.File.Move(FullFileNameTMPUnderExecution_With_Path, FullFileNameETL)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Dim FileNameTMP As String
                FileNameTMP = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(FullFileNameETL))
                If System.IO.File.Exists(FileNameTMP) Then
                    Try
                        System.IO.File.Delete(FileNameTMP)
                    Catch exDelete As Exception
                        SuperDebugPrint(exDelete.Message)
                    End Try
                End If
                Try
                    System.IO.File.Move(FullFileNameTMPUnderExecution_With_Path, FileNameTMP)
                Catch exMove As Exception
                    SuperDebugPrint(exMove.Message)
                End Try
            End Try

            ' Split parts are collected per mode so the final unsplit save can renumber them.
            If Splitted Then LogManager.LogRowsBuffer(MYLOGMODE).Add(FullFileNameETL)
            ' Runs the renaming and leftover cleanup for the ETL, which acts only in GENERAL mode
            ' and only on final saves.
            EliminoFileTemporaneiERinominoFileIntermedi(FullFileNameETL, PercorsoDefault, MidSave, Splitted, LogManager.LogRowsBuffer(MYLOGMODE))

        End If

        ' Mid-saves enter this block even when EBL output is off, because a mid-save always
        ' produces an EBL copy.
        If (LogEblChecked Or MidSave) And FullFileNameEBL <> "" Then
            ' Pending data is flushed into the session before any binary file is produced from it.
            Me.LoggerSessione.FlushThemAll()
            If MidSave Then
                ' The mid-save path only hands the target to the session's saving worker. The
                ' final-save path below writes the whole file directly.
                Me.LoggerSessione.PrepareSavingWorker(FullFileNameEBL)
            Else
                If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
                    ' Snapshots refresh channel minimum and maximum from the display limits before
                    ' writing.
                    Ridefinisci_min_max_per_stripchart(primafinestra, ultimafinestra)
                End If
                ' A failed write is retried once in the system temp folder under the same file
                ' name, after removing a stale file there.
                If Not Me.LoggerSessione.ScriviFileBinarioComplessivo(FullFileNameEBL) Then
                    Dim FileNameTMP As String
                    FileNameTMP = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(FullFileNameEBL))
                    If System.IO.File.Exists(FileNameTMP) Then
                        Try
                            System.IO.File.Delete(FileNameTMP)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                    FullFileNameEBL = FileNameTMP
                    Me.LoggerSessione.ScriviFileBinarioComplessivo(FullFileNameEBL)
                End If

                ' Final EBL names are recorded per mode like the ETL ones, then renamed and
                ' cleaned the same way.
                If Splitted Then LogManager.LogRowsBackup(MYLOGMODE).Add(FullFileNameEBL)
                EliminoFileTemporaneiERinominoFileIntermedi(FullFileNameEBL, PercorsoDefault, MidSave, Splitted, LogManager.LogRowsBackup(MYLOGMODE))
                ' The save folder is remembered per mode, each mode in its own settings section
                ' and registry value. Snapshots remember nothing, and split or mid-saves change no
                ' setting.
                Select Case MYLOGMODE
                    Case LogModeEnum.STRIPCHARTSNAPSHOT

                    Case LogModeEnum.MANUAL
                        If Not MidSave And Not Splitted Then
                            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "ManualLog", "Directory", FileModule.GetPath(FullFileNameEBL), False, False)
                            Try
                                RegistryUtilityModule.SetECTClientSettingRegistryValue("ManualLogDirectory", FileModule.GetPath(FullFileNameEBL))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try

                        End If
                    Case LogModeEnum.FIXEDAREA
                        If Not MidSave And Not Splitted Then
                            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "Directory", FileModule.GetPath(FullFileNameEBL), False, False)
                            Try
                                RegistryUtilityModule.SetECTClientSettingRegistryValue("BackGroundLogDirectory", FileModule.GetPath(FullFileNameEBL))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try

                        End If
                    Case Else
                        If Not MidSave And Not Splitted Then
                            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "Directory", FileModule.GetPath(FullFileNameEBL), False, False)
                            Try
                                RegistryUtilityModule.SetECTClientSettingRegistryValue("LogDirectory", FileModule.GetPath(FullFileNameEBL))
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try

                        End If
                End Select

            End If
        End If


        ' MDF follows the same steps as the final EBL: flush, optional snapshot limits, write with
        ' temp-folder fallback, split bookkeeping, renumbering and folder memory. It never runs on
        ' a mid-save.
        If LogMdfChecked And FullFileNameMDF <> "" And Not MidSave Then
            Me.LoggerSessione.FlushThemAll()
            If MidSave Then
                Me.LoggerSessione.ScriviFileMDFComplessivo(FullFileNameMDF)
            Else
                If MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT Then
                    Ridefinisci_min_max_per_stripchart(primafinestra, ultimafinestra)
                End If
                If Not Me.LoggerSessione.ScriviFileMDFComplessivo(FullFileNameMDF) Then
                    Dim FileNameTMP As String
                    FileNameTMP = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(FullFileNameMDF))
                    If System.IO.File.Exists(FileNameTMP) Then
                        Try
                            System.IO.File.Delete(FileNameTMP)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                    FullFileNameMDF = FileNameTMP
                    Me.LoggerSessione.ScriviFileMDFComplessivo(FullFileNameMDF)
                End If

                If Splitted Then LogManager.LogRowsSpare(MYLOGMODE).Add(FullFileNameMDF)
                ' Split MDF names go into their own per-mode list, separate from the ETL and EBL
                ' lists.
                EliminoFileTemporaneiERinominoFileIntermedi(FullFileNameMDF, PercorsoDefault, MidSave, Splitted, LogManager.LogRowsSpare(MYLOGMODE))
            End If
            Select Case MYLOGMODE
                Case LogModeEnum.STRIPCHARTSNAPSHOT

                Case LogModeEnum.MANUAL
                    If Not MidSave And Not Splitted Then
                        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "ManualLog", "Directory", FileModule.GetPath(FullFileNameMDF), False, False)
                        Try
                            RegistryUtilityModule.SetECTClientSettingRegistryValue("ManualLogDirectory", FileModule.GetPath(FullFileNameMDF))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                    End If
                Case LogModeEnum.FIXEDAREA
                    If Not MidSave And Not Splitted Then
                        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "Directory", FileModule.GetPath(FullFileNameMDF), False, False)
                        Try
                            RegistryUtilityModule.SetECTClientSettingRegistryValue("BackGroundLogDirectory", FileModule.GetPath(FullFileNameMDF))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                    End If
                Case Else
                    If Not MidSave And Not Splitted Then
                        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "Directory", FileModule.GetPath(FullFileNameMDF), False, False)
                        Try
                            RegistryUtilityModule.SetECTClientSettingRegistryValue("LogDirectory", FileModule.GetPath(FullFileNameMDF))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                    End If
            End Select
        End If

        ' After a final save, the session is disposed unless its saving worker is still writing an
        ' earlier mid-save. A mid-save keeps the session for further rows.
        If Not MidSave Then
            If Not LoggerSessione Is Nothing Then
                If LoggerSessione.SavingWorkerISBusy() Then
                    'attende che finisca l'ultimo salvataggio
                Else
                    Try
                        LoggerSessione.Dispose()
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only in GENERAL mode and only on final saves. At the last unsplit save, the parts
    ''' listed in SplittedFileList are renamed to the final file's base name plus a zero-padded _F
    ''' number, and the final file takes the next number. Every final save also deletes this
    ''' session's leftover _A/_B mid-save files of the same extension.
    ''' </summary>
    Sub EliminoFileTemporaneiERinominoFileIntermedi(ByVal fullfilename As String, ByVal PercorsoDefault As String, MidSave As Boolean, Splitted As Boolean, SplittedFileList As List(Of String))
        Dim MyFileExtension As String = IO.Path.GetExtension(fullfilename).Replace(".", "")
        Dim RootMyFileNaked As String
        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                RootMyFileNaked = "LOG"
            Case Else
                Exit Sub
        End Select


        If Not MidSave Then
            'elimina i nomi File splittati senza suffisso
            'esempio di vecchio nomefile con numerazione :Pi_RX_X_BACKGROUNDLOG20200302111022_A_F001.EBL
            Dim digits As Integer = CStr(LogManager.LogSlotIndexes(MYLOGMODE)).Trim().Length
            Dim CartellaFile As String = IO.Path.GetDirectoryName(fullfilename)
            Dim NomeFileSenzaEstensione As String = IO.Path.GetFileNameWithoutExtension(fullfilename)
            If Not Splitted Then

                Dim searchpattern As String = RootMyFileNaked
                ' Only files starting with the GENERAL prefix and having this extension are
                ' candidates, and only those listed in SplittedFileList are renamed.
                Dim nomifiles() As String = IO.Directory.GetFiles(PercorsoDefault, searchpattern & "*." & MyFileExtension)
                For i As Integer = 0 To nomifiles.Length - 1
                    Try
                        Dim nomefileNudo As String = System.IO.Path.GetFileNameWithoutExtension(nomifiles(i))
                        If SplittedFileList.Contains(nomifiles(i)) Then
                            ' A part name like LOG<stamp>_F3 splits into exactly two pieces.
                            ' Dropping the first character of the second piece gives "3", so with
                            ' width 2 the file becomes <final base name>_F03.
                            Dim ar() As String = nomefileNudo.Split("_"c)
                            If ar.Length = 2 Then
                                Dim secondpart As String = ar(1)
                                Dim suffix As String = secondpart.Substring(1, secondpart.Length - 1)
                                Dim NewSuffix As String = "_F" & suffix.Trim().PadLeft(digits, "0"c)
                                Dim NomefileNew As String = CartellaFile & "\" & NomeFileSenzaEstensione & NewSuffix & "." & MyFileExtension
                                If nomifiles(i) <> NomefileNew Then
                                    ' An existing file with the target name is removed first so
                                    ' the move can't fail on it.
                                    If IO.File.Exists(NomefileNew) Then
                                        IO.File.Delete(NomefileNew)
                                    End If
                                    Try
                                        IO.File.Move(nomifiles(i), NomefileNew)
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                    End Try
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Next
                ' Example: after three split parts (slot 3), the final file itself is renamed
                ' <final base name>_F4, continuing the sequence.
                If LogManager.LogSlotIndexes(MYLOGMODE) > 0 Then
                    Dim overgo As String = fullfilename
                    Dim newone As String = CartellaFile & "\" & NomeFileSenzaEstensione & "_F" & CStr(LogManager.LogSlotIndexes(MYLOGMODE) + 1).Trim().PadLeft(digits, "0"c) & "." & MyFileExtension
                    If overgo <> newone Then
                        If IO.File.Exists(newone) Then
                            IO.File.Delete(newone)
                        End If
                        Try
                            Rename(overgo, newone)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If

                End If
            End If
            ' Files named with this session's InizioLog stamp are candidates. Only those whose
            ' remaining text is exactly _A or _B are deleted, so numbered parts and the final file
            ' survive.
            Dim restosearchpattern As String = RootMyFileNaked & Format(InizioLog, "yyyyMMddHHmmss")
            Dim files() As String = IO.Directory.GetFiles(PercorsoDefault, restosearchpattern & "*." & MyFileExtension)
            For i As Integer = 0 To files.Length - 1
                Try
                    Dim nomefileNudo As String = System.IO.Path.GetFileNameWithoutExtension(files(i))
                    If nomefileNudo.Length > restosearchpattern.Length Then
                        Dim remained As String = nomefileNudo.Substring(restosearchpattern.Length, nomefileNudo.Length - restosearchpattern.Length)
                        If remained = "_A" Or remained = "_B" Then
                            'rimedio a fine sessione salvataggio parziale
                            If IO.File.Exists(files(i)) Then
                                IO.File.Delete(files(i))
                            End If
                        End If
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Closes the current part's binary writers and deletes the three ETL temporary files and this
    ''' mode's leftover temp folders. It then reports the stopped state and hides the status label
    ''' for GENERAL or MANUAL, and zeroes the counters. Each delete has its own handler so one
    ''' failure doesn't stop the others.
    ''' </summary>
    Sub Gestione_Log_Stop(ByVal primafinestra As Int32)
        If Not LoggerSessione Is Nothing Then LoggerSessione.SessionParts(LoggerSessione.Sessione_ParteCorrente).CloseBinaryWriters()
        Try
            ' The Nothing checks avoid calling File.Delete with no path before any session has set
            ' these names.
            If Not FullFileNameTMPUnderExecution_With_Path Is Nothing Then IO.File.Delete(FullFileNameTMPUnderExecution_With_Path)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            If Not FullFileNameETL_With_Path Is Nothing Then IO.File.Delete(FullFileNameETL_With_Path)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            If Not FullFileNameTMPReadyForMove_With_Path Is Nothing Then IO.File.Delete(FullFileNameTMPReadyForMove_With_Path)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            GestioneETLTemp(primafinestra)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        ' Only GENERAL and MANUAL report their stopped state to MainModule; snapshot and other
        ' modes have nothing to reset.
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
            Case LogModeEnum.GENERAL
                MainModule.SetLogF3Stopped()
            Case LogModeEnum.MANUAL
                MainModule.SetManualLogStopped()
        End Select
        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                MdiController.MdiForm.SBL_LogGeneraleInfo.Text = ""
                MdiController.MdiForm.SBL_LogGeneraleInfo.Visible = False
                LogManager.UpdateLogStripVisibility()
            Case LogModeEnum.MANUAL
                MdiController.MdiForm.SBL_LogManualeInfo.Text = ""
                MdiController.MdiForm.SBL_LogManualeInfo.Visible = False
                LogManager.UpdateLogStripVisibility()
        End Select
        ' Zeroing LogRows means a save after a stop writes no files until new rows arrive.
        LastLogSecond = 0
        LogRows = 0
    End Sub

    ''' <summary>
    ''' Order matters. Temporary files are cleared and parameters read first, then the session is
    ''' created. The header goes to the header file, then the data file gets the scaling and title
    ''' rows before rows are accepted. Trigger channels are resolved last, and one whose channel
    ''' list fails is disabled.
    ''' </summary>
    Sub Gestione_Log_Start(LogParametersVariable As LogParameters, ByVal primafinestra As Int32, ByVal ultimafinestra As Int32)
        estensioneParteCorrente = estensioneParte1
        ' Three temporary files per mode folder: log0 holds the header, log1 the data, and log.tmp
        ' is the assembly target at save time.
        FullFileNameETL_With_Path = Estrai_PercorsoTemporaneoPerLog(primafinestra) & "\_A" & Trim(MYLOGMODE.ToString()) & "log0.tmp"
        FullFileNameTMPReadyForMove_With_Path = Estrai_PercorsoTemporaneoPerLog(primafinestra) & "\_A" & Trim(MYLOGMODE.ToString()) & "log1.tmp"
        FullFileNameTMPUnderExecution_With_Path = Estrai_PercorsoTemporaneoPerLog(primafinestra) & "\_A" & Trim(MYLOGMODE.ToString()) & "log.tmp"

        ' Each old temporary file is deleted separately; a missing or locked file only prints a
        ' message.
        Try
            IO.File.Delete(FullFileNameTMPUnderExecution_With_Path)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            IO.File.Delete(FullFileNameETL_With_Path)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Try
            IO.File.Delete(FullFileNameTMPReadyForMove_With_Path)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' Also removes Part subfolders and any other files left in this mode's temp folder.
        GestioneETLTemp(primafinestra)

        '******* PRE Inizio log
        InitialLogRowFromNonRunningState = True
        LogSoundValue = LogParametersVariable.formaSetupLog_PlaySound

        StringFieldSeparator = LogParametersVariable.formaSetupLog_puntoevirgola_Text
        LogDescription = LogParametersVariable.formaSetupLog_LogDesc_Text
        ' Val returns 0 for empty or non-numeric text, which disables autosave or restart.
        AutoSaveIntervalValue = Val(LogParametersVariable.formaSetupLog_AutoSaveIntervalValue_text)
        StopAndRestartIntervalValue = Val(LogParametersVariable.formaSetupLog_StopAndRestartIntervalValue_text)
        RandomFileName = LogParametersVariable.formaSetupLog_CustomLogFileName
        TimeColumnPresence = True
        ' Option 0 selects relative seconds in the time column, the other option absolute
        ' timestamps.
        If LogParametersVariable.formaSetupLog_Topt_0_Checked Then
            TimeColumnDataTypeValue = 0
        Else
            TimeColumnDataTypeValue = 1
        End If

        If LogParametersVariable.formaSetupLog_DeviceNameAsPrefixToChannelName_Checked Then
            DeviceNameAsPrefixToChannelNameValue = 1
        Else
            DeviceNameAsPrefixToChannelNameValue = 0
        End If

        If LogParametersVariable.formaSetupLog_channelname_customtitle_option_Checked Then
            CustomTitleAsChannelNameValue = 0 'Nome custom
        Else
            CustomTitleAsChannelNameValue = 1
        End If

        If LogParametersVariable.formaSetupLog_idcaninfile_Checked Then
            IncludeIDCANInNamesValue = True
        Else
            IncludeIDCANInNamesValue = False
        End If
        If LogParametersVariable.formaSetupLog_LogTime_Text <> "" Then
            LogTimeValue = Val(LogParametersVariable.formaSetupLog_LogTime_Text)
        Else
            LogTimeValue = 0
        End If
        ' Lower bound is the fast poll interval divided by 1000, upper bound 60000 s. If
        ' SetFastPollInterval returns 20, an entered 0.005 becomes 0.02, giving a
        ' ConsolidationTime of 20 ms.
        If LogTimeValue < BitSequenceHelper.SetFastPollInterval() / 1000 Then
            LogTimeValue = BitSequenceHelper.SetFastPollInterval() / 1000
        ElseIf LogTimeValue > 60000 Then
            LogTimeValue = 60000
        End If

        If LogParametersVariable.formaSetupLog_LogAlternativeTime_Text <> "" Then
            LogAlternativeTimeValue = Val(LogParametersVariable.formaSetupLog_LogAlternativeTime_Text)
        Else
            LogAlternativeTimeValue = 0
        End If
        If LogAlternativeTimeValue < BitSequenceHelper.SetFastPollInterval() / 1000 Then
            LogAlternativeTimeValue = BitSequenceHelper.SetFastPollInterval() / 1000
        ElseIf LogAlternativeTimeValue > 60000 Then
            LogAlternativeTimeValue = 60000
        End If

        LogEblChecked = LogParametersVariable.formaSetupLog_EBL_Checked
        LogEtlChecked = LogParametersVariable.formaSetupLog_ETL_Checked
        LogMdfChecked = LogParametersVariable.formaSetupLog_MDF_Checked
        MDFExtension = LogParametersVariable.formaSetupLog_MDF_Extension
        ' At least one output must be active; with none chosen, EBL alone is enabled.
        If Not LogEblChecked And Not LogEtlChecked And Not LogMdfChecked Then
            LogEblChecked = True
            LogEtlChecked = False
            LogMdfChecked = False
        End If
        ConsolidationInizialeEseguita = False
        ' Provisional start time, also given to the session. It is moved to the first written
        ' row's time once consolidation begins.
        InizioLog = Now
        LoggerSessione = New LoggerSessionClass(MYLOGMODE, LogEblChecked, LogEtlChecked, LogMdfChecked, InizioLog)
        ' The session starts on part 0, which the channel table and data rows below go into.
        LoggerSessione.Sessione_ParteCorrente = 0

        '*****************ETL
        Reopen_Logger(WriterETL, FullFileNameETL_With_Path, OpenMode.Output, OpenAccess.Default, OpenShare.LockWrite)
        LoggerSessione.Sessione_Intestazione = ""
        LoggerSessione.Sessione_Descrizione = ""
        Dim Divider As String = New String("_"c, 80)
        ' Only loaded windows with logging on are included, or any loaded window in snapshot mode.
        ' Background windows belong to FIXEDAREA and snapshot mode; the others belong to every
        ' mode except FIXEDAREA. The same filter appears in every scan below.
        For canint32 As Int32 = primafinestra To ultimafinestra
            If DisplayState.FormStates(canint32).Loaded And (DisplayState.FormStates(canint32).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    CalibrationWindowLoader.RenumberControlOrder(CShort(canint32))
                    If DisplayState.FormStates(canint32).QuantitaOggettiFinestra > 0 Then
                        ' Windows with no enabled updatable controls add no header block.
                        If CalibrationWindowLoader.CountEnabledUpdatableControls(CShort(canint32)) > 0 Then
                            ETLLogPrintLine(WriterETL, " " & Divider)
                            ' Each header line is also accumulated in Sessione_Intestazione, so
                            ' the session keeps the same header text as the ETL.
                            LoggerSessione.Sessione_Intestazione += (Divider & vbCrLf)
                            ETLLogPrintLine(WriterETL, " " & Trim(DisplayState.FormStates(canint32).DatabaseName) & vbCrLf)
                            LoggerSessione.Sessione_Intestazione += (DisplayState.FormStates(canint32).DatabaseName & vbCrLf & vbCrLf)

                            CalibrationWindowLoader.BuildReportFileList(CShort(canint32))

                            ' The Arguments list is read from index 1 upward.
                            For col As Integer = 1 To CShort(UBound(CalibrationWindowLoader.Arguments, 1))
                                ETLLogPrintLine(WriterETL, " " & Trim(CalibrationWindowLoader.Arguments(col)))
                                LoggerSessione.Sessione_Intestazione += (CalibrationWindowLoader.Arguments(col) & vbCrLf)
                            Next
                            ETLLogPrintLine(WriterETL, " " & Divider & vbCrLf)
                            LoggerSessione.Sessione_Intestazione += (Divider & vbCrLf & vbCrLf)
                        End If
                    End If
                End If
            End If
        Next canint32
        ' The description closes the header in both the ETL and the session header text.
        ETLLogPrintLine(WriterETL, LogDescription)
        LoggerSessione.Sessione_Descrizione = LogDescription
        LoggerSessione.Sessione_Intestazione += LogDescription

        LoggerSessione.Sessione_DataInizioSessione_Flag = False
        LoggerSessione.Sessione_DataInizioSessione = Now
        ' End date starts equal to the start date until written rows update it.
        LoggerSessione.Sessione_DataFineSessione = LoggerSessione.Sessione_DataInizioSessione
        '*****************

        Close_Logger(WriterETL)

        '*****************EBL
        Reopen_Logger(WriterETL, FullFileNameTMPReadyForMove_With_Path, OpenMode.Output, OpenAccess.Default, OpenShare.LockWrite)
        LoggerSessione.AddPart(primafinestra, ultimafinestra, LogChannelIndexes)
        ' Scaling is written before titles, matching the layout of the assembled ETL.
        Stampa_scale(primafinestra, ultimafinestra)
        Stampa_prime_righe_log(primafinestra, ultimafinestra)
        ' Rows are accepted by DB_set_def_log from here on.
        InitialLogRowFromNonRunningState = False
        ' Seconds to milliseconds: 0.5 s gives 500.
        ConsolidationTime = CLng(LogTimeValue * 1000)
        ConsolidationTimeAlternative = CLng(LogAlternativeTimeValue * 1000)
        LastConsolidationTime = Now
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
            Case LogModeEnum.GENERAL
                MainModule.SetLogF3Running()
            Case LogModeEnum.MANUAL
                MainModule.SetManualLogRunning()
        End Select
        LastLogSecond = 0
        LogRows = 0

        ' Buffers and the last-write interval start empty, so no acquisition from a previous
        ' session can be replayed.
        PreTriggerAcquisizioni.Clear()
        PostTriggerAcquisizioni.Clear()
        Triggerwindow_latestWriteTicks = 0
        ' A trigger that can't resolve its channels is switched off, which makes every acquisition
        ' pass the trigger test.
        If triggerModeLogging.Enabled Then
            If Not triggerModeLogging.GetChannelList(True, MdiController.CurrentAlterDeviceMode) Then
                triggerModeLogging.Enabled = False
            End If
        End If

        If triggerModeAlternativeInterval.Enabled Then
            If Not triggerModeAlternativeInterval.GetChannelList(True, MdiController.CurrentAlterDeviceMode) Then
                triggerModeAlternativeInterval.Enabled = False
            End If
        End If
        ' Autosave and restart timers count from the provisional start time.
        LastLogTime = InizioLog
        RestartTime = InizioLog

    End Sub
    ''' <summary>
    ''' Returns this mode's temporary folder under the system temp path, creating each level as
    ''' needed. ONE and STRIPCHARTSNAPSHOT put the window index b in the folder name; unlisted modes
    ''' get the base folder.
    ''' </summary>
    Private Function Estrai_PercorsoTemporaneoPerLog(ByVal b As Int32) As String
        Dim DataDir As String = IO.Path.GetTempPath() & "_ECTLog"
        If Not System.IO.Directory.Exists(DataDir) Then IO.Directory.CreateDirectory(DataDir)
        Select Case MYLOGMODE
            Case LogModeEnum.GENERAL
                DataDir = DataDir & "\General"
                If Not System.IO.Directory.Exists(DataDir) Then IO.Directory.CreateDirectory(DataDir)
            Case LogModeEnum.FIXEDAREA
                DataDir = DataDir & "\BackGround"
                If Not System.IO.Directory.Exists(DataDir) Then IO.Directory.CreateDirectory(DataDir)
            Case LogModeEnum.MANUAL
                DataDir = DataDir & "\Manual"
                If Not System.IO.Directory.Exists(DataDir) Then IO.Directory.CreateDirectory(DataDir)
            Case LogModeEnum.ONE
                DataDir = DataDir & "\Display" & CStr(b).Trim()
                If Not System.IO.Directory.Exists(DataDir) Then IO.Directory.CreateDirectory(DataDir)
            Case LogModeEnum.STRIPCHARTSNAPSHOT
                DataDir = DataDir & "\Display" & CStr(b).Trim() & "\SripChartSnapshot"
                If Not System.IO.Directory.Exists(DataDir) Then IO.Directory.CreateDirectory(DataDir)
        End Select
        Return DataDir
    End Function
    ''' <summary>
    ''' Removes this mode's leftover Part subfolders, or for STRIPCHARTSNAPSHOT the whole snapshot
    ''' folder of window b. It then deletes every file in the mode's temporary folder. Runs at start
    ''' and at stop.
    ''' </summary>
    Private Sub GestioneETLTemp(ByVal b As Int32)
        Dim Datadirectory As String = IO.Path.GetTempPath() & "_ECTLog"
        If System.IO.Directory.Exists(Datadirectory) = False Then
            IO.Directory.CreateDirectory(Datadirectory)
        End If
        Dim dirInfo As System.IO.DirectoryInfo = New IO.DirectoryInfo(Datadirectory)
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
                For Each dir As IO.DirectoryInfo In dirInfo.GetDirectories()
                    If dir.Name = "Display" & CStr(b).Trim() Then
                        Dim newdiryInfo As IO.DirectoryInfo = New IO.DirectoryInfo(dir.FullName)
                        For Each dir2 As IO.DirectoryInfo In newdiryInfo.GetDirectories()
                            If dir2.Name = "SripChartSnapshot" Then
                                dir2.Delete(True)
                            End If
                        Next
                    End If
                Next

            Case LogModeEnum.GENERAL
                For Each dir As IO.DirectoryInfo In dirInfo.GetDirectories()
                    If dir.Name = "General" Then
                        Dim newdiryInfo As IO.DirectoryInfo = New IO.DirectoryInfo(dir.FullName)
                        For Each dir2 As IO.DirectoryInfo In newdiryInfo.GetDirectories()
                            If dir2.Name.StartsWith("Part") Then
                                dir2.Delete(True)
                            End If
                        Next
                    End If
                Next

            Case LogModeEnum.FIXEDAREA
                For Each dir As IO.DirectoryInfo In dirInfo.GetDirectories()
                    If dir.Name = "BackGround" Then
                        Dim newdiryInfo As IO.DirectoryInfo = New IO.DirectoryInfo(dir.FullName)
                        For Each dir2 As IO.DirectoryInfo In newdiryInfo.GetDirectories()
                            If dir2.Name.StartsWith("Part") Then
                                dir2.Delete(True)
                            End If
                        Next
                    End If
                Next

            Case LogModeEnum.MANUAL
                For Each dir As IO.DirectoryInfo In dirInfo.GetDirectories()
                    If dir.Name = "Manual" Then
                        Dim newdiryInfo As IO.DirectoryInfo = New IO.DirectoryInfo(dir.FullName)
                        For Each dir2 As IO.DirectoryInfo In newdiryInfo.GetDirectories()
                            If dir2.Name.StartsWith("Part") Then
                                dir2.Delete(True)
                            End If
                        Next
                    End If
                Next

            Case LogModeEnum.ONE
                For Each dir As IO.DirectoryInfo In dirInfo.GetDirectories()
                    If dir.Name = "Display" & CStr(b).Trim() Then
                        Dim newdiryInfo As IO.DirectoryInfo = New IO.DirectoryInfo(dir.FullName)
                        For Each dir2 As IO.DirectoryInfo In newdiryInfo.GetDirectories()
                            If dir2.Name.StartsWith("Part") Then
                                dir2.Delete(True)
                            End If
                        Next
                    End If
                Next

        End Select

        ' Recreates the mode folder if it was just deleted, so the file scan below always has a
        ' directory.
        Datadirectory = Estrai_PercorsoTemporaneoPerLog(b)

        Dim dirInfo2 As System.IO.DirectoryInfo = New IO.DirectoryInfo(Datadirectory)
        For Each file As IO.FileInfo In dirInfo2.GetFiles()
            Try
                file.Delete()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Formats one ETL data row: the time column first, then every string value, each followed by "
    ''' ; ". Example with relative time: a row 1.5 s after InizioLog gives "1.500", written as
    ''' "1,500 ; " where the decimal separator is a comma.
    ''' </summary>
    Private Function scrivi_stringa_log(ByVal acq As Acquisizione) As String

        Dim stringa As String = ""

        If TimeColumnPresence Then

            If TimeColumnDataTypeValue = 0 Then
                Dim LogTime As String
                ' Milliseconds since InizioLog divided by 1000 and printed with three decimals.
                LogTime = LandaVik.StringModule.NUM_to_STRINGA_decimali((LogManager.TicksToMilliseconds(acq.Tempo_Date.Ticks) - LogManager.TicksToMilliseconds(InizioLog.Ticks)) / 1000, 3)
                Dim separatore As String = LandaVik.StringModule.GET_SEPARATORE()
                LandaVik.StringModule.SostituisciStringa(LogTime, ".", separatore)
                stringa += (LogTime & " ; ")
            Else
                Dim LogTimeStamp As String
                ' Absolute form keeps milliseconds and a fixed year-first layout.
                LogTimeStamp = acq.Tempo_Date.ToString("yyyy/MM/dd HH:mm:ss.fff")
                stringa += (LogTimeStamp & " ; ")
            End If
        Else
            stringa = ""
        End If

        ' valoriS already includes the MARKER column, so it ends every row.
        For colonnaDACanint32 As Integer = 0 To UBound(acq.valoriS, 1)
            stringa += (acq.valoriS(colonnaDACanint32) & " ; ")
        Next

        Return stringa
    End Function
    ''' <summary>
    ''' Samples every logged control of the included windows into the current part's temp arrays and
    ''' records trigger edges. It appends the MARKER value and passes a copy to
    ''' Registra_riga_acquisizione. Returns False before headers exist, with no logged channels, or
    ''' when no control read successfully; otherwise whether the acquisition passed the trigger
    ''' test.
    ''' </summary>
    Private Function DB_set_def_log(ByVal RefTime As DateTime, ByVal primafinestra As Int32, ByVal ultimafinestra As Int32, latestEffectiveConsolidationTime As Int64) As Boolean
        Dim ctrlnum As Int32
        Dim indgru As Int32
        Dim indcan As Int32

        Dim result As Boolean
        Dim Acq As Acquisizione

        If InitialLogRowFromNonRunningState Then
            DB_set_def_log = False
            Exit Function
        End If

        ' A part with no logged channels would produce empty rows, so nothing is sampled.
        If Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).conteggioCanaliLoggati = 0 Then
            DB_set_def_log = False
            Exit Function
        End If

        ' At least one control must have a successful last read; otherwise the whole sample is
        ' dropped.
        If Not Verify_if_Almost_One_Channel_of_this_device_is_a_logvalue(primafinestra, ultimafinestra) Then
            DB_set_def_log = False
            Exit Function
        End If
        ' Column position across all windows, so the first value lands at index 0.
        Dim index As Int32 = -1

        For canint32 As Int32 = primafinestra To ultimafinestra
            If DisplayState.FormStates(canint32).Loaded And (DisplayState.FormStates(canint32).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indgru = 1 To UBound(LogChannelIndexes, 1)

                        ' Column 1 gives the control order and column 2 the window, matching the
                        ' scans in the header methods.
                        ctrlnum = LogChannelIndexes(indgru, 1)
                        indcan = LogChannelIndexes(indgru, 2)
                        If indcan = canint32 Then
                            Dim VariabileConDatoProcessato As CtrlWinClass
                            VariabileConDatoProcessato = CalibrationWindowLoader.GetCtrlByOrder(CShort(indcan), ctrlnum, result)
                            Select Case VariabileConDatoProcessato.tipo
                                ' Each case fills three parallel arrays at the same index: the
                                ' float value from the device, the integer parsed from the hex
                                ' data, and the text written to the ETL.
                                Case CtrlTypeEnum.CTRL_TIPO_GAUGE, CtrlTypeEnum.CTRL_TIPO_POT
                                    'Allowed formats for REAL variables are:
                                    '4 bytes REAL
                                    '8 bytes REAL
                                    'REAL must be written in ASCII represented in decimal with point as separator between integer and fractionary part of number.Exponential notation is not allowed.
                                    'NaN (not a number) and Infinite numbers will be treated as none numeric data (alphanumeric))
                                    index = index + 1
                                    Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                    Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & VariabileConDatoProcessato.DatoHex_Interpretato)
                                    Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = NUM_to_STRINGA_formato(VariabileConDatoProcessato.Dato_ING_Scaled, VariabileConDatoProcessato.CustomFormat)
                                Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                                    ' 512 and 1280 take the hex text branch and 768 the binary
                                    ' text branch. Any other value writes the scaled value with
                                    ' its custom format.
                                    If VariabileConDatoProcessato.RepresentationAndControlType = 512 Or VariabileConDatoProcessato.RepresentationAndControlType = 1280 Then
                                        '0 is used to flag an unsigned integer number represented in HEXADECIMAL number (case
                                        '         sensitive, with no spaces).The hexadecimal number is written in the same number of
                                        '         digits of the data type of the byte Variable (2 hexadecimal characters for 1 byte
                                        '         Variable, 4 digits for a WORD Variable and so on).
                                        index = index + 1
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                        Dim HexNumberToBeSaved As String
                                        HexNumberToBeSaved = VariabileConDatoProcessato.DatoHex_Interpretato
                                        ' Empty hex data is stored as 0 in both the integer and
                                        ' text forms.
                                        If HexNumberToBeSaved = "" Then HexNumberToBeSaved = "0"
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & HexNumberToBeSaved)
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = "0x" & HexNumberToBeSaved

                                    ElseIf VariabileConDatoProcessato.RepresentationAndControlType = 768 Then
                                        index = index + 1
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & VariabileConDatoProcessato.DatoHex_Interpretato)
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = BIN_FROM_HEX(VariabileConDatoProcessato.DatoHex_Interpretato)
                                    Else
                                        '1 is used to flag a signed integer number represented in decimal (ASCII represented
                                        '           decimal with no spaces, no "+" sign for positive numbers and "-" sign for negative
                                        '       numbers).
                                        index = index + 1
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & VariabileConDatoProcessato.DatoHex_Interpretato)
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = NUM_to_STRINGA_formato(VariabileConDatoProcessato.Dato_ING_Scaled, VariabileConDatoProcessato.CustomFormat)
                                    End If
                                Case CtrlTypeEnum.CTRL_TIPO_MEM
                                    If VariabileConDatoProcessato.RepresentationAndControlType = 512 Or VariabileConDatoProcessato.RepresentationAndControlType = 1280 Then
                                        index = index + 1
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                        Dim HexNumberToBeSaved As String
                                        HexNumberToBeSaved = VariabileConDatoProcessato.DatoHex_Interpretato
                                        If HexNumberToBeSaved = "" Then HexNumberToBeSaved = "0"
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & HexNumberToBeSaved)
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = "0x" & HexNumberToBeSaved

                                    ElseIf VariabileConDatoProcessato.RepresentationAndControlType = 768 Then
                                        index = index + 1
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & VariabileConDatoProcessato.DatoHex_Interpretato)
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = BIN_FROM_HEX(VariabileConDatoProcessato.DatoHex_Interpretato)
                                    Else
                                        index = index + 1
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = VariabileConDatoProcessato.Valore_FLOAT_DaDevice
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = ValEsa("0x" & VariabileConDatoProcessato.DatoHex_Interpretato)
                                        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = NUM_to_STRINGA_formato(VariabileConDatoProcessato.Dato_ING_Scaled, VariabileConDatoProcessato.CustomFormat)
                                    End If

                                Case CtrlTypeEnum.CTRL_TIPO_LED
                                    ' LEDs with CustomFormat "T" produce no column at all.
                                    If VariabileConDatoProcessato.CustomFormat <> "T" Then
                                        If VariabileConDatoProcessato.LedCondition Then
                                            'if any LED condition is occurred value will be recorded as 1 in any other case
                                            '(False LED condition) value will be recorded as 0.
                                            index = index + 1
                                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = 1
                                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = 1UL
                                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = "1"
                                        Else
                                            index = index + 1
                                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = 0
                                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = 0UL
                                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = "0"
                                        End If
                                    End If
                                ' Fixed text controls produce no column.
                                Case CtrlTypeEnum.FIXED_TEXT
                            End Select

                        End If
                    Next indgru
                End If
            End If
        Next canint32
        Dim CondizioneTriggerPerLoggare_NowResult As Boolean
        ' Evaluated in every mode, but edge recording happens only in GENERAL and FIXEDAREA.
        CondizioneTriggerPerLoggare_NowResult = triggerModeLogging.GetCalculatedChannelBooleanResult("")

        Dim triggerModeLogging_UpdateFileAdditzionaleRequired As Boolean = False
        ' In GENERAL and FIXEDAREA with the trigger on, each change of its result appends the time
        ' in milliseconds to LogTriggerTimeTicks. The change also updates the icon, stores the new
        ' state and forces this row to be written.
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT

            Case LogModeEnum.GENERAL
                If triggerModeLogging.Enabled Then
                    If CondizioneTriggerPerLoggare_NowResult Then
                        If Not CondizionetriggerPerLoggare_memorizzata Then
                            ' Growing by one keeps every earlier edge: a length-2 array becomes
                            ' length 3 and the new time goes at index 2.
                            ReDim Preserve Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length)
                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length - 1) = LogManager.TicksToMilliseconds(RefTime.Ticks)
                            triggerModeLogging_UpdateFileAdditzionaleRequired = True
                            LogManager.SetLogAutoIcon(CondizioneTriggerPerLoggare_NowResult, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CondizioneTriggerPerLoggare_NowResult
                        End If
                    Else
                        If CondizionetriggerPerLoggare_memorizzata Then
                            ReDim Preserve Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length)
                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length - 1) = LogManager.TicksToMilliseconds(RefTime.Ticks)
                            triggerModeLogging_UpdateFileAdditzionaleRequired = True
                            LogManager.SetLogAutoIcon(CondizioneTriggerPerLoggare_NowResult, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CondizioneTriggerPerLoggare_NowResult
                        End If
                    End If
                Else
                    ' Without a trigger, the icon always shows logging as active.
                    LogManager.SetLogAutoIcon(True, MYLOGMODE)
                End If
            Case LogModeEnum.FIXEDAREA
                If triggerModeLogging.Enabled Then
                    If CondizioneTriggerPerLoggare_NowResult Then
                        If Not CondizionetriggerPerLoggare_memorizzata Then
                            ReDim Preserve Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length)
                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length - 1) = LogManager.TicksToMilliseconds(RefTime.Ticks)
                            triggerModeLogging_UpdateFileAdditzionaleRequired = True
                            LogManager.SetLogAutoIcon(CondizioneTriggerPerLoggare_NowResult, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CondizioneTriggerPerLoggare_NowResult
                        End If
                    Else
                        If CondizionetriggerPerLoggare_memorizzata Then
                            ReDim Preserve Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length)
                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).LogTriggerTimeTicks.Length - 1) = LogManager.TicksToMilliseconds(RefTime.Ticks)
                            triggerModeLogging_UpdateFileAdditzionaleRequired = True
                            LogManager.SetLogAutoIcon(CondizioneTriggerPerLoggare_NowResult, MYLOGMODE)
                            CondizionetriggerPerLoggare_memorizzata = CondizioneTriggerPerLoggare_NowResult
                        End If
                    End If
                Else
                    LogManager.SetLogAutoIcon(True, MYLOGMODE)
                End If
            Case LogModeEnum.MANUAL

        End Select

        'colonna MARKER
        If LogManager.LogBlinkOn And MYLOGMODE = LogModeEnum.GENERAL Then
            index = index + 1
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = 1
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = 1UL
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = "1"
        Else
            index = index + 1
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU(index) = 0
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL(index) = 0UL
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS(index) = "0"
        End If

        Acq = New Acquisizione
        ' Init sizes the arrays to conteggioCanaliLoggati, and each Array.Copy takes exactly that
        ' many leading values from the temp arrays.
        Acq.Init(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).conteggioCanaliLoggati)
        Acq.Tempo_Date = RefTime
        Array.Copy(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriDECU, Acq.valoriDECU, Acq.valoriDECU.Length)
        Array.Copy(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriL, Acq.valoriL, Acq.valoriL.Length)
        Array.Copy(Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Temp_ValoriS, Acq.valoriS, Acq.valoriS.Length)
        ' The temp arrays are reused on the next sample, which is why the acquisition gets its own
        ' copies.
        Return Registra_riga_acquisizione(CondizioneTriggerPerLoggare_NowResult, triggerModeLogging_UpdateFileAdditzionaleRequired, WriterETL, Acq, latestEffectiveConsolidationTime)
    End Function

    ''' <summary>
    ''' Returns True as soon as any logged control on an included window has RisultatoUltimaLettura
    ''' set. Returns False when none does or no window qualifies.
    ''' </summary>
    Private Function Verify_if_Almost_One_Channel_of_this_device_is_a_logvalue(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32) As Boolean
        For canint32 As Int32 = primafinestra To ultimafinestra
            If DisplayState.FormStates(canint32).Loaded And (DisplayState.FormStates(canint32).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indgru As Int32 = 1 To UBound(LogChannelIndexes, 1)
                        Dim GruppoLogDellaVariabile As Int32 = LogChannelIndexes(indgru, 1)
                        Dim ctrlnum As Int32 = LogChannelIndexes(indgru, 2)
                        If ctrlnum = canint32 Then
                            Dim result As Boolean = False
                            Dim VariabileConDatoProcessato As CtrlWinClass = CalibrationWindowLoader.GetCtrlByOrder(CShort(ctrlnum), GruppoLogDellaVariabile, result)
                            If VariabileConDatoProcessato.RisultatoUltimaLettura Then Return True
                        End If
                    Next
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes rows at least latestEffectiveConsolidationTime ms apart while the trigger test
    ''' passes. Failing acquisitions go to the pre-trigger buffer; passing ones too close in time go
    ''' to the post buffer. Returns whether this acquisition passed the trigger test, not whether it
    ''' was written.
    ''' </summary>
    Private Function Registra_riga_acquisizione(ByVal CondizioneTriggerPerLoggare_NowResult As Boolean, ByVal triggerModeLogging_UpdateFileAdditzionaleRequired As Boolean, ByVal writerLocal As IO.StreamWriter, ByVal Acq As Acquisizione, ByVal latestEffectiveConsolidationTime As Int64) As Boolean
        Dim RigaDaLoggare As Boolean = False

        ' And binds tighter than Or, so forEver counts only once LogRows is above 0. Passing this
        ' test renews the post-trigger window.
        If Not triggerModeLogging.Enabled Or (CondizioneTriggerPerLoggare_NowResult Or triggerModeLogging_UpdateFileAdditzionaleRequired Or LogRows > 0 And triggerModeLogging_forEver) Or OneSingleRow Then
            triggerModeLogging_LastGoodResultTime = Acq.Tempo_Date
            RigaDaLoggare = True
        Else
            Dim delta As Double
            ' Example: last pass at 20,000 ms, now 21,500 ms, sAfter 2 s: 1,500 <= 2,000, so the
            ' acquisition still counts as in the window.
            delta = LogManager.TicksToMilliseconds(Acq.Tempo_Date.Ticks) - LogManager.TicksToMilliseconds(triggerModeLogging_LastGoodResultTime.Ticks)
            If delta <= triggerModeLogging_sAfter * 1000 Then
                RigaDaLoggare = True
            End If
        End If

        If RigaDaLoggare Then
            ' Interval shorter than at the last write, e.g. 1000 ms then 100 ms. Buffered rows far
            ' enough apart under the new interval are written oldest first.
            If latestEffectiveConsolidationTime < Triggerwindow_latestWriteTicks Then
                Dim PostCount As Integer = PostTriggerAcquisizioni.Count
                If PostCount > 0 Then
                    ' Index Count-1 is the oldest, since rows are inserted at 0.
                    For rowIndex As Integer = PostCount - 1 To 0 Step -1
                        If Not ConsolidationInizialeEseguita Then
                            ConsolidationInizialeEseguita = True
                            InizioLog = PostTriggerAcquisizioni(rowIndex).Tempo_Date
                        End If
                        ' Only rows newer than the last written one are eligible, keeping
                        ' timestamps increasing in the output.
                        If LogManager.TicksToMilliseconds(PostTriggerAcquisizioni(rowIndex).Tempo_Date.Ticks) > LogManager.TicksToMilliseconds(LastLoggedRowTime.Ticks) Then
                            If LogRows = 0 Or LogManager.TicksToMilliseconds(PostTriggerAcquisizioni(rowIndex).Tempo_Date.Ticks) - LogManager.TicksToMilliseconds(LastLoggedRowTime.Ticks) >= latestEffectiveConsolidationTime Then
                                ETLLogPrintLine(writerLocal, PostTriggerAcquisizioni(rowIndex))
                                Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).WriteBinaryDataToCurrentPart(PostTriggerAcquisizioni(rowIndex))
                                Me.LoggerSessione.SettaDateSessioneEparte(PostTriggerAcquisizioni(rowIndex))
                                LastLoggedRowTime = PostTriggerAcquisizioni(rowIndex).Tempo_Date
                                ' Every write records the interval used, so a later shrink is
                                ' detectable.
                                Triggerwindow_latestWriteTicks = latestEffectiveConsolidationTime
                                LogRows += 1
                            End If
                        End If
                    Next
                    PostTriggerAcquisizioni.Clear()
                End If
            End If

            ' Pre-trigger history is replayed oldest first with the same spacing rule. Rows too
            ' close are kept as post candidates. Single-row requests skip the replay, but the
            ' history is cleared either way.
            Dim PreCount As Integer = PreTriggerAcquisizioni.Count
            If PreCount > 0 Then
                If Not OneSingleRow Then
                    For rowIndex As Integer = PreCount - 1 To 0 Step -1
                        If Not ConsolidationInizialeEseguita Then
                            ConsolidationInizialeEseguita = True
                            InizioLog = PreTriggerAcquisizioni(rowIndex).Tempo_Date
                        End If
                        If LogRows = 0 Or LogManager.TicksToMilliseconds(PreTriggerAcquisizioni(rowIndex).Tempo_Date.Ticks) - LogManager.TicksToMilliseconds(LastLoggedRowTime.Ticks) >= latestEffectiveConsolidationTime Then
                            ETLLogPrintLine(writerLocal, PreTriggerAcquisizioni(rowIndex))
                            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).WriteBinaryDataToCurrentPart(PreTriggerAcquisizioni(rowIndex))
                            Me.LoggerSessione.SettaDateSessioneEparte(PreTriggerAcquisizioni(rowIndex))
                            LastLoggedRowTime = PreTriggerAcquisizioni(rowIndex).Tempo_Date
                            Triggerwindow_latestWriteTicks = latestEffectiveConsolidationTime
                            LogRows += 1
                            PostTriggerAcquisizioni.Clear()
                        Else
                            PostTriggerAcquisizioni.Insert(0, PreTriggerAcquisizioni(rowIndex))
                        End If
                    Next
                End If
                PreTriggerAcquisizioni.Clear()
            Else
                ' No history to replay: the current acquisition becomes the time origin if nothing
                ' was written yet.
                If Not ConsolidationInizialeEseguita Then
                    ConsolidationInizialeEseguita = True
                    InizioLog = Acq.Tempo_Date
                End If
            End If

            ' The current row is written if it is the first row, the spacing is met, or a trigger
            ' edge occurred. Example at 500 ms: last row at 10,000, now 10,300 goes to the post
            ' buffer; at 10,600 it is written.
            If LogRows = 0 Or LogManager.TicksToMilliseconds(Acq.Tempo_Date.Ticks) - LogManager.TicksToMilliseconds(LastLoggedRowTime.Ticks) >= latestEffectiveConsolidationTime Or triggerModeLogging_UpdateFileAdditzionaleRequired Then
                ETLLogPrintLine(writerLocal, Acq)
                Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).WriteBinaryDataToCurrentPart(Acq)
                Me.LoggerSessione.SettaDateSessioneEparte(Acq)
                LastLoggedRowTime = Acq.Tempo_Date
                Triggerwindow_latestWriteTicks = latestEffectiveConsolidationTime
                LogRows += 1
                PostTriggerAcquisizioni.Clear()
            Else
                PostTriggerAcquisizioni.Insert(0, Acq)
            End If
        Else
            'finestra pre-trigger: si conservano solo le acquisizioni degli ultimi triggerModeLogging_sBefore secondi
            PreTriggerAcquisizioni.Insert(0, Acq)
            Dim deltafromNow As Double
            ' Example: sBefore 2 s and current row at 30,000 ms: buffered rows older than 28,000
            ' ms are removed.
            deltafromNow = CDbl(LogManager.TicksToMilliseconds(Acq.Tempo_Date.Ticks) - triggerModeLogging_sBefore * 1000)
            Dim Countrows As Integer = PreTriggerAcquisizioni.Count
            For rowIndex As Integer = Countrows - 1 To 0 Step -1
                If LogManager.TicksToMilliseconds(PreTriggerAcquisizioni(rowIndex).Tempo_Date.Ticks) < deltafromNow Then
                    PreTriggerAcquisizioni.RemoveAt(rowIndex)
                End If
            Next
        End If

        ' A single-row request lasts exactly one call.
        OneSingleRow = False
        Return RigaDaLoggare
    End Function

    ''' <summary>
    ''' Writes the ETL title rows after the scaling block: channel names, an optional CAN id row and
    ''' units. Each row has a leading time column and a trailing MARKER column. Nothing is written
    ''' with ETL off.
    ''' </summary>
    Sub Stampa_prime_righe_log(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32)
        If LogEtlChecked = False Then Exit Sub
        Dim ctrlnum As Int16
        Dim indcan As Int16
        Dim rigatitolo As String
        Dim canint32 As Integer
        Dim NomeCanale As String
        Dim GruppoLogDellaVariabile As Int16
        Dim rigaunit As String
        Dim rigaIDCAN As String
        ' Without a time column, the rows start directly with the first channel.
        If TimeColumnPresence Then
            rigatitolo = "Time ; "
            rigaIDCAN = " ; "
            rigaunit = "sec ; "
        Else
            rigatitolo = ""
            rigaIDCAN = ""
            rigaunit = ""
        End If
        Dim result As Boolean
        For canint32 = primafinestra To ultimafinestra
            If DisplayState.FormStates(canint32).Loaded And (DisplayState.FormStates(canint32).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indcan = 1 To CShort(UBound(LogChannelIndexes, 1))
                        GruppoLogDellaVariabile = CShort(LogChannelIndexes(indcan, 1))
                        ctrlnum = CShort(LogChannelIndexes(indcan, 2))
                        If ctrlnum = canint32 Then
                            Dim VariabileConDatoProcessato As CtrlWinClass = CalibrationWindowLoader.GetCtrlByOrder(ctrlnum, GruppoLogDellaVariabile, result)
                            Dim dbBase As String = System.IO.Path.GetFileNameWithoutExtension(VariabileConDatoProcessato.DbMisBase_get())
                            ' Channels are filtered by ShouldLogChannel, the same test
                            ' Stampa_scale uses, so title columns line up with the scaling list.
                            Dim val As Boolean = LogManager.ShouldLogChannel(VariabileConDatoProcessato, False, False)
                            If val Then
                                If VariabileConDatoProcessato.tipo = CtrlTypeEnum.CTRL_TIPO_MEM Then
                                    NomeCanale = VariabileConDatoProcessato.CustomTitle
                                Else
                                    If CustomTitleAsChannelNameValue = 0 Then
                                        NomeCanale = VariabileConDatoProcessato.CustomTitle
                                    Else
                                        NomeCanale = VariabileConDatoProcessato.VarAddressAndSize.VarSource.FactoryName
                                    End If
                                End If
                                If DeviceNameAsPrefixToChannelNameValue = 1 Then NomeCanale = dbBase & "." & NomeCanale
                                ' Separator characters inside names are replaced so a name never
                                ' adds a column.
                                LandaVik.StringModule.SostituisciStringa(NomeCanale, ";", StringFieldSeparator)
                                rigatitolo += (NomeCanale & " ; ")
                                ' Str leaves a leading space on positive numbers, which Trim
                                ' removes. The id comes from the first server node's entry for
                                ' this control's base.
                                rigaIDCAN += Trim(Str(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(VariabileConDatoProcessato.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI)) & " ; "
                                If VariabileConDatoProcessato.UMisEn <> 0 Then
                                    Dim tempCustomAuxiliaryText As String = VariabileConDatoProcessato.CustomAuxiliaryText
                                    LandaVik.StringModule.SostituisciStringa(tempCustomAuxiliaryText, ";", StringFieldSeparator)
                                    rigaunit += tempCustomAuxiliaryText & " ; "
                                Else
                                    rigaunit += " ; "
                                End If
                            End If
                        End If
                    Next indcan
                End If
            End If
        Next canint32

        ETLLogPrintLine(WriterETL, " ")
        If IncludeIDCANInNamesValue Then
            ' The extra 0 fills the MARKER position in the id row.
            ETLLogPrintLine(WriterETL, rigaIDCAN & " 0 ;")
        End If
        ETLLogPrintLine(WriterETL, rigatitolo & " MARKER ;")
        ETLLogPrintLine(WriterETL, rigaunit & " On/Off ;")
    End Sub
    ''' <summary>
    ''' Writes the ETL scaling block and adds a Channels row for each logged control, then a fixed
    ''' MARKER channel, filling CurrentPartControls in the same order. Returns False if any control
    ''' has custom size 0.
    ''' </summary>
    Function Stampa_scale(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32) As Boolean
        Dim ScalaValida As Boolean = True
        ETLLogPrintLine(WriterETL, " ")
        ETLLogPrintLine(WriterETL, "Scaling:")
        If TimeColumnPresence Then ETLLogPrintLine(WriterETL, "Time; ;")
        Dim r As DataRow
        Dim CurrentPartControlscolumcounter As Integer = 0
        For canint32 As Integer = primafinestra To ultimafinestra
            If DisplayState.FormStates(canint32).Loaded And (DisplayState.FormStates(canint32).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indcan As Integer = 1 To UBound(LogChannelIndexes, 1)
                        Dim GruppoLogDellaVariabile As Integer = LogChannelIndexes(indcan, 1)
                        Dim ctrlnum As Integer = LogChannelIndexes(indcan, 2)
                        If ctrlnum = canint32 Then
                            Dim result As Boolean = False
                            Dim VariabileConDatoProcessato As CtrlWinClass = CalibrationWindowLoader.GetCtrlByOrder(CShort(ctrlnum), GruppoLogDellaVariabile, result)
                            If VariabileConDatoProcessato.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 0 Then
                                'quasi certamente un tema!
                                ScalaValida = False
                            End If
                            ' Snapshot mode replaces the database limits with the display's custom
                            ' limits.
                            Dim VariablePhysicalMinimumValue As Double = VariabileConDatoProcessato.DtbLimMinimum_ING_scaled
                            Dim VariablePhysicalMaximumValue As Double = VariabileConDatoProcessato.DtbLimMaximum_ING_scaled

                            Select Case MYLOGMODE
                                Case LogModeEnum.STRIPCHARTSNAPSHOT
                                    VariablePhysicalMinimumValue = VariabileConDatoProcessato.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                    VariablePhysicalMaximumValue = VariabileConDatoProcessato.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                            End Select

                            Dim val As Boolean = LogManager.ShouldLogChannel(VariabileConDatoProcessato, False, False)
                            If val Then
                                CurrentPartControlscolumcounter += 1
                                ' CurrentPartControls gets the control at the zero-based position
                                ' of the Channels row added below.
                                Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).CurrentPartControls(CurrentPartControlscolumcounter - 1) = VariabileConDatoProcessato

                                Dim FactoryName As String = VariabileConDatoProcessato.VarAddressAndSize.VarSource.FactoryName
                                ' The format always uses a dot, whatever the locale wrote.
                                Dim ValoriFormato As String = Replace(VariabileConDatoProcessato.CustomFormat, ",", ".", 1, -1, CompareMethod.Binary)
                                Dim dbBase As String = System.IO.Path.GetFileNameWithoutExtension(VariabileConDatoProcessato.DbMisBase_get())
                                Dim DisplayName As String
                                If VariabileConDatoProcessato.tipo = CtrlTypeEnum.CTRL_TIPO_MEM Then
                                    DisplayName = VariabileConDatoProcessato.CustomTitle
                                    FactoryName = VariabileConDatoProcessato.CustomTitle
                                Else
                                    If CustomTitleAsChannelNameValue = 0 Then
                                        DisplayName = VariabileConDatoProcessato.CustomTitle
                                    Else
                                        DisplayName = VariabileConDatoProcessato.VarAddressAndSize.VarSource.FactoryName
                                    End If
                                End If
                                If DeviceNameAsPrefixToChannelNameValue = 1 Then DisplayName = dbBase & "." & DisplayName
                                ' The description is stored as Base64 of its UTF-8 bytes, so
                                ' separators inside it can't split the scaling line.
                                Dim VariableIDSymbolBase64 As String = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(VariabileConDatoProcessato.DbMisDescrizione_get().ToCharArray()))
                                Dim TempVariableNumericoFloat As Boolean = False
                                Dim VariablePhysicalSizeString As String
                                Dim VariablePhysicalSignedValue As Boolean
                                Dim ParametroAuxiliaryText As String = ""
                                Dim VariablePhysicalsize As Integer
                                Dim newdata As New ScaleConverter
                                Dim VariablePhysicalG As String
                                Dim VariableMinimumString As String
                                Dim VariableMaximumString As String
                                Dim VariablePhysicalG1_G2_1_0_O1_O2_String As String

                                ' LEDs are described as a one-byte unsigned 0-to-1 value with
                                ' format 0 and no unit.
                                If VariabileConDatoProcessato.tipo = CtrlTypeEnum.CTRL_TIPO_LED Then
                                    VariablePhysicalsize = 1
                                    VariablePhysicalSizeString = "1"
                                    VariablePhysicalG = "N"
                                    VariablePhysicalMinimumValue = 0
                                    VariablePhysicalMaximumValue = 1
                                    ValoriFormato = "0"
                                    VariablePhysicalSignedValue = False
                                    TempVariableNumericoFloat = False
                                    ParametroAuxiliaryText = ""
                                Else
                                    ' 0 and 256 copy the control's own scaling, and 0 marks a
                                    ' float when DtbELFVarType is 3. Every other value gets a
                                    ' scaling computed by EvneZa.MinMaxIngCalcolato from size,
                                    ' sign, float flag and the limits.
                                    Select Case VariabileConDatoProcessato.RepresentationAndControlType
                                        Case 0
                                            newdata = DirectCast(VariabileConDatoProcessato.CustomScaling.Clone(), ScaleConverter)
                                            If VariabileConDatoProcessato.DtbELFVarType = 3 Then
                                                VariablePhysicalG = "F"
                                                TempVariableNumericoFloat = True
                                            Else
                                                VariablePhysicalG = "N"
                                            End If
                                        Case 256
                                            newdata = DirectCast(VariabileConDatoProcessato.CustomScaling.Clone(), ScaleConverter)
                                            VariablePhysicalG = "C2"
                                        Case Else
                                            'Tutto il resto sarà di template linear custom N
                                            VariablePhysicalG = "N"
                                            Call EvneZa.MinMaxIngCalcolato(newdata, VariabileConDatoProcessato.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), 0, EvneZa.IsSigned(VariabileConDatoProcessato.RepresentationAndControlType), EvneZa.IsFloat(VariabileConDatoProcessato.DtbELFVarType), VariablePhysicalMinimumValue, VariablePhysicalMaximumValue, 0UL, 0UL)
                                    End Select

                                    VariablePhysicalsize = VariabileConDatoProcessato.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                                    VariablePhysicalSizeString = CStr(VariabileConDatoProcessato.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))
                                    VariablePhysicalSignedValue = EvneZa.IsSigned(VariabileConDatoProcessato.RepresentationAndControlType)

                                    If VariabileConDatoProcessato.UMisEn <> 0 Then
                                        Dim tempCustomAuxiliaryText As String = VariabileConDatoProcessato.CustomAuxiliaryText
                                        LandaVik.StringModule.SostituisciStringa(tempCustomAuxiliaryText, ";", StringFieldSeparator)
                                        ParametroAuxiliaryText += tempCustomAuxiliaryText
                                    End If
                                End If

                                ' Ten significant decimals with a dot, independent of the locale.
                                VariableMinimumString = NUM_to_STRINGA_decimali_significativi(VariablePhysicalMinimumValue, 10, ".")
                                VariableMaximumString = NUM_to_STRINGA_decimali_significativi(VariablePhysicalMaximumValue, 10, ".")
                                ' Commas are replaced as well, because the fields inside a scaling
                                ' line are comma separated.
                                LandaVik.StringModule.SostituisciStringa(FactoryName, ";", StringFieldSeparator)
                                LandaVik.StringModule.SostituisciStringa(FactoryName, ",", StringFieldSeparator)
                                LandaVik.StringModule.SostituisciStringa(DisplayName, ";", StringFieldSeparator)
                                LandaVik.StringModule.SostituisciStringa(DisplayName, ",", StringFieldSeparator)
                                ' Written order: G1, O1, G2, O2, then type letter, size, minimum,
                                ' maximum, format, device, Base64 id and display name.
                                VariablePhysicalG1_G2_1_0_O1_O2_String = NUM_to_STRINGA_decimali_significativi(newdata.G1, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(newdata.O1, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(newdata.G2, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(newdata.O2, 10, ".")

                                VariablePhysicalG1_G2_1_0_O1_O2_String =
                                            VariablePhysicalG1_G2_1_0_O1_O2_String &
                                            ", " & VariablePhysicalG &
                                            ", " & VariablePhysicalSizeString &
                                            ", " & VariableMinimumString &
                                            ", " & VariableMaximumString &
                                            ", " & ValoriFormato &
                                            ", " & dbBase &
                                            ", " & VariableIDSymbolBase64 &
                                            ", " & DisplayName
                                ' Either non-default value adds the third stage: G3 2 with O3 0 adds it.
                                If Not (newdata.G3 = 1) Or Not (newdata.O3 = 0) Then
                                    VariablePhysicalG1_G2_1_0_O1_O2_String += ", " & NUM_to_STRINGA_decimali_significativi(newdata.G3, 10, ".") & ", " & NUM_to_STRINGA_decimali_significativi(newdata.O3, 10, ".") & ", "
                                End If

                                ' One line per channel: factory name, then the comma-separated
                                ' fields, ending with ';'.
                                ETLLogPrintLine(WriterETL, FactoryName & "; " & VariablePhysicalG1_G2_1_0_O1_O2_String & ";")
                                'New File Row
                                r = Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Channels.NewRow()
                                r("Name") = FactoryName
                                r("DisplayName") = DisplayName
                                r("DeviceName") = dbBase
                                r("IDSymbolBase64") = VariableIDSymbolBase64
                                r("Unit") = ParametroAuxiliaryText
                                r("Format") = ValoriFormato
                                r("G1") = newdata.G1
                                r("O1") = newdata.O1
                                r("G2") = newdata.G2
                                r("O2") = newdata.O2
                                r("G3") = newdata.G3
                                r("O3") = newdata.O3
                                r("Signed") = VariablePhysicalSignedValue
                                r("Size") = VariablePhysicalsize
                                r("Minimum") = VariablePhysicalMinimumValue
                                r("Maximum") = VariablePhysicalMaximumValue
                                ' Same id source as the title rows, stored numerically.
                                r("EFIID") = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(VariabileConDatoProcessato.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI
                                r("IsNumeric") = True
                                r("IsFloat") = TempVariableNumericoFloat
                                r("DataRecordCount") = 0
                                r("VariableSamplingRate") = True
                                r("AverageSamplingRate") = 0
                                r("MinimumSamplingRate") = 0
                                r("MaximumSamplingRate") = 0
                                r("Managed") = True
                                Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Channels.Rows.Add(r)
                            End If
                        End If
                    Next indcan
                End If
            End If
        Next canint32

        ' MARKER scaling is fixed: unsigned, size 1, format 0, range 0 to 2 in the channel table.
        ETLLogPrintLine(WriterETL, "MARKER; 1, 0, 0, 1, N, 1, 0, 1;")
        r = Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Channels.NewRow()
        r("Name") = "MARKER"
        r("DisplayName") = "MARKER"
        r("DeviceName") = ""
        r("IDSymbolBase64") = ""
        r("Unit") = ""
        r("Format") = "0"
        r("G1") = 1
        r("O1") = 0
        r("G2") = 0
        r("O2") = 1
        r("G3") = 1
        r("O3") = 0
        r("Signed") = False
        r("Size") = 1
        r("Minimum") = 0
        r("Maximum") = 2
        r("EFIID") = 0
        r("IsNumeric") = True
        r("IsFloat") = False
        r("DataRecordCount") = 0
        r("VariableSamplingRate") = True
        r("AverageSamplingRate") = 0
        r("MinimumSamplingRate") = 0
        r("MaximumSamplingRate") = 0
        r("Managed") = True
        Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Channels.Rows.Add(r)

        ' Closing line of the block; the title rows written next follow it.
        ETLLogPrintLine(WriterETL, "End scaling:")

        Return ScalaValida
    End Function

    ''' <summary>
    ''' Before a snapshot save, recomputes each logged channel's minimum and maximum from the
    ''' display's custom limits. It writes them into the matching Channels row and refills
    ''' CurrentPartControls in the same order Stampa_scale used.
    ''' </summary>
    Sub Ridefinisci_min_max_per_stripchart(ByVal primafinestra As Int32, ByVal ultimafinestra As Int32)
        Dim result As Boolean
        Dim CurrentPartControlscolumcounter As Integer

        For canint32 As Integer = primafinestra To ultimafinestra
            If DisplayState.FormStates(canint32).Loaded And (DisplayState.FormStates(canint32).LogEnable Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Then
                If DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And (MYLOGMODE = LogModeEnum.FIXEDAREA Or MYLOGMODE = LogModeEnum.STRIPCHARTSNAPSHOT) Or Not DisplayState.DisplayForms(canint32).IsBackgroundLogWindow And Not (MYLOGMODE = LogModeEnum.FIXEDAREA) Then
                    For indcan As Integer = 1 To CShort(UBound(LogChannelIndexes, 1))
                        Dim GruppoLogDellaVariabile As Integer = LogChannelIndexes(indcan, 1)
                        Dim CtrlNum As Integer = LogChannelIndexes(indcan, 2)
                        If CtrlNum = canint32 Then
                            Dim VariabileConDatoProcessato As CtrlWinClass = CalibrationWindowLoader.GetCtrlByOrder(CShort(CtrlNum), GruppoLogDellaVariabile, result)
                            Dim VariablePhysicalMinimumValue As Double = VariabileConDatoProcessato.DtbLimMinimum_ING_scaled
                            Dim VariablePhysicalMaximumValue As Double = VariabileConDatoProcessato.DtbLimMaximum_ING_scaled
                            Select Case MYLOGMODE
                                Case LogModeEnum.STRIPCHARTSNAPSHOT
                                    VariablePhysicalMinimumValue = VariabileConDatoProcessato.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                    VariablePhysicalMaximumValue = VariabileConDatoProcessato.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                            End Select
                            ' Same filter as Stampa_scale, so the counter reaches the same rows.
                            Dim val As Boolean = LogManager.ShouldLogChannel(VariabileConDatoProcessato, False, False)
                            If val Then

                                CurrentPartControlscolumcounter += 1
                                Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).CurrentPartControls(CurrentPartControlscolumcounter - 1) = VariabileConDatoProcessato

                                Dim newdata As ScaleConverter

                                Select Case VariabileConDatoProcessato.RepresentationAndControlType
                                    Case 0
                                        newdata = DirectCast(VariabileConDatoProcessato.CustomScaling.Clone(), ScaleConverter)
                                    Case 256
                                        newdata = DirectCast(VariabileConDatoProcessato.CustomScaling.Clone(), ScaleConverter)
                                    Case Else
                                        newdata = New ScaleConverter
                                        Call EvneZa.MinMaxIngCalcolato(newdata, VariabileConDatoProcessato.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), 0, EvneZa.IsSigned(VariabileConDatoProcessato.RepresentationAndControlType), EvneZa.IsFloat(VariabileConDatoProcessato.DtbELFVarType), VariablePhysicalMinimumValue, VariablePhysicalMaximumValue, 0UL, 0UL)
                                End Select

                                ' Rows are addressed by column position, as added by Stampa_scale.
                                ' A failing row is logged and the remaining rows continue.
                                Try
                                    Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Channels.Rows(CurrentPartControlscolumcounter - 1).Item("Minimum") = VariablePhysicalMinimumValue
                                    Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).Channels.Rows(CurrentPartControlscolumcounter - 1).Item("Maximum") = VariablePhysicalMaximumValue
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try

                            End If
                        End If
                    Next indcan
                End If
            End If
        Next canint32

    End Sub
    ''' <summary>
    ''' Builds a file name from a mode prefix, a timestamp, Suffix and extension b. An empty Suffix
    ''' uses Now; otherwise InizioLog is used, so mid-saves and split parts of one session share its
    ''' stamp. Example: GENERAL, suffix "_A", extension EBL gives "LOG" plus that stamp plus
    ''' "_A.EBL".
    ''' </summary>
    Private Function Suggerisci_Nomefile(ByVal b As String, ByVal Suffix As String) As String
        Dim DataOraLog As DateTime

        If Suffix = "" Then DataOraLog = Now Else DataOraLog = InizioLog
        Select Case MYLOGMODE
            Case LogModeEnum.STRIPCHARTSNAPSHOT
                Return "STRIPCHARTSNAPSHOT_" & Format(DataOraLog, "yyyyMMddHHmmss") & Suffix & "." & b
            Case LogModeEnum.GENERAL
                Return "LOG" & Format(DataOraLog, "yyyyMMddHHmmss") & Suffix & "." & b
            Case LogModeEnum.FIXEDAREA
                Return "BACKGROUNDLOG" & Format(DataOraLog, "yyyyMMddHHmmss") & Suffix & "." & b
            Case LogModeEnum.MANUAL
                Return "STORE" & Format(DataOraLog, "yyyyMMddHHmmss") & Suffix & "." & b
            Case Else
                Return "UNDEFINED" & Format(DataOraLog, "yyyyMMddHHmmss") & Suffix & "." & b
        End Select

    End Function

    ''' <summary>
    ''' Opens the file with UTF-8, appending when ModeIO is Append and overwriting otherwise. With
    ''' ETL off it does nothing, and stream keeps its previous value.
    ''' </summary>
    Private Sub Reopen_Logger(ByRef stream As IO.StreamWriter, stringa As String, ModeIO As OpenMode, Optional mAccess As OpenAccess = OpenAccess.Default, Optional MShare As OpenShare = OpenShare.Default)
        If LogEtlChecked Then
            stream = My.Computer.FileSystem.OpenTextFileWriter(stringa, ModeIO = OpenMode.Append, System.Text.Encoding.UTF8)
        End If
    End Sub

    ''' <summary>
    ''' Closing is skipped with ETL off, matching the writer never being opened.
    ''' </summary>
    Private Sub Close_Logger(ByVal stream As IO.StreamWriter)
        If LogEtlChecked Then
            stream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Both overloads write only with ETL on, so callers don't need their own check.
    ''' </summary>
    Public Sub ETLLogPrintLine(localFileStreamWriter As IO.StreamWriter, OutPutString As String)
        If LogEtlChecked Then
            localFileStreamWriter.WriteLine(OutPutString)
        End If
    End Sub
    ''' <summary>
    ''' Writes one data row formatted by scrivi_stringa_log.
    ''' </summary>
    Public Sub ETLLogPrintLine(localFileStreamWriter As IO.StreamWriter, MyAcq As Acquisizione)
        If LogEtlChecked Then
            localFileStreamWriter.WriteLine(scrivi_stringa_log(MyAcq))
        End If
    End Sub

    ''' <summary>
    ''' Both trigger channels are built from the shared controller objects. They must exist before
    ''' Gestione_Log_Start or the per-cycle check reads their Enabled flags.
    ''' </summary>
    Public Sub New(ByVal LOGMODE_in As LogModeEnum, ByVal SezioneLog_in As String)
        MYLOGMODE = LOGMODE_in

        OneSingleRow = False
        SezioneLog = SezioneLog_in

        CondizionetriggerPerLoggare_memorizzata = False
        triggerModeLogging = New CalculatedChannel(MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, AppUtilities.RecentItems)

        triggerModeAlternativeInterval = New CalculatedChannel(MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, AppUtilities.RecentItems)

    End Sub
#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases the session and empties both buffers on the first call. Later calls only set
        ' the flag again.
        If Not Me.disposed Then
            If disposing Then
                If LoggerSessione IsNot Nothing Then LoggerSessione.Dispose()
                PreTriggerAcquisizioni.Clear()
                PostTriggerAcquisizioni.Clear()
            End If
        End If
        Me.disposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Nothing is left for a finalizer to do after the explicit dispose.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Closes the ETL writer and, with EBL on, the current part's binary writers, leaving every
    ''' temporary file in place.
    ''' </summary>
    Public Sub CloseTemporaryFilesForStripChartLog()
        Close_Logger(WriterETL)

        If LogEblChecked Then
            Me.LoggerSessione.SessionParts(Me.LoggerSessione.Sessione_ParteCorrente).CloseBinaryWriters()
        End If

    End Sub


    ''' <summary>
    ''' Values copied from the setup form and consumed by Gestione_Log_Start. Text fields are parsed
    ''' there with Val, and the two intervals are clamped.
    ''' </summary>
    Public Structure LogParameters
        Dim formaSetupLog_puntoevirgola_Text As String
        Dim formaSetupLog_LogDesc_Text As String

        Dim formaSetupLog_Topt_0_Checked As Boolean

        Dim formaSetupLog_channelname_customtitle_option_Checked As Boolean
        Dim formaSetupLog_DeviceNameAsPrefixToChannelName_Checked As Boolean

        Dim formaSetupLog_AutoSaveIntervalValue_text As String
        Dim formaSetupLog_StopAndRestartIntervalValue_text As String
        Dim formaSetupLog_PlaySound As Boolean

        Dim formaSetupLog_idcaninfile_Checked As Boolean
        Dim formaSetupLog_LogTime_Text As String
        Dim formaSetupLog_LogAlternativeTime_Text As String
        Dim formaSetupLog_EBL_Checked As Boolean
        Dim formaSetupLog_ETL_Checked As Boolean
        Dim formaSetupLog_MDF_Checked As Boolean
        Dim formaSetupLog_MDF_Extension As String
        Dim formaSetupLog_CustomLogFileName As Boolean
    End Structure

End Class
End Namespace
