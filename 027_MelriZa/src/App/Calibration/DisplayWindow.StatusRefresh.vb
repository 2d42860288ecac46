' Refreshes two status strips of a calibration display window from the communication state of
' server node 0. RefreshStatus first walks the channel slots and turns each enabled slot's device
' entry into the text, tooltip and colours of its item in the "info" StatusStrip. That entry
' supplies the request and answer CAN ids, the line type, the bit rates and any firmware source
' error. It then rebuilds or updates the calibration session strip from GetCalibrationPassages and
' decides which items, and whether the strip itself, are visible. Both parts compare before
' writing, so controls are redrawn only when something changed. SetSwitchStatus stands apart and
' pushes one fixed switch state into every radio-button control cached for this window.
Imports App.Devices
Imports AppState
Imports CalibrationLoading
Imports ControlConfiguration
Imports BRISATIXCommLibrary
Imports GallaNor
Imports LandaVik.LorneNex

Namespace App.Calibration

    Partial Friend Class DisplayWindow


        ''' <summary>
        ''' Through b, tells the caller whether some enabled slot got a new label while showing the
        ''' "&lt;-&gt;" marker and its old label was not "-". It does nothing while the calibration
        ''' editor flags a writing operation or when the panel has no control named "info"; in both
        ''' cases b stays False and the session strip is not touched either.
        ''' </summary>
        Public Sub RefreshStatus(Optional ByRef b As Boolean = False)
            Dim error1 As Boolean = False

            ' Cleared before the early exits, so the caller's variable never keeps a value from an
            ' earlier call.
            b = False

            If MdiController.CalibrationEditor.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone Then Exit Sub

            Dim hasInfo As Boolean = False
            ' The control is searched by Name first because every later Controls("info") lookup
            ' assumes it exists; the indexer would give Nothing and the casts below would fail.
            For Each ctrl1 As Control In ContentPanel.Controls
                If ctrl1.Name = "info" Then
                    hasInfo = True
                    Exit For
                End If
            Next
            If Not hasInfo Then Exit Sub
            ' Changed is set by any slot and never cleared inside the loop, so after the first
            ' slot that changes something, the strip is refreshed after that slot and every later
            ' one.
            Dim Changed As Boolean = False
            Try
                ' These four are declared outside the slot loop, so their values carry over from
                ' one slot to the next. LastInfo1 and LastInfo2 hold "!" or "" flags,
                ' LastSuperInfo1 holds the "?" or "?FW" placeholder and LastSuperInfo2 holds the
                ' tooltip text.
                Dim LastInfo1 As String = ""
                Dim LastInfo2 As String = ""
                Dim LastSuperInfo1 As String = ""
                Dim LastSuperInfo2 As String = ""
                ' Starts at 1, so ChannelSlots(0) is never shown, hidden or updated here; with
                ' fewer than two slots the body does not run.
                For IndexOfBtn As Integer = 1 To ChannelSlots.Length - 1
                    Dim SuperText As String = ""
                    Dim InfoTxt As String = ""
                    Dim Qbtn As DisplayState.ChannelSlotInfo = ChannelSlots(IndexOfBtn)

                    ' The item's current colours are the default, so a branch that picks no
                    ' colours (the suspended one) leaves them unchanged.
                    Dim NewBackColor As Color = CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).BackColor
                    Dim NewForeColor As Color = CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).ForeColor
                    Dim tmpStringaCAN As String = "" 'sarà "   " oppure "<- ->"

                    If Qbtn.IsEnabled Then
                        If Qbtn.Value <> "" Then
                            Dim Extended As String = ""
                            ' Qbtn.Value is the key into server node 0's device table, and every
                            ' lookup below reads that one entry; the extended-id flag only appends
                            ' " (29BIT)" after the answer id.
                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).App_Extended_CAN_Id_Flag Then
                                Extended = " (29BIT)"
                            End If

                            ' While the loader is active, or the window is suspended or topmost,
                            ' the label is built without health checks. The marker is three
                            ' spaces, both "!" flags are cleared, colours stay as they are and the
                            ' firmware text is not recomputed.
                            If CalibrationWindowLoader.IsActive Or DisplayState.IsFormSuspended Or DisplayState.IsTopMost Then
                                tmpStringaCAN = "   "
                                LastInfo1 = ""
                                LastInfo2 = ""
                                Dim ADDEXTRAobj As String = ""
                                ' A line that is not CAN gets its bit rate appended, and a UDP
                                ' line also gets its data bit rate. Each value is wrapped on both
                                ' sides in LastInfo2, which is empty in this branch.
                                If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN) Then
                                    ADDEXTRAobj = "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application) & LastInfo2
                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.UDP) Then
                                        ADDEXTRAobj &= "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DataBitRate_Application) & LastInfo2
                                    End If
                                End If
                                ' The "0x" prefix with Hex gives F_CANK_Id a hexadecimal literal.
                                ' For ask id 0x7E0, answer id 0x7E8, the 29-bit flag and a CAN
                                ' line, the text is "ID" plus five spaces, F_CANK_Id("0x7E0"), a
                                ' comma, F_CANK_Id("0x7E8"), then " (29BIT),CAN".
                                SuperText = "ID " & tmpStringaCAN & " " & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AskBaseCANId_Application)) & "," & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AnswerBaseCANId_Application)) & Extended & "," & LastInfo1 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application) & LastInfo1 & ADDEXTRAobj 'stato ID (<-    ->), ID CAN [29bit], n° diagnostica,system AP
                                ' LastSuperInfo2 is not recomputed in this branch, so the tooltip
                                ' is whatever an earlier slot left, or "" if no earlier slot set
                                ' it.
                                InfoTxt = LastSuperInfo2
                            Else

                                ' Any positive SourceError gives the "?FW" placeholder and a
                                ' tooltip starting "FW error: ". Code 1 adds the device and ECU
                                ' firmware ids on separate lines, code 2 adds a line saying the
                                ' device id is unknown, and other positive codes add nothing more.
                                ' Zero or negative gives "?" and an empty tooltip.
                                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).SourceError > 0 Then
                                    LastSuperInfo2 = "FW error: "
                                    Select Case MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).SourceError
                                        Case 1
                                            LastSuperInfo2 &= vbCrLf & "DEV FW ID:" & MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).SourceIDValue & vbCrLf & "ECU FW ID:" & MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).SourceErrorText
                                        Case 2
                                            LastSuperInfo2 &= vbCrLf & "DEV FW ID ?"
                                    End Select
                                    LastSuperInfo1 = "?FW"
                                Else
                                    LastSuperInfo2 = ""
                                    LastSuperInfo1 = "?"
                                End If


                                ' IsTooltipShown chooses between the connected path and the path
                                ' that marks the device parameters not OK. Only the connected path
                                ' with a valid static table start address shows the "<->" marker.
                                If DisplayState.IsTooltipShown Then 'sono collegato al device (ado o can non importa)
                                    ' Without a valid static table start address, the placeholder
                                    ' takes the marker's place and the colours are forced to the
                                    ' warning scheme.
                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).StaticTableStartAddress.IsOK Then
                                        ' A failed line state puts "!" on both sides of the line
                                        ' name; a good one publishes the line name to
                                        ' CalibrationLoader.SharedMessage.
                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineState_Application = False Then
                                            LastInfo1 = "!"
                                        Else
                                            LastInfo1 = ""
                                            ' SharedMessage and SharedCounter are overwritten by
                                            ' every slot whose state is good, so after the loop
                                            ' they hold the values of the last such slot.
                                            CalibrationLoader.SharedMessage = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application
                                        End If


                                        ' The same rule applies to the bit rate: "!" around the
                                        ' bit-rate values on failure, and
                                        ' CalibrationLoader.SharedCounter set on success.
                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRateState_Application = False Then
                                            LastInfo2 = "!"
                                        Else
                                            LastInfo2 = ""
                                            CalibrationLoader.SharedCounter = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application
                                        End If
                                        ' Yellow with red text if either state failed, WhiteSmoke
                                        ' with black only when both are good.
                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineState_Application = False Or
                                                MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRateState_Application = False Then
                                            NewBackColor = Color.Yellow
                                            NewForeColor = Color.Red
                                        Else
                                            NewBackColor = Color.WhiteSmoke
                                            NewForeColor = Color.Black
                                        End If

                                        If CalibrationWindowLoader.IsActive Or DisplayState.IsFormSuspended Or DisplayState.IsTopMost Then
                                            tmpStringaCAN = "   "
                                        Else
                                            tmpStringaCAN = "<->" 'usato per indicare una download in base BOOT (gestione download in XML) 
                                        End If

                                        Dim ADDEXTRAobj As String = ""
                                        If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN) Then
                                            ' With a good line state, a failed bit-rate state and
                                            ' a non-CAN line at bit rate 500, the tail reads
                                            ' ",LINE,!500!", where LINE is the line name.
                                            ADDEXTRAobj = "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application) & LastInfo2
                                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.UDP) Then
                                                ADDEXTRAobj &= "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DataBitRate_Application) & LastInfo2
                                            End If
                                        End If
                                        ' Same layout as the suspended label, but the marker is
                                        ' normally "<->", and the "!" flags around the line name
                                        ' and rates now reflect the checked states.
                                        SuperText = "ID " & tmpStringaCAN & " " & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AskBaseCANId_Application)) & "," & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AnswerBaseCANId_Application)) & Extended & "," & LastInfo1 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application) & LastInfo1 & ADDEXTRAobj
                                        InfoTxt = LastSuperInfo2
                                    Else
                                        DisplayState.FormStates(WindowIndex).Base.DeviceParametersOk = False  'se vedo un disconnect altro che salvataggio questo perde significato
                                        error1 = True
                                        ' Warning colours are set here whatever the line and
                                        ' bit-rate states are, because the static table address is
                                        ' not valid.
                                        NewBackColor = Color.Yellow
                                        NewForeColor = Color.Red

                                        ' The flags and shared values follow the same rules as in
                                        ' the valid-address case, but here they only affect the
                                        ' text.
                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineState_Application = False Then
                                            LastInfo1 = "!"
                                        Else
                                            LastInfo1 = ""
                                            CalibrationLoader.SharedMessage = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application
                                        End If
                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRateState_Application = False Then
                                            LastInfo2 = "!"
                                        Else
                                            LastInfo2 = ""
                                            CalibrationLoader.SharedCounter = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application
                                        End If

                                        Dim ADDEXTRAobj As String = ""
                                        If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN) Then
                                            ADDEXTRAobj = "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application) & LastInfo2
                                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.UDP) Then
                                                ADDEXTRAobj &= "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DataBitRate_Application) & LastInfo2
                                            End If
                                        End If
                                        ' Two spaces on each side of the placeholder take the
                                        ' marker's place. A firmware error gives "ID  ?FW  "
                                        ' before the ids; otherwise the start reads "ID  ?  ".
                                        SuperText = "ID  " & LastSuperInfo1 & "  " & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AskBaseCANId_Application)) & "," & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AnswerBaseCANId_Application)) & Extended & "," & LastInfo1 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application) & LastInfo1 & ADDEXTRAobj
                                        InfoTxt = LastSuperInfo2

                                    End If
                                Else
                                    DisplayState.FormStates(WindowIndex).Base.DeviceParametersOk = False  'se vedo un disconnect altro che salvataggio questo perde significato

                                    ' This path keeps the same flag, shared-value and colour rules
                                    ' as the valid-address case, but the label uses the
                                    ' placeholder and never the "<->" marker.
                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineState_Application = False Then
                                        LastInfo1 = "!"
                                    Else
                                        LastInfo1 = ""
                                        CalibrationLoader.SharedMessage = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application
                                    End If
                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRateState_Application = False Then
                                        LastInfo2 = "!"
                                    Else
                                        LastInfo2 = ""
                                        CalibrationLoader.SharedCounter = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application
                                    End If
                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineState_Application = False Or
                                        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRateState_Application = False Then
                                        NewBackColor = Color.Yellow
                                        NewForeColor = Color.Red
                                    Else
                                        NewBackColor = Color.WhiteSmoke
                                        NewForeColor = Color.Black
                                    End If
                                    Dim ADDEXTRAobj As String = ""
                                    If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN) Then
                                        ADDEXTRAobj = "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).BitRate_Application) & LastInfo2
                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.UDP) Then
                                            ADDEXTRAobj &= "," & LastInfo2 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DataBitRate_Application) & LastInfo2
                                        End If
                                    End If
                                    SuperText = "ID  " & LastSuperInfo1 & "  " & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AskBaseCANId_Application)) & "," & MdiController.DeviceXmlStore.F_CANK_Id("0x" & Hex(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).DB_AnswerBaseCANId_Application)) & Extended & "," & LastInfo1 & Trim(MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Qbtn.Value).LineString_Application) & LastInfo1 & ADDEXTRAobj
                                    InfoTxt = LastSuperInfo2

                                End If
                            End If

                            ' Each property is written only when it differs from the new value, so
                            ' unchanged slots cause no redraw.
                            If CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).BackColor <> NewBackColor Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).BackColor = NewBackColor
                                Changed = True
                            End If
                            If CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).ForeColor <> NewForeColor Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).ForeColor = NewForeColor
                                Changed = True
                            End If

                            ' The old text is kept before it is overwritten so the b test can see
                            ' it. A change away from "-" does not raise b, and neither does any
                            ' change without the "<->" marker.
                            If CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).Text <> SuperText Then
                                Dim temp1 As String = CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).Text
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).Text = SuperText
                                If temp1 <> "-" And tmpStringaCAN = "<->" Then
                                    b = True
                                End If
                                Changed = True
                            End If
                            If CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).ToolTipText <> InfoTxt Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).ToolTipText = InfoTxt
                                Changed = True
                            End If
                            If Changed Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Refresh()
                            End If

                        Else
                            ' A slot with no device value has its item hidden; no branch of this
                            ' method makes a status item visible again.
                            CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).Visible = False
                        End If
                    Else
                        CType(ContentPanel.Controls("info"), StatusStrip).Items(Qbtn.Key).Visible = False
                    End If
                Next
            Catch ex As Exception
                ' Any exception ends the slot loop at the failing slot, for example from an item
                ' key missing in the strip. It is only printed, and the session strip below is
                ' still processed.
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try


            Dim GnaAdded As Boolean = False
            ' CalList holds one entry per calibration passage, and the session strip keeps one
            ' item per entry in the same order.
            Dim CalList As List(Of GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione) = GetCalibrationPassages()

            ' A different item count clears and rebuilds the strip with one Gold item per passage.
            ' With equal counts, items are matched to passages by index and only changed texts are
            ' written, so the Gold colour is set only on a rebuild.
            If ContentPanel.GetCalibrationSessionStrip().Items.Count <> CalList.Count Then
                ContentPanel.GetCalibrationSessionStrip().Items.Clear()
                For Counter As Integer = 0 To CalList.Count - 1
                    Dim cal As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione = CalList(Counter)
                    Dim xadded As String
                    ' A passage gets a label only when this window has cached controls and the
                    ' passage has started (StartTick above zero) or CheckDev is on. Otherwise its
                    ' item gets an empty text, so indexes still line up with CalList.
                    If DisplayState.ControlCache(WindowIndex).Values.Count > 0 And
                    (cal.StartTick > 0 Or CommonModuleAC.CheckDev) Then
                        ' The device name and extension are character buffers, turned into strings
                        ' and trimmed of surrounding white space. With device "ECU1", category
                        ' "X", extension "hex" and index 3, the label is "ECU1,X,hex,3".
                        xadded = New String(cal.FullDeviceNameWithMultiIDAndElf).Trim() & "," &
                                        GallaNor.ECTCalibrationMethods.CalibrationCategoryName(cal.CalibrationCategory) & "," &
                                        New String(cal.CalibrationExtensionWithoutStartingDot).Trim() & "," &
                                        CStr(cal.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex).Trim()
                    Else
                        xadded = ""
                    End If
                    ContentPanel.GetCalibrationSessionStrip().Items.Add(xadded)
                    ' The item just added is the last one, so Count - 1 addresses it.
                    ContentPanel.GetCalibrationSessionStrip().Items(ContentPanel.GetCalibrationSessionStrip().Items.Count - 1).BackColor = Color.Gold
                Next
                GnaAdded = True
            Else
                For CalIndex As Integer = 0 To CalList.Count - 1
                    Dim cal As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione = CalList(CalIndex)
                    ' Indexing by CalIndex relies on this branch running only when the item count
                    ' equals CalList.Count.
                    Dim xToAdd As ToolStripItem = ContentPanel.GetCalibrationSessionStrip().Items(CalIndex)
                    If DisplayState.ControlCache(WindowIndex).Values.Count > 0 And
                    (cal.StartTick > 0 Or CommonModuleAC.CheckDev) Then
                        Dim xadded As String = New String(cal.FullDeviceNameWithMultiIDAndElf).Trim() & "," &
                                                                GallaNor.ECTCalibrationMethods.CalibrationCategoryName(cal.CalibrationCategory) & "," &
                                                                New String(cal.CalibrationExtensionWithoutStartingDot).Trim() & "," &
                                                                CStr(cal.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex).Trim()


                        If xToAdd.Text <> xadded Then
                            xToAdd.Text = xadded
                            GnaAdded = True
                        End If
                    Else
                        If xToAdd.Text <> "" Then
                            xToAdd.Text = ""
                            GnaAdded = True
                        End If
                    End If
                Next
            End If
            Dim ChangedIsVisible As Boolean = False
            ' The calibration session strip is shown only while the window has sessions.
            If ContentPanel.GetCalibrationSessionStrip().Items.Count = 0 Then
                If ContentPanel.GetCalibrationSessionStrip().Visible Then
                    ContentPanel.GetCalibrationSessionStrip().Visible = False
                    GnaAdded = True
                    ChangedIsVisible = True
                End If
            Else

                ' The strip is shown only if at least one session has StartTick above zero, or if
                ' CheckDev is on.
                Dim CheckDevOrTick As Boolean = False
                For CalIndex As Integer = 0 To CalList.Count - 1
                    Dim cal As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione = CalList(CalIndex)
                    If cal.StartTick > 0 Or CommonModuleAC.CheckDev Then
                        CheckDevOrTick = True
                        Exit For
                    End If
                Next

                ' Any item whose text equals an earlier item's text is hidden, and item 0 always
                ' stays. Empty entries count as equal, so only the first empty one remains. An
                ' item hidden this way is shown again once its text no longer matches an earlier
                ' item.
                If CheckDevOrTick Then
                    'check replicazioni

                    For CalIndex As Integer = 1 To ContentPanel.GetCalibrationSessionStrip().Items.Count - 1
                        Dim IsDuplicate As Boolean = False
                        ' Earlier items are compared even if they are hidden themselves; with
                        ' texts A, A, A, items 1 and 2 are both hidden.
                        For CalIndex2 As Integer = 0 To CalIndex - 1
                            If ContentPanel.GetCalibrationSessionStrip().Items(CalIndex).Text = ContentPanel.GetCalibrationSessionStrip().Items(CalIndex2).Text Then
                                IsDuplicate = True
                                Exit For
                            End If
                        Next
                        ContentPanel.GetCalibrationSessionStrip().Items(CalIndex).Visible = Not IsDuplicate
                    Next

                    If Not ContentPanel.GetCalibrationSessionStrip().Visible Then
                        ContentPanel.GetCalibrationSessionStrip().Visible = True
                        GnaAdded = True
                        ChangedIsVisible = True
                    End If
                Else
                    If ContentPanel.GetCalibrationSessionStrip().Visible Then
                        ContentPanel.GetCalibrationSessionStrip().Visible = False
                        GnaAdded = True
                        ChangedIsVisible = True
                    End If
                End If
            End If

            ' One Refresh covers every text and visibility change made to the session strip above.
            If GnaAdded Then
                ContentPanel.GetCalibrationSessionStrip().Refresh()
                If ChangedIsVisible Then
                End If
            End If
        End Sub


        ''' <summary>
        ''' Every control cached for this window whose tipo is RadioButton or RadioButtonAC gets the
        ''' BitsButtonAndRadioCheckedAndSignalCantModify state through UpdateCommandImage, and that
        ''' value is then stored in LastAssignedSwitchStatus. Other control types are left as they
        ''' are.
        ''' </summary>
        Public Sub SetSwitchStatus()
            For Each qq As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                Select Case qq.tipo
                    Case MelriZa.CtrlTypeEnum.RadioButton, MelriZa.CtrlTypeEnum.RadioButtonAC
                        UpdateCommandImage(qq, BitOperation.BitsButtonAndRadioCheckedAndSignalCantModify)
                        qq.LastAssignedSwitchStatus = BitOperation.BitsButtonAndRadioCheckedAndSignalCantModify
                End Select

            Next
        End Sub


    End Class


End Namespace
