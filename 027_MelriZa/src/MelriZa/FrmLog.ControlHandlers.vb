' Event handlers for the log settings form. Cancel persists the trigger and alternative-interval
' settings for the current log mode, then disposes that mode's log object and hides its status-bar
' icon. The checkboxes enable or disable their related inputs and push the enabled flag into
' _logSettings. Double-clicking a {channel,value} token in a condition box opens a channel picker
' and splices the choice back into the text. That text change then flows through the TextChanged
' handlers into SetFormula. Folder and colour pickers, interval validation, and the EBL/ETL pair
' (which keeps at least one output checked) complete the form.
Imports Nevron.Chart.WinForm
Imports ECTBaseClassLibrary.BaseClass
Imports ECTDbClassLibrary.JalvaNo
Imports GallaNor
Imports GallaNor.LowClass
Imports RemoteDeviceManagementInterface
Imports LandaVik
Imports AppState
Imports App.Devices
Imports StreamCopy
Imports DisplayLogging
Imports CalibrationLoading

Namespace MelriZa
Partial Public Class FrmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On cancel this value, not the current AMC checkbox state, is written back as the
    ''' "triggerModeLogging_Enable" setting for both the GENERAL and FIXEDAREA modes.
    ''' </summary>
    Private oldtriggerModeLogging_EnableValue As String

#Region "Gestione Eventi CheckBox"

#Region " GBox Log Event Handlers "
    ''' <summary>
    ''' Settings are persisted before the active log object is disposed, and the mode's Active flag
    ''' is cleared before UpdateLogStripVisibility runs, so the strip is refreshed from the cleared
    ''' flags. MANUAL mode persists nothing; it only tears down the manual log.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal b As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        ' The range 0 to UBound(DisplayState.FormStates) spans every entry of that array.
        _logSettings.Gestione_Log_End(0, UBound(DisplayState.FormStates), False, "", "")

        Select Case _logSettings.MYLOGMODE

            Case LogModeEnum.GENERAL
                ' GENERAL mode stores its eight keys under the "Log" section. FIXEDAREA stores the
                ' same keys under "BackGroundLog", so both modes keep separate trigger settings.
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeLogging_Enable", oldtriggerModeLogging_EnableValue, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeLogging_Condition", _conditionResult, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeLogging_sBefore", _alternativeConditionText, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeLogging_sAfter", _alternativeConditionResult, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeLogging_forEver", _loggingForeverSetting, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeAlternativeInterval_Enable", _alternativeIntervalEnableSetting, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeAlternativeInterval_Condition", _alternativeIntervalConditionSetting, False, False)
                ' This key name does not share the "triggerModeAlternativeInterval_" prefix used
                ' by the two lines above; whatever reads these settings back must use this exact
                ' spelling.
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Log", "triggerModeLoggingAlternativeInterval_sAfter", _alternativeIntervalAfterSetting, False, False)

                ' Clearing the reference and the Active flag after Dispose means later checks of
                ' GeneralLogActive will not lead to the disposed object.
                LogManager.GeneralLog.Dispose()
                LogManager.GeneralLog = Nothing
                LogManager.GeneralLogActive = False

                MdiController.MdiForm.SBL_LogAutoIco.Visible = False


            ' Same sequence as GENERAL, aimed at the fixed-area log, its flag and its own
            ' status-bar icon.
            Case LogModeEnum.FIXEDAREA
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeLogging_Enable", oldtriggerModeLogging_EnableValue, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeLogging_Condition", _conditionResult, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeLogging_sBefore", _alternativeConditionText, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeLogging_sAfter", _alternativeConditionResult, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeLogging_forEver", _loggingForeverSetting, False, False)

                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeAlternativeInterval_Enable", _alternativeIntervalEnableSetting, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeAlternativeInterval_Condition", _alternativeIntervalConditionSetting, False, False)
                MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "BackGroundLog", "triggerModeLoggingAlternativeInterval_sAfter", _alternativeIntervalAfterSetting, False, False)

                LogManager.FixedAreaLog.Dispose()
                LogManager.FixedAreaLog = Nothing
                LogManager.FixedAreaLogActive = False

                MdiController.MdiForm.SBL_LogFixedAreaAutoIco.Visible = False

            ' The manual record indicator is both hidden and disabled, unlike the automatic-mode
            ' icons, which are only hidden.
            Case LogModeEnum.MANUAL

                LogManager.ManualLog.Dispose()
                LogManager.ManualLog = Nothing
                LogManager.ManualLogActive = False

                MdiController.MdiForm.SBL_LogManRec.Visible = False
                MdiController.MdiForm.SBL_LogManRec.Enabled = False

        End Select

        LogManager.UpdateLogStripVisibility()

        Me.Close()

    End Sub


    ''' <summary>
    ''' Pressing Enter runs the same interval check as losing focus, so a value can be validated
    ''' without leaving the field.
    ''' </summary>
    Private Sub LogTime_KeyDown(ByVal b As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LogTime.KeyDown
        If e.KeyCode = Keys.Return Then
            ControlloIntervallo(LogTime)
        End If
    End Sub
    Private Sub LogTimeValidated(ByVal b As System.Object, ByVal e As System.EventArgs) Handles LogTime.LostFocus
        ControlloIntervallo(LogTime)
    End Sub

    ''' <summary>
    ''' Re-evaluates both trigger conditions against the current text of their result boxes, and
    ''' does nothing while _logSettings is Nothing.
    ''' </summary>
    Private Sub RefreshConditionResults(b As Object, e As EventArgs)
        If _logSettings IsNot Nothing Then
            _logSettings.triggerModeLogging.VerificaCondizione(ConditionResultTextBox.Text)
            _logSettings.triggerModeAlternativeInterval.VerificaCondizione(ConditionResultTextBoxAlternativeInterval.Text)
        End If
    End Sub

    Private Sub TriggerModeCheckedChanged(ByVal b As System.Object, ByVal e As System.EventArgs) Handles AMC.CheckedChanged
        AbilitaDisabilitaTriggermode()
    End Sub


    ''' <summary>
    ''' Public so callers can align the controls and triggerModeLogging.Enabled with AMC outside the
    ''' CheckedChanged event. The result box is cleared in both branches so a stale evaluation is
    ''' never left showing.
    ''' </summary>
    Public Sub AbilitaDisabilitaTriggermode()

        If AMC.Checked = True Then

            _logSettings.triggerModeLogging.Enabled = True

            ConditionResultTextBox.Text = ""
            ConditionTextBox.Enabled = True
            TBefore.Enabled = True
            TAfter.Enabled = True
            TimeAfterEnabled.Enabled = True
            forEverFlag.Enabled = True

        Else

            _logSettings.triggerModeLogging.Enabled = False

            ConditionResultTextBox.Text = ""
            ConditionTextBox.Enabled = False
            TBefore.Enabled = False
            TAfter.Enabled = False
            TimeAfterEnabled.Enabled = False
            forEverFlag.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Same pattern as AbilitaDisabilitaTriggermode, applied to the alternative interval condition
    ''' and its time field.
    ''' </summary>
    Public Sub AbilitaDisabilitaAlternateInteval()
        If AlternativeIntervalEnable.Checked = True Then
            _logSettings.triggerModeAlternativeInterval.Enabled = True
            ConditionResultTextBoxAlternativeInterval.Text = ""
            ConditionTextBoxAlternativeInterval.Enabled = True
            LogAlternativeTime.Enabled = True
        Else
            _logSettings.triggerModeAlternativeInterval.Enabled = False
            ConditionResultTextBoxAlternativeInterval.Text = ""
            ConditionTextBoxAlternativeInterval.Enabled = False
            LogAlternativeTime.Enabled = False
        End If
    End Sub

    Private Sub ConditionTextBoxMouseDown(ByVal b As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ConditionTextBox.MouseDoubleClick
        CambiaCanale(ConditionTextBox, e)
    End Sub
    ''' <summary>
    ''' Finds the {..} pair around the double-clicked character. Example: text "x{AB,*3}y" clicked
    ''' on 'B' (char index 3) gives l=8 and p=2, so the token is "AB,*3". The dialog then edits that
    ''' channel, and the token is rebuilt from the result. Writing ConditionTextBox.Text fires the
    ''' box's TextChanged handler, which re-applies the formula.
    ''' </summary>
    Public Sub CambiaCanale(ConditionTextBox As TextBox, e As System.Windows.Forms.MouseEventArgs)

        Dim l As Integer
        Dim p As Integer
        Dim strdoppiograffa As String

        ' GetCharIndexFromPosition is 0-based and InStr/InStrRev are 1-based, hence the +1. l is
        ' the first '}' at or after the click and p is the last '{' at or before it, both 1-based.
        l = InStr(ConditionTextBox.GetCharIndexFromPosition(e.Location) + 1, ConditionTextBox.Text, "}") 'trova }
        p = InStrRev(ConditionTextBox.Text, "{", ConditionTextBox.GetCharIndexFromPosition(e.Location) + 1)  'trova {

        ' Requires a '{' to exist and the '}' to come after it; a click outside any brace pair
        ' leaves the text unchanged.
        If p > 0 And l > p Then

            strdoppiograffa = Mid(ConditionTextBox.Text, p + 1, l - p - 1)
            If strdoppiograffa.Contains(",") Then

                Dim canali() As String
                canali = Split(strdoppiograffa, ",")

                ' Only tokens with exactly one comma are handled; "A,B,C" splits into three parts
                ' and is ignored.
                If canali.Length = 2 Then
                    canali(0) = canali(0).Trim
                    canali(1) = canali(1).Trim
                    SuperDebugPrint(canali(0) & "   " & canali(1))

                    ' The 1-based p doubles as the 0-based index of the first character after '{';
                    ' with "x{AB,*3}y" that selects "AB,*3" (start 2, length 5).
                    ConditionTextBox.SelectionStart = p
                    ConditionTextBox.SelectionLength = l - p - 1

                    ' These settings prepare the shared display state for the channel dialog; the
                    ' channel name is passed upper-cased.
                    DisplayState.Settings.UnitCode = CalibrationLoader.SharedMessage
                    DisplayState.Settings.LastOrAverage = CalibrationLoader.SharedCounter
                    DisplayState.Settings.MinValue = ""
                    DisplayState.Settings.ElementNumber = 0
                    AppUtilities.SaveDeviceInformation(canali(0).ToUpper)
                    DisplayState.Settings.ShowUnitCodeGroup = True
                    DisplayState.Settings.ShowElementNumber = False
                    DisplayState.Settings.GroupName = "Channels"
                    DisplayState.Settings.Browse_ElementNumber = False
                    DisplayState.Settings.Browse_minValue = True

                    ' The dialog works on a single freshly reset page record.
                    ReDim DisplayState.PageRecords(0)
                    DisplayState.PageRecords(0).Reset()

                    ' A value starting with '*' is read as a group number once every '*' is
                    ' removed ("*3" gives 3). A non-numeric remainder leaves Group as Reset set
                    ' it. Any other value is kept as the caption.
                    If canali(1).Trim.StartsWith("*") Then

                        Dim mC As String
                        mC = canali(1).Replace("*", "")
                        If IsNumeric(mC) Then
                            DisplayState.PageRecords(0).Group = CInt(mC)
                        End If
                    Else

                        DisplayState.PageRecords(0).Caption = canali(1).Trim

                    End If


                    DisplayState.Settings.ShowUnitCodeGroup = True
                    DisplayState.Settings.ShowElementNumber = False
                    DisplayState.Settings.GroupName = "Channels"

                    ' Timer1 is forced True for the length of the modal dialog, then restored to
                    ' the value it had before.
                    Dim PrecTimer1 As Boolean = MdiController.Timer1

                    MdiController.Timer1 = True

                    DisplayState.PendingCount = -1
                    FrmDeviceChannel.ShowDialog(frmMDI)
                    MdiController.Timer1 = PrecTimer1

                    ' An empty ChannelName leaves the text untouched. Otherwise NoUnitMinValue
                    ' chooses between the caption form "name,caption" and the group form
                    ' "name,*group". A group below zero, or an empty caption, skips the rewrite.
                    If DisplayState.Settings.ChannelName <> "" Then
                        If DisplayState.Settings.NoUnitMinValue Then
                            If DisplayState.PageRecords(0).Caption <> "" Then
                                Dim v As String
                                v = DisplayState.PageRecords(0).Caption
                                ' Keeps everything up to and including '{' plus everything from
                                ' '}' on. For "x{AB,*3}y" with p=2 and l=8 this is "x{" + new
                                ' token + Substring(7, 2) = "}y".
                                ConditionTextBox.Text = ConditionTextBox.Text.Substring(0, p) & DisplayState.Settings.ChannelName & "," & v & ConditionTextBox.Text.Substring(l - 1, ConditionTextBox.Text.Length - l + 1)
                            End If
                        Else
                            If Val(DisplayState.PageRecords(0).Group) > -1 Then
                                Dim v As String
                                v = "*" & CStr(DisplayState.PageRecords(0).Group).Trim
                                ConditionTextBox.Text = ConditionTextBox.Text.Substring(0, p) & DisplayState.Settings.ChannelName & "," & v & ConditionTextBox.Text.Substring(l - 1, ConditionTextBox.Text.Length - l + 1)
                            End If
                        End If
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every edit, including the rewrite done by CambiaCanale, clears the old result and passes the
    ''' full text to SetFormula.
    ''' </summary>
    Private Sub ApplyLoggingCondition(ByVal b As System.Object, ByVal e As System.EventArgs) Handles ConditionTextBox.TextChanged
        ConditionResultTextBox.Text = ""
        _logSettings.triggerModeLogging.SetFormula(DisplayState.IsTooltipShown, ConditionTextBox.Text, True, MdiController.CurrentAlterDeviceMode)
    End Sub

    Private Sub ForEverFlagChanged(ByVal b As System.Object, ByVal e As System.EventArgs) Handles forEverFlag.CheckedChanged
        ' The checkbox state is copied straight into _logSettings with no other validation.
        _logSettings.triggerModeLogging_forEver = forEverFlag.Checked
    End Sub

    Private Sub PlaceholderHandler(ByVal b As System.Object, ByVal e As System.EventArgs) Handles ActivationGroup.Enter

    End Sub

    Private Sub AlternativeIntervalEnableChanged(ByVal b As System.Object, ByVal e As System.EventArgs) Handles AlternativeIntervalEnable.CheckedChanged
        AbilitaDisabilitaAlternateInteval()
    End Sub

    ''' <summary>
    ''' Reuses the same channel picker; its rewrite fires ApplyAlternativeIntervalCondition instead.
    ''' </summary>
    Private Sub AlternativeConditionMouseDown(ByVal b As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ConditionTextBoxAlternativeInterval.MouseDoubleClick
        CambiaCanale(ConditionTextBoxAlternativeInterval, e)
    End Sub

    Private Sub ApplyAlternativeIntervalCondition(ByVal b As System.Object, ByVal e As System.EventArgs) Handles ConditionTextBoxAlternativeInterval.TextChanged
        ConditionResultTextBoxAlternativeInterval.Text = ""

        _logSettings.triggerModeAlternativeInterval.SetFormula(DisplayState.IsTooltipShown, ConditionTextBoxAlternativeInterval.Text, True, MdiController.CurrentAlterDeviceMode)
    End Sub

    ''' <summary>
    ''' Enter and focus loss validate the alternative interval the same way as LogTime.
    ''' </summary>
    Private Sub LogAlternativeTimeKeyDown(ByVal b As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LogAlternativeTime.KeyDown
        If e.KeyCode = Keys.Return Then
            ControlloIntervallo(LogAlternativeTime)
        End If
    End Sub

    Private Sub LogAlternativeTimeValidated(ByVal b As System.Object, ByVal e As System.EventArgs) Handles LogAlternativeTime.LostFocus
        ControlloIntervallo(LogAlternativeTime)
    End Sub

#End Region

#End Region

    Private Sub UnusedAlternativeHandler(b As Object, e As EventArgs) Handles LogTime.TextChanged

    End Sub

    ''' <summary>
    ''' The dialog opens at the current _logDescription only when that folder exists. Cancel leaves
    ''' _logDescription and the displayed value unchanged.
    ''' </summary>
    Private Sub BrowseLogDirectoryClick(b As Object, e As EventArgs) Handles OutputDirectoryBrowse.Click
        Dim fb As New FolderBrowserDialog
        fb.Description = MdiController.GetLocalizedText("CmdOpenFile", "SAVE_LOGDIRECTORY_TITLE", Nothing)


        If IO.Directory.Exists(_logDescription) Then
            fb.SelectedPath = _logDescription
        End If

        Dim ris = fb.ShowDialog(frmMDI)

        If ris = Windows.Forms.DialogResult.OK Then
            _logDescription = fb.SelectedPath
            RinfrescaOutputdirectoryValue(_logDescription)
        End If

    End Sub
    ''' <summary>
    ''' The preview's BackColor holds the chosen marker colour; cancelling keeps the previous one.
    ''' </summary>
    Private Sub PickMarkerColorClick(b As Object, e As EventArgs) Handles MarkerColorCommand.Click
        Dim b1 As New ColorDialog
        b1.Color = MarkerColorPreview.BackColor
        Dim ris = b1.ShowDialog(frmMDI)
        If ris = Windows.Forms.DialogResult.OK Then
            MarkerColorPreview.BackColor = b1.Color
        End If
    End Sub


    ''' <summary>
    ''' If EBL and ETL both end up unchecked, EBL is re-checked unless MDF is both visible and
    ''' checked. Re-checking raises CheckedChanged again, but the condition is then false, so there
    ''' is no loop. Example: ETL is off and MDF is hidden, so unchecking EBL ticks it straight back.
    ''' </summary>
    Private Sub EnsureEblDefault(b As Object, e As EventArgs) Handles EBL.CheckedChanged

        If (EBL.Checked = False And ETL.Checked = False) Then
            If (MDF.Checked = False Or MDF.Visible = False) Then EBL.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of EnsureEblDefault for ETL, so whichever box is unchecked last is the one restored.
    ''' </summary>
    Private Sub EnsureEtlDefault(b As Object, e As EventArgs) Handles ETL.CheckedChanged
        If (ETL.Checked = False And EBL.Checked = False) Then
            If (MDF.Checked = False Or MDF.Visible = False) Then ETL.Checked = True
        End If
    End Sub
End Class
End Namespace
