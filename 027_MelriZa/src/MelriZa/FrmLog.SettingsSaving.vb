' Saves the log setup entered on this form and then starts logging with it. SaveLogSettings first
' checks that the chosen directory can be written to. It then writes each setting as a key,
' through DeviceXmlStore.Salva_Settaggi, under a group named after the current log mode. Numeric
' boxes are clamped, and a clamped value is written back into its box so the saved text matches
' what is shown. Next the method marks the mode active in LogManager and copies the same control
' values into a LogParameters value that it passes to _logSettings.Gestione_Log_Start; for the
' general and fixed-area modes it also stores those parameters in a fixed LogManager slot with
' fresh row buffers. The form closes itself only after all of this has run.
Imports ECTDbClassLibrary
Imports VallaLin
Imports ECTDbClassLibraryTxt
Imports LandaVik
Imports IxneLor
Imports ECTBaseClassLibrary.BaseWrapperPlotListClass
Imports GallaNor.CommonModuleAC
Imports LorneDor
Imports GallaNor.UtilityAC
Imports GallaNor
Imports IxneLor.MsgBoxAC
Imports App.Devices
Imports StreamCopy
Imports DisplayLogging
Imports AppState
Imports BitSequenceConversion
Imports Dialogs

Namespace MelriZa
Partial Public Class FrmLog
    Inherits Form

#Region "Save Button"


    ''' <summary>
    ''' Runs the whole save-and-start sequence. The order is fixed: check the directory, save the
    ''' keys for the mode, save the shared keys, set the LogManager flags, start the log, then fill
    ''' the slot for the mode and close.
    ''' </summary>
    Private Sub SaveLogSettings()
        ' Setup LOGGING parameter
        If TorriRix.FileSystem.HasWritePermissionOnDir(_logDescription) = False Then
            ' If _logDescription cannot be written, message 203 from the language data set is
            ' shown and the method returns at once. Nothing is saved, no flag changes, and the
            ' form stays open because Me.Close at the end is never reached.
            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 203, Nothing)
            Exit Sub
        End If
        ' The enum value of the current mode is used directly as the index here, while the
        ' per-mode code near the end uses the literal slots 0 and 1.
        LogManager.LogSlotIndexes(_logSettings.MYLOGMODE) = 0
        ' logmode becomes the settings group that every following Salva_Settaggi call writes
        ' under: "Log", "BackGroundLog" or "ManualLog" for the three handled modes.
        Dim logmode As String = ""
        ' Despite its name, this is a scratch string reused for every value written below, not
        ' only the marker color.
        Dim szMarkerColorString$
        ' Reused in turn for the Time, AutoSaveInterval and StopAndRestartInterval boxes.
        Dim dMyNumber#
        Dim myLogParam As LogClass.LogParameters

        ' Only the general and fixed-area modes save the alternative-time and trigger keys; manual
        ' mode only names its group and then shares the common keys written after this block.
        Select Case _logSettings.MYLOGMODE
            Case LogModeEnum.GENERAL
                MdiController.MdiForm.SBL_LogAutoIco.Visible = True   'voce del menu LOG abilitata
                logmode = "Log"
                ' The preview color, converted by GetIntColorFromNET, is kept in
                ' LogManager.SpareCounter and also saved as the trimmed decimal text of that
                ' number.
                LogManager.SpareCounter = GetIntColorFromNET(MarkerColorPreview.BackColor)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "MarkerColor", CStr(LogManager.SpareCounter).Trim, False, False)
                Dim UpTime As Double
                ' Val reads the leading number of the text. An empty box counts as 0, which the
                ' check below then raises to the lower bound.
                If LogAlternativeTime.Text <> "" Then UpTime = Val(LogAlternativeTime.Text) Else UpTime = 0
                ' The lower bound is SetFastPollInterval() / 1000 and the upper bound is 60000.
                ' For example, if the call returns 250, an entry of 0.1 becomes 0.25 and the box
                ' is rewritten. An entry already in range is saved exactly as typed, because the
                ' Text, not UpTime, is what gets stored.
                If UpTime < BitSequenceHelper.SetFastPollInterval() / 1000 Then
                    UpTime = BitSequenceHelper.SetFastPollInterval() / 1000
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(UpTime, 3, ".")
                ElseIf UpTime > 60000 Then
                    UpTime = 60000
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(UpTime, 3, ".")
                End If
                szMarkerColorString$ = LogAlternativeTime.Text
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "AlternativeTime", szMarkerColorString$, False, False)

                ' Each checkbox is saved as "1" when checked and "0" otherwise.
                If AMC.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_Enable", szMarkerColorString$, False, False)

                ' The trigger condition and the before/after texts are saved as typed, with no
                ' range check.
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_Condition", ConditionTextBox.Text, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_sBefore", TBefore.Text, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_sAfter", TAfter.Text, False, False)

                If forEverFlag.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_forEver", szMarkerColorString$, False, False)


                If AlternativeIntervalEnable.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeAlternativeInterval_Enable", szMarkerColorString$, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeAlternativeInterval_Condition", ConditionTextBoxAlternativeInterval.Text, False, False)
                ' The after value here comes from the control's Value and is trimmed before
                ' saving, unlike the plain text boxes above.
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLoggingAlternativeInterval_sAfter", TAfterAlternativeInterval.Value.ToString.Trim, False, False)


            ' Writes the same trigger and alternative-time keys as the general branch, without
            ' MarkerColor, under the BackGroundLog group. The two branches are separate copies, so
            ' editing one leaves the other unchanged.
            Case LogModeEnum.FIXEDAREA
                MdiController.MdiForm.SBL_LogFixedAreaAutoIco.Visible = True   'voce del menu LOG abilitata
                logmode = "BackGroundLog"
                Dim UpTime As Double
                If LogAlternativeTime.Text <> "" Then UpTime = Val(LogAlternativeTime.Text) Else UpTime = 0
                If UpTime < BitSequenceHelper.SetFastPollInterval() / 1000 Then
                    UpTime = BitSequenceHelper.SetFastPollInterval() / 1000
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(UpTime, 3, ".")
                ElseIf UpTime > 60000 Then
                    UpTime = 60000
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(UpTime, 3, ".")
                End If
                szMarkerColorString$ = LogAlternativeTime.Text
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "AlternativeTime", szMarkerColorString$, False, False)

                If AMC.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_Enable", szMarkerColorString$, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_Condition", ConditionTextBox.Text, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_sBefore", TBefore.Text, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_sAfter", TAfter.Text, False, False)

                If forEverFlag.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLogging_forEver", szMarkerColorString$, False, False)

                If AlternativeIntervalEnable.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeAlternativeInterval_Enable", szMarkerColorString$, False, False)


                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeAlternativeInterval_Condition", ConditionTextBoxAlternativeInterval.Text, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "triggerModeLoggingAlternativeInterval_sAfter", TAfterAlternativeInterval.Value.ToString.Trim, False, False)


            ' Manual mode saves no mode-specific keys; only the shared keys below are written
            ' under ManualLog.
            Case LogModeEnum.MANUAL
                logmode = "ManualLog"

        End Select
        ' From here on, every key is written for all three modes under the group chosen above.
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "Directory", _logDescription, False, False)

        If LogTime.Text <> "" Then
            Try
                ' Any exception while parsing is printed with SuperDebugPrint and the value falls
                ' back to 0, which the clamp below then raises.
                dMyNumber = Val(LogTime.Text)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                dMyNumber = 0
            End Try
        Else
            dMyNumber = 0
        End If
        ' Same bounds as the alternative time. For example, with a lower bound of 0.25, an entry
        ' of "abc" gives 0, so the box becomes 0.25 and that text is saved.
        If dMyNumber < BitSequenceHelper.SetFastPollInterval() / 1000 Then
            dMyNumber = BitSequenceHelper.SetFastPollInterval() / 1000
            LogTime.Text = NUM_to_STRINGA_decimali_significativi(dMyNumber, 3, ".")
        ElseIf dMyNumber > 60000 Then
            dMyNumber = 60000
            LogTime.Text = NUM_to_STRINGA_decimali_significativi(dMyNumber, 3, ".")
        End If
        szMarkerColorString$ = LogTime.Text
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "Time", szMarkerColorString$, False, False)


        If AutoSaveInterval.Text <> "" Then
            Try
                dMyNumber = Val(AutoSaveInterval.Text)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                dMyNumber = 0
            End Try
        Else
            dMyNumber = 0
        End If
        ' Clamped to 0 through 3600 and rewritten with 0 passed as the digits argument. For
        ' example, -5 becomes 0 and 5000 becomes 3600.
        If dMyNumber < 0 Then
            dMyNumber = 0
            AutoSaveInterval.Text = NUM_to_STRINGA_decimali_significativi(dMyNumber, 0, ".")
        ElseIf dMyNumber > 3600 Then
            dMyNumber = 3600
            AutoSaveInterval.Text = NUM_to_STRINGA_decimali_significativi(dMyNumber, 0, ".")
        End If
        szMarkerColorString$ = AutoSaveInterval.Text
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "AutoSaveInterval", szMarkerColorString$, False, False)


        If PlaySound.Checked = False Then szMarkerColorString$ = "0" Else szMarkerColorString$ = "1"
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "PlaySoundAfterAutoSaving", szMarkerColorString$, False, False)


        If StopAndRestartInterval.Text <> "" Then
            Try
                dMyNumber = Val(StopAndRestartInterval.Text)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                dMyNumber = 0
            End Try
        Else
            dMyNumber = 0
        End If
        ' Clamped to 0 through 2592000. For example, 3000000 is cut to 2592000 and the box is
        ' rewritten before the text is saved.
        If dMyNumber < 0 Then
            dMyNumber = 0
            StopAndRestartInterval.Text = NUM_to_STRINGA_decimali_significativi(dMyNumber, 0, ".")
        ElseIf dMyNumber > 2592000 Then
            dMyNumber = 2592000
            StopAndRestartInterval.Text = NUM_to_STRINGA_decimali_significativi(dMyNumber, 0, ".")
        End If
        szMarkerColorString$ = StopAndRestartInterval.Text
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "StopAndRestartInterval", szMarkerColorString$, False, False)


        ' The meaning is inverted here: TimeOptionZero checked saves "0", and unchecked saves "1".
        If TimeOptionZero.Checked = True Then szMarkerColorString$ = "0" Else szMarkerColorString$ = "1"
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "TimeFormat", szMarkerColorString$, False, False)


        If AddDeviceNameAsPrexif.Checked Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "DeviceNameAsPrefixToChannelName", szMarkerColorString$, False, False)


        ' Also inverted: the custom-title option checked saves "0", and otherwise "1" is saved.
        If channelname_customtitle_option.Checked Then szMarkerColorString$ = "0" Else szMarkerColorString$ = "1"
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "ChannelName", szMarkerColorString$, False, False)


        If idcaninfile.Checked = True Then szMarkerColorString$ = "1" Else szMarkerColorString$ = "0"
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "IDCanInFile", szMarkerColorString$, False, False)

        ' The replacement text is saved raw, without masking or a length check.
        szMarkerColorString$ = puntoevirgola.Text
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "semi-colon_replacement", szMarkerColorString$, False, False)


        ' The EBL, ETL and MDF flags each save "1" or "0" under their own key.
        If EBL.Checked = True Then
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "EBL", "1", False, False)
        Else
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "EBL", "0", False, False)
        End If
        If ETL.Checked = True Then
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "ETL", "1", False, False)
        Else
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "ETL", "0", False, False)
        End If
        If MDF.Checked = True Then
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "MDF", "1", False, False)
        Else
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "MDF", "0", False, False)
        End If
        ' Only ASCII letters, digits, space, '-' and '_' are passed as allowed characters for the
        ' saved extension. The log parameters below take the same masked value.
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, logmode, "MDF_Extension", MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", ""), False, False)

        ' The mode's pending flag is cleared and its active flag set before Gestione_Log_Start
        ' runs below.
        Select Case _logSettings.MYLOGMODE
            Case LogModeEnum.FIXEDAREA
                LogManager.FixedAreaUpdatePending = False
                LogManager.FixedAreaLogActive = True
            Case LogModeEnum.GENERAL
                LogManager.GeneralUpdatePending = False
                LogManager.GeneralLogActive = True
            Case LogModeEnum.MANUAL
                LogManager.ManualUpdatePending = False
                LogManager.ManualLogActive = True
                ' The manual record icon is shown only when AutoLogIconsEnabled is set, but it is
                ' enabled either way.
                MdiController.MdiForm.SBL_LogManRec.Visible = LogManager.AutoLogIconsEnabled
                MdiController.MdiForm.SBL_LogManRec.Enabled = True
                ' Manual logging gets no trigger window: before/after are zeroed, forEver is
                ' cleared, and the trigger is given an empty formula and then enabled.
                _logSettings.triggerModeLogging_sBefore = 0
                _logSettings.triggerModeLogging_sAfter = 0
                _logSettings.triggerModeLogging_forEver = False
                _logSettings.triggerModeLogging.SetFormula(DisplayState.IsTooltipShown, "", True, MdiController.CurrentAlterDeviceMode)
                _logSettings.triggerModeLogging.Enabled = True
        End Select

        ' These copies are taken after clamping, so LogTime, AutoSaveInterval,
        ' StopAndRestartInterval and LogAlternativeTime hold the same text that was just saved.
        myLogParam.formaSetupLog_puntoevirgola_Text = puntoevirgola.Text
        myLogParam.formaSetupLog_LogDesc_Text = LogDesc.Text
        myLogParam.formaSetupLog_Topt_0_Checked = TimeOptionZero.Checked
        myLogParam.formaSetupLog_channelname_customtitle_option_Checked = channelname_customtitle_option.Checked
        myLogParam.formaSetupLog_DeviceNameAsPrefixToChannelName_Checked = AddDeviceNameAsPrexif.Checked
        myLogParam.formaSetupLog_AutoSaveIntervalValue_text = AutoSaveInterval.Text
        myLogParam.formaSetupLog_StopAndRestartIntervalValue_text = StopAndRestartInterval.Text
        myLogParam.formaSetupLog_PlaySound = PlaySound.Checked
        myLogParam.formaSetupLog_idcaninfile_Checked = idcaninfile.Checked
        myLogParam.formaSetupLog_LogTime_Text = LogTime.Text
        myLogParam.formaSetupLog_LogAlternativeTime_Text = LogAlternativeTime.Text
        myLogParam.formaSetupLog_EBL_Checked = EBL.Checked
        myLogParam.formaSetupLog_ETL_Checked = ETL.Checked
        myLogParam.formaSetupLog_MDF_Checked = MDF.Checked
        ' The same mask as the saved MDF_Extension key is applied, so the parameters and the
        ' stored setting agree.
        myLogParam.formaSetupLog_MDF_Extension = MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", "")
        ' This field is taken from BitSequenceHelper.IsAlarmEnabled rather than from a control on
        ' this form.
        myLogParam.formaSetupLog_CustomLogFileName = BitSequenceHelper.IsAlarmEnabled
        ' Starts the log with these parameters over the index range 0 to
        ' UBound(DisplayState.FormStates).
        _logSettings.Gestione_Log_Start(myLogParam, 0, UBound(DisplayState.FormStates))

        ' The general mode uses slot 0 and the fixed-area mode uses slot 1. Manual mode gets no
        ' slot parameters or buffers here.
        Select Case _logSettings.MYLOGMODE
            Case LogModeEnum.GENERAL
                LogManager.LogParametersByDisplay(0) = myLogParam

                LogManager.LogSlotIndexes(0) = 0
                ' New lists replace any rows left in the slot from an earlier run, so buffered and
                ' backup rows start empty.
                LogManager.LogRowsBuffer(0) = New List(Of String)
                LogManager.LogRowsBuffer(0).Clear()
                LogManager.LogRowsBackup(0) = New List(Of String)
                LogManager.LogRowsBackup(0).Clear()
                ' The start sound plays only in general mode, and only when GetFreezeRayStatus
                ' returns True. A playback failure is just printed and does not stop the save.
                If GetFreezeRayStatus() = True Then
                    Try
                        My.Computer.Audio.Play(My.Resources.LoggerStart, AudioPlayMode.Background)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try

                End If
            Case LogModeEnum.FIXEDAREA
                LogManager.LogParametersByDisplay(1) = myLogParam

                LogManager.LogSlotIndexes(1) = 0
                LogManager.LogRowsBuffer(1) = New List(Of String)
                LogManager.LogRowsBuffer(1).Clear()
                LogManager.LogRowsBackup(1) = New List(Of String)
                LogManager.LogRowsBackup(1).Clear()
        End Select

        ' Reached only on the success path; the early exit for an unwritable directory leaves the
        ' form open.
        Me.Close()
    End Sub


#End Region

End Class


End Namespace
