' Refreshes the info status strip of one calibration window from the state of the device selected
' for it, then reacts when the window's up-and-running state changes. The main routine reads
' ApplicationState.Calibrations at myWindowIndex and builds a label text, a tooltip and a colour
' pair. These come either from the table file (TabelType 0) or from the ECTCommObj.DevIDVAR entry
' for the selected device key. It writes each strip property only when the value differs and
' repaints the strip once at the end if anything changed. Along the way it also sets
' ApplicationState.CurrentFileName, ApplicationState.SelectedIndex and UpAndRunning, and the next
' call compares against UpAndRunning. Clicking the name label passes a non-empty tooltip to
' ShowElfTip for TabelType 1 windows.
#Region "Imports"

Imports App.State

#End Region

Namespace DalmeTra
Partial Public Class CalibC
    Inherits UserControl

#Region "Variabili"

#End Region

    ''' <summary>
    ''' Can be called repeatedly. Most strip writes and the repaint happen only on change, so a call
    ''' with nothing new does not touch the control.
    ''' </summary>
    Public Sub EvidenziaComunicazioneInInfoBar_finestra()
        Dim needrefresh As Boolean
        Dim partnumberstring As String
        Dim MyLineStateErrorString, MyBitRateStateErrorString As String
        ' i and myWindowIndex are used interchangeably below; both index the same calibration
        ' window.
        Dim i As Integer = myWindowIndex
        Dim MyAnswerCANID As String
        Dim PartNumber As String = ""
        Dim ToolTipPartNumber As String = ""
        Dim InfoStatusStripBackColor As Color = Color.WhiteSmoke
        Dim InfoStatusStripForeColor As Color = Color.Black
        Dim strMyString As String = ""
        Dim ErrorSuffix As String

        ' A window with no device selected is left exactly as it was, including UpAndRunning.
        If (ApplicationState.Calibrations(i).Device_selezionato_DeviceKey Is Nothing) Then
            Exit Sub
        End If

        ' Every DevIDVAR(key) lookup below depends on this check, so removing it would turn an
        ' unknown key into a lookup failure.
        If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey) Then
            Exit Sub
        End If

        ' While a write is in progress, the strip and UpAndRunning are frozen so this refresh
        ' cannot trigger the reload or reset logic at the end.
        If App.Data.StartupModule.ActiveCalibrationModifier.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone Then
            Exit Sub
        End If

        ' Becomes 1 only in the online branch where StaticTableStartAddress.IsOK is true; every
        ' other path leaves it at 0.
        Dim ComunicationStatus As Integer = 0

        ' Snapshot of UpAndRunning taken before the branches below update it; the block at the end
        ' compares the two to detect an up or down transition.
        Dim commandcheckifup As Boolean = UpAndRunning

        Select Case ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType
            ' File-based table. Setting both flags to True makes the transition block at the end
            ' do nothing. The label shows the file name without extension, and the tooltip shows
            ' the full path.
            Case = 0
                UpAndRunning = True
                commandcheckifup = True
                InfoStatusStripBackColor = Color.WhiteSmoke
                InfoStatusStripForeColor = Color.Black
                PartNumber = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ApplicationState.Calibrations(i).file_tabella)
                ToolTipPartNumber = ApplicationState.Calibrations(i).file_tabella
            Case Else
                ' Device not online: the label is cleared and the tooltip stays empty.
                If Not EnrollCurrentDeviceIsOnline(i) Then
                    UpAndRunning = False
                    InfoStatusStripBackColor = Color.WhiteSmoke
                    InfoStatusStripForeColor = Color.Black
                    PartNumber = ""
                Else
                    ' The " (29BIT)" suffix is placed right after the answer id in every device
                    ' label built below.
                    If ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).App_Extended_CAN_Id_Flag Then
                        strMyString = " (29BIT)"
                    End If
                    ' For SourceError 1 the tooltip becomes "FW error: ", a line break, "DEV FW
                    ' ID:" plus SourceIDValue, a line break, then "ECU FW ID:" plus
                    ' SourceErrorText. For 2 it becomes "FW error: DEV FW ID ?". Any other
                    ' positive value leaves just "FW error: ".
                    If ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).SourceError > 0 Then
                        ErrorSuffix = "FW error: "
                        Select Case ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).SourceError
                            Case 1
                                ErrorSuffix = ErrorSuffix & vbCrLf & "DEV FW ID:" & ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).SourceIDValue & vbCrLf &
                                              "ECU FW ID:" & ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).SourceErrorText
                            Case 2
                                ErrorSuffix = ErrorSuffix & "DEV FW ID ?"
                        End Select
                        ' MyAnswerCANID takes the place of the "<->" arrow in labels for devices
                        ' not linked, so a firmware error reads as "?FW".
                        MyAnswerCANID = "?FW"
                    Else
                        ErrorSuffix = ""
                        MyAnswerCANID = "?"
                    End If
                    ' There are three label branches: session online with a valid static table
                    ' address, session online without one, and session offline. Only the first
                    ' shows the "<->" arrow.
                    If CalibrationEditorCore.CalibrationSession.IsOnline Then

                        If ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).StaticTableStartAddress.IsOK Then
                            ' A failed line state wraps the line string in "!" markers. A good one
                            ' copies the line string into ApplicationState.CurrentFileName as a
                            ' side effect.
                            If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineState_Application Then
                                MyLineStateErrorString = "!"
                            Else
                                MyLineStateErrorString = ""
                                ApplicationState.CurrentFileName = ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application
                            End If
                            ' Same pattern for the bit rate. A good state copies
                            ' BitRate_Application into ApplicationState.SelectedIndex.
                            If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRateState_Application Then
                                MyBitRateStateErrorString = "!"
                            Else
                                MyBitRateStateErrorString = ""
                                ApplicationState.SelectedIndex = ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application
                            End If
                            ' If either the line state or the bit rate state fails, the label
                            ' turns red on yellow and the device counts as not up.
                            If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineState_Application _
                               Or Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRateState_Application Then
                                UpAndRunning = False
                                InfoStatusStripBackColor = Color.Yellow
                                InfoStatusStripForeColor = Color.Red
                            Else
                                UpAndRunning = True
                                InfoStatusStripBackColor = Color.WhiteSmoke
                                InfoStatusStripForeColor = Color.Black
                            End If
                            Dim ArrowString As String = "<->"
                            ComunicationStatus = 1
                            Dim PartnumberSupplement As String = ""
                            ' The bit rate is appended unless the line string equals the name of
                            ' line type code 4. For example, a bit rate of 500 with a good state
                            ' adds ",500", and with a failed state adds ",!500!".
                            If Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application) <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then
                                PartnumberSupplement = "," & MyBitRateStateErrorString &
                                                       Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application) &
                                                       MyBitRateStateErrorString
                            End If
                            ' The ids are formatted as "0x" plus Hex before F_CANK_Id is applied,
                            ' so an ask id of 2016 is passed as "0x7E0". The result is "ID <->
                            ' ask,answer(29BIT),line,bitrate".
                            PartNumber = "ID " & ArrowString & " " & ApplicationState.Calibrations(i).CalibJalvaNoObj.F_CANK_Id("0x" & Hex(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DB_AskBaseCANId_Application)) & "," & ApplicationState.Calibrations(i).CalibJalvaNoObj.F_CANK_Id("0x" & Hex(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DB_AnswerBaseCANId_Application)) & strMyString & "," & MyLineStateErrorString & Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application) & MyLineStateErrorString & PartnumberSupplement
                            ToolTipPartNumber = ErrorSuffix

                        Else

                            ' Without a valid static table address, the device is always treated
                            ' as not up, whatever the line and bit rate states are.
                            UpAndRunning = False
                            InfoStatusStripBackColor = Color.Yellow
                            InfoStatusStripForeColor = Color.Red

                            If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineState_Application Then
                                MyLineStateErrorString = "!"
                            Else
                                MyLineStateErrorString = ""
                                ApplicationState.CurrentFileName = ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application
                            End If
                            If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRateState_Application Then
                                MyBitRateStateErrorString = "!"
                            Else
                                MyBitRateStateErrorString = ""
                                ApplicationState.SelectedIndex = ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application
                            End If
                            Dim PartnumberSupplement As String = ""
                            If Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application) <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then
                                PartnumberSupplement = "," & MyBitRateStateErrorString &
                                                       Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application) &
                                                       MyBitRateStateErrorString
                            End If
                            ' This uses double spaces and MyAnswerCANID ("?" or "?FW") instead of
                            ' the arrow, so the label reads like "ID  ?  ask,answer,line".
                            PartNumber = "ID  " & MyAnswerCANID & "  " & ApplicationState.Calibrations(i).CalibJalvaNoObj.F_CANK_Id("0x" & Hex(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DB_AskBaseCANId_Application)) & "," & ApplicationState.Calibrations(i).CalibJalvaNoObj.F_CANK_Id("0x" & Hex(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DB_AnswerBaseCANId_Application)) & strMyString & "," & MyLineStateErrorString & Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application) & MyLineStateErrorString & PartnumberSupplement
                            ToolTipPartNumber = ErrorSuffix

                        End If

                    Else

                        ' Offline session: the state checks and colours match the online branch,
                        ' but ComunicationStatus stays 0 and the label uses MyAnswerCANID.
                        If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineState_Application Then
                            MyLineStateErrorString = "!"
                        Else
                            MyLineStateErrorString = ""
                            ApplicationState.CurrentFileName = ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application
                        End If
                        If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRateState_Application Then
                            MyBitRateStateErrorString = "!"
                        Else
                            MyBitRateStateErrorString = ""
                            ApplicationState.SelectedIndex = ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application
                        End If
                        If Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineState_Application _
                           Or Not ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRateState_Application Then
                            UpAndRunning = False
                            InfoStatusStripBackColor = Color.Yellow
                            InfoStatusStripForeColor = Color.Red
                        Else
                            UpAndRunning = True
                            InfoStatusStripBackColor = Color.WhiteSmoke
                            InfoStatusStripForeColor = Color.Black
                        End If

                        Dim PartnumberSupplement As String = ""
                        If Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application) <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then
                            PartnumberSupplement = "," & MyBitRateStateErrorString &
                                                   Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application) &
                                                   MyBitRateStateErrorString
                        End If
                        PartNumber = "ID  " & MyAnswerCANID & "  " & ApplicationState.Calibrations(i).CalibJalvaNoObj.F_CANK_Id("0x" & Hex(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DB_AskBaseCANId_Application)) & "," & ApplicationState.Calibrations(i).CalibJalvaNoObj.F_CANK_Id("0x" & Hex(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DB_AnswerBaseCANId_Application)) & strMyString & "," & MyLineStateErrorString & Trim(ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application) & MyLineStateErrorString & PartnumberSupplement
                        ToolTipPartNumber = ErrorSuffix

                    End If
                End If
        End Select

        ' Records the status computed by this call for later use.
        If ComunicationStatus <> _lastInfoState Then
            _lastInfoState = ComunicationStatus
        End If


        partnumberstring = ""
        ' A "!" in the separate Changed label marks a table with unsaved modifications; otherwise
        ' that label is emptied.
        If ApplicationState.GetTableModified(i) Then
            partnumberstring = "!"
        End If
        If InfoStatusStrip_Changed.Text <> partnumberstring Then
            InfoStatusStrip_Changed.Text = partnumberstring
            needrefresh = True
        End If


        ' Each property is compared before it is assigned, so only real changes set needrefresh
        ' and cause a repaint.
        If InfoStatusStrip_Name.BackColor <> InfoStatusStripBackColor Then
            InfoStatusStrip_Name.BackColor = InfoStatusStripBackColor
            needrefresh = True
        End If
        If InfoStatusStrip_Name.ForeColor <> InfoStatusStripForeColor Then
            InfoStatusStrip_Name.ForeColor = InfoStatusStripForeColor
            needrefresh = True
        End If

        ' The name label is shown whenever the key is empty or absent from DevIDVAR. It is hidden
        ' only in the online case tested below.
        If ApplicationState.Calibrations(i).Device_selezionato_DeviceKey = "" Then
            InfoStatusStrip_Name.Visible = True
        Else
            If ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR.ContainsKey(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey) Then
                ' In Visual Basic, And binds tighter than Or, so the last term means "explicit
                ' load requested and editor not fully loaded". A zero bit rate, zero data bit rate
                ' or empty line string hides the label whenever the session is online.
                If CalibrationEditorCore.CalibrationSession.IsOnline And
                       (ApplicationState.Calibrations(i).Device_selezionato_DeviceKey = "" Or
                        ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).BitRate_Application = 0 Or
                        ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).DataBitRate_Application = 0 Or
                        ApplicationState.Calibrations(i).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(i).Device_selezionato_DeviceKey).LineString_Application = "" Or
                        ApplicationState.Calibrations(i).richiesta_esplicita_di_caricamento And Not ApplicationState.Calibrations(i).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then
                    InfoStatusStrip_Name.Visible = False
                Else
                    InfoStatusStrip_Name.Visible = True
                End If
            Else
                InfoStatusStrip_Name.Visible = True
            End If
        End If

        ' The label text is written after the visibility decision, so a hidden label still holds
        ' the current text.
        If InfoStatusStrip_Name.Text <> PartNumber Then
            InfoStatusStrip_Name.Text = PartNumber
            needrefresh = True
        End If

        If InfoStatusStrip_Name.ToolTipText <> ToolTipPartNumber Then
            InfoStatusStrip_Name.ToolTipText = ToolTipPartNumber
            needrefresh = True
        End If

        ' Tag carries the device key shown by this label. CStr of an empty Tag yields "", so the
        ' first call stores the key.
        If CStr(InfoStatusStrip_Name.Tag) <> ApplicationState.Calibrations(i).Device_selezionato_DeviceKey Then
            InfoStatusStrip_Name.Tag = ApplicationState.Calibrations(i).Device_selezionato_DeviceKey
        End If

        Dim SessionLabelText As String
        ' A session label is shown only once the local session copy has a positive StartTick.
        If (ApplicationState.Calibrations(myWindowIndex).SessionDataLocalCopy.StartTick > 0) Then
            ' The text joins the trimmed device name, category name, extension without dot and
            ' 1-based index with commas. For example, it might read "name,category,ext,3".
            SessionLabelText = New String(ApplicationState.Calibrations(myWindowIndex).SessionDataLocalCopy.FullDeviceNameWithMultiIDAndElf).Trim + "," +
                               GallaNor.ECTCalibrationMethods.CalibrationCategoryName(ApplicationState.Calibrations(myWindowIndex).SessionDataLocalCopy.CalibrationCategory) + "," +
                               New String(ApplicationState.Calibrations(myWindowIndex).SessionDataLocalCopy.CalibrationExtensionWithoutStartingDot).Trim + "," +
                               CStr(ApplicationState.Calibrations(myWindowIndex).SessionDataLocalCopy.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex).Trim
            ' The separator text and gold back colour are set only when the session text changes.
            If (InfoStatusStrip_SessionLabel.Text <> SessionLabelText) Then
                SeparatorReferenceSession.Text = "-"
                InfoStatusStrip_SessionLabel.BackColor = Color.Gold
                InfoStatusStrip_SessionLabel.Text = SessionLabelText
                needrefresh = True
            End If
        Else
            ' With no session, the separator and session text are cleared once. Later calls find
            ' them already empty and skip the repaint.
            If (InfoStatusStrip_SessionLabel.Text <> "") Then
                SeparatorReferenceSession.Text = ""
                InfoStatusStrip_SessionLabel.Text = ""
                needrefresh = True
            End If
        End If

        ' Transition from up to down: the device was up at the start of this call but is not now.
        If Not UpAndRunning Then
            If commandcheckifup Then
                ' The view reset runs only when the client reports no server connection. Otherwise
                ' the transition just forces a repaint.
                If Not ApplicationState.Calibrations(i).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                    CalibrationMessaging.CalibrationBridge.SendCalibrationUpdate(i, False, 1150, 0UL, 0)
                    AppOptions.CalibrationManager.ResetCalibrationView(i)
                    CalibrationGrid2.CalibrationGridModule.SetArrayCalibrationView(i, False)
                    CalibrationGrid2.CalibrationGridModule.RefreshExportTargets()
                    Calibration.Conversion.ComparisonModule.RefreshCalibrationMenus(False)
                End If
                ' needrefresh is set on every up-to-down transition, even if no strip property
                ' changed.
                needrefresh = True
            End If
        Else
            ' Transition from down to up: a window with a loaded calibration is re-read before
            ' being treated as up again.
            If Not commandcheckifup Then
                If ApplicationState.Calibrations(myWindowIndex).CalibrazioneCaricata Then
                    My.Forms.MainForm.MainToolStripDev.Enabled = False
                    ' The device toolbar is disabled during the re-read. UpAndRunning takes the
                    ' result of ReadItAgain, so a failed re-read keeps the window down and the
                    ' transition is retried on the next call.
                    UpAndRunning = ReadItAgain()
                    My.Forms.MainForm.MainToolStripDev.Enabled = True
                End If
            End If
        End If

        If needrefresh Then
            InfoStatusStrip.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Click handler for the name label. It only acts when the refresh above left a tooltip.
    ''' </summary>
    Private Sub OnInfoLabelTipRequested(sender As Object, e As EventArgs) _
        Handles InfoStatusStrip_Name.Click
        Dim wh As ToolStripStatusLabel = DirectCast(sender, ToolStripStatusLabel)
        ' A TabelType 1 window has a non-empty tooltip only when the selected device reported a
        ' SourceError above zero, so a click does nothing otherwise.
        If wh.ToolTipText = "" Then Exit Sub
        ' Only TabelType 1 gets a tip; other table types ignore the click.
        Select Case ApplicationState.Calibrations(myWindowIndex).BasicCalibrationInfo.TabelType
            Case 1 : ShowElfTip(wh)
        End Select

    End Sub

End Class
End Namespace
