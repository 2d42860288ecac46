' Loads a calibration array or map from device memory into this control's grid through a stage
' machine on Stability, advancing at most one stage per call. Waiting_First_Data works out the
' byte ranges and element geometry of the values and breakpoint tables and builds the empty grid.
' Arrivato_inizio_Tabella just moves on. In_Stabilization checks access and reads the raw bytes,
' and Stabilizzato decodes them through the scaling objects into grid labels and the ArrayContent
' vectors. Lengths, widths and signedness saved in private fields by the first stage are reused by
' the later ones, so the stages must run in that order. Per-array rows, scalings and reference
' channels are read from and written to AppState.DisplayState.FormStates(ArrayIndex).
Namespace MelriZa
Partial Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

#Region " UserControl"

    ''' <summary>
    ''' Callers keep calling until Stability reaches Stabilizzato; once there, each further call
    ''' decodes again from the tables already in memory without reading the device. ownerform is
    ''' used only for the scaling check. The result is False on a failed wrapper lookup, parameter
    ''' load, missing values row, refused access or failed read, and True on any call that reaches
    ''' the end, even one that changed no stage.
    ''' </summary>
    Function CALIBRATIONARRAY_CARICA_TABELLA(ByVal ownerform As System.Windows.Forms.Form) As Boolean

        Dim i As Integer

        Dim x As Double

        Dim j As Integer
        Dim c As Integer

        ' Holds the raw decoded element as an unsigned 64-bit value. Every decode loop shares it,
        ' and it is narrowed to a signed 32-bit Integer before it goes into ArrayContent.
        Dim s As ULong

        Dim indice As Integer
        Dim ScalingV As GallaNor.ScaleConverter
        Dim Scaling1 As GallaNor.ScaleConverter
        Dim Scaling2 As GallaNor.ScaleConverter

        Dim VerifiedMinVarEdit As Double
        Dim VerifiedMaxVarEdit As Double
        Dim ScalatureArrayDevianoDalleOriginali As Boolean

        Dim TmpReferenceChannelName As String
        Dim TmpReferenceChannelBP1Name As String
        Dim TmpReferenceChannelBP2Name As String

        ' Read only by the final Return. Exit Function skips it, so every early exit yields the
        ' function's default value, False.
        Dim returnvalue As Boolean
        Dim controllowrapper As VallaLin.CtrlWinClass
        Dim connectionstring As String
        Dim esito As Boolean
        Dim intestazione As String = ""
        Dim animation_state_changed As Boolean


        returnvalue = False


        ' The wrapper later supplies the first-run, reset-layout and chart-state flags. If the
        ' lookup throws, the message goes to debug output and the call returns False without
        ' touching FormStates.
        Try
            esito = False
            controllowrapper = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, esito)
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            Exit Function
        End Try
        connectionstring = ControlConfiguration.CalibrationWindowLoader.GetWindowTitle(controllowrapper)
        ' Set before the grid is touched and cleared only on the missing-row exit and at the end
        ' of a stabilized pass, so it stays True across the intermediate stages.
        AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True

        Dim EnableControlRedraw As Boolean
        ' Starts False. The same variable goes to LoadDeviceParameters and later to
        ' ValidatePasswordAndOpenMapping.
        EnableControlRedraw = False
        ' If the device parameters for this array cannot be loaded, the call returns False with
        ' the stage unchanged, so the next call tries again.
        If BitSequenceConversion.BitSequenceHelper.LoadDeviceParameters(ArrayIndex, connectionstring, EnableControlRedraw) Then

        Else
            returnvalue = False
            Exit Function
        End If

        '  --------------------------------------------------------------------------------------------------
        If Stability = LandaVik.LorneNex.ArrayStabilitylevels.Waiting_First_Data Then
            ' Made again on every call in the first stage, dropping any earlier vectors.
            ArrayContent = New TalvaLor.ContenutoArray(0)
        End If

        ' Relies on the enum order putting Stabilizzato after the earlier stages. Until data is
        ' decoded, both tool strips and the grid/chart splitter stay hidden; the Stabilizzato case
        ' at the end shows them again according to Parola_Ok.
        If Stability < LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato Then
            If Me.ToolStripVettore.Visible = True Then
                Me.SetToolStripArrayVisibility(False)
            End If
            If Me.ToolStripOnLine.Visible = True Then
                Me.SetToolOnLineVisibility(False)
            End If
            If Me.SplitGridE2D.Visible Then
                Me.SplitGridE2D.Visible = False
            End If
        End If

        ' Without the values row there is nothing to size or decode, so the selection lock is
        ' released before leaving with False.
        If AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow Is Nothing Then
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
            Exit Function
        End If

        Dim RigaVal As DataRow
        Dim RigaBP1 As DataRow
        Dim RigaBP2 As DataRow


        '  --------------------------------------------------------------------------------------------------
        If (Stability = LandaVik.LorneNex.ArrayStabilitylevels.Waiting_First_Data) And AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then

            _statusLabel.Font = GetGridFont()
            ' Auto-sizing is off while columns are built with fill weights. The first stabilized
            ' pass switches it to AllCells.
            Grid_New.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            RigaVal = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow
            esito = False
            ' Absolute start is the table start address plus the row's OffsetByte, read by the
            ' tolerant parser, and the end is inclusive. For example, a table start of &H1000, an
            ' offset of 32 and NByte 16 give &H1020 to &H102F.
            _keyFlagsA = AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + CULng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CStr(RigaVal.Item("OffsetByte")), esito))
            _keyFlagsB = CULng(_keyFlagsA + CInt(RigaVal.Item("NByte")) - 1)
            RigaVal = Nothing


            ' Resized to an upper bound of end − start, which gives NByte elements because VB
            ' upper bounds are inclusive: 16 bytes give an upper bound of 15. Preserve keeps the
            ' existing contents.
            ReDim Preserve Tabella_array_valori(CInt(_keyFlagsB - _keyFlagsA))

            ' Breakpoint ranges are set up only for real breakpoints. With VirtualBP the axes are
            ' plain indices and the breakpoint tables are not resized.
            If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                RigaBP1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow
                esito = False
                _mapKeyA = AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + CULng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CStr(RigaBP1.Item("OffsetByte")), esito))
                _mapKeyB = CULng(_mapKeyA + CInt(RigaBP1.Item("NByte")) - 1)
                RigaBP1 = Nothing
                ReDim Preserve Tabella_array_bp1(CInt(_mapKeyB - _mapKeyA))

                ' A BreakPoint2_Count column in the values table marks a two-axis map. The same
                ' check gates every second-axis step below.
                If AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint2_Count") Then
                    RigaBP2 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow
                    esito = False
                    _bitMaskA = AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + CULng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CStr(RigaBP2.Item("OffsetByte")), esito))
                    _bitMaskB = CULng(_bitMaskA + CInt(RigaBP2.Item("NByte")) - 1)
                    RigaBP2 = Nothing
                    ReDim Preserve Tabella_array_bp2(CInt(_bitMaskB - _bitMaskA))
                End If
            End If


        End If

        ScalingV = New GallaNor.ScaleConverter
        Scaling1 = New GallaNor.ScaleConverter
        Scaling2 = New GallaNor.ScaleConverter

        ScalingV = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject
        Scaling1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling1Object
        Scaling2 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling2Object

        VerifiedMinVarEdit = 0
        VerifiedMaxVarEdit = 0
        ScalatureArrayDevianoDalleOriginali = False

        ' The three scaling objects and the verified edit limits pass through
        ' VerificaScalatureArray. The objects are stored back into FormStates afterwards, and the
        ' limits replace Var_MinEdit and Var_MaxEdit in the values row only when the flag reports
        ' that the array scalings differ from the originals.
        VerificaScalatureArray(ownerform, controllowrapper, ScalingV, Scaling1, Scaling2, VerifiedMinVarEdit, VerifiedMaxVarEdit, ScalatureArrayDevianoDalleOriginali)

        AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject = ScalingV
        AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling1Object = Scaling1
        AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling2Object = Scaling2

        If ScalatureArrayDevianoDalleOriginali = True Then
            AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Item("Var_MinEdit") = VerifiedMinVarEdit
            AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Item("Var_MaxEdit") = VerifiedMaxVarEdit
        End If


        ' The rows were released after sizing. They are fetched again because the later stages
        ' read counts, labels and reference channel names from them.
        RigaVal = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow

        RigaBP1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow

        RigaBP2 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow


        ' Breakpoint column names are built by prepending these prefixes, as in BP1Prefix &
        ' "Count" or BP1Prefix & "Label".
        Dim BP1Prefix As String = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1Prefix
        Dim BP2Prefix As String = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2Prefix

        ' The device is read only in this stage and only with a valid table start address. A call
        ' in this stage without one changes nothing and returns True.
        If (Stability = LandaVik.LorneNex.ArrayStabilitylevels.In_Stabilization) And AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then

            ' When logging is on, an entry is pushed for the accessibility check and popped
            ' straight after it.
            If App.Devices.MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                App.Devices.MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Loading calibration Array")
            End If


            Dim Loading_url_of_static_table_approoved As Boolean
            ' And does not short-circuit, so server accessibility is queried even when
            ' IsTooltipShown is False.
            Loading_url_of_static_table_approoved = AppState.DisplayState.IsTooltipShown And App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_ServerIsAccessible()
            If App.Devices.MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                App.Devices.MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
            End If


            ' An unapproved read returns False and leaves the stage at In_Stabilization, so the
            ' next call tries again.
            If Loading_url_of_static_table_approoved = True Then
                ' The device's static table start address is refreshed from the server before any
                ' read. If the result is not valid, the device's channels are flagged as not
                ' working and the call returns False.
                App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).StaticTableStartAddress =
                        App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppState.DisplayState.IsTooltipShown, AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, True, True)

                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).StaticTableStartAddress.IsOK() Then


                    ' IsRemoteSessionOpen is saved and forced False while the reads run. Every
                    ' exit below, and the normal path, restore the saved value; any new exit added
                    ' in this block must do the same.
                    Dim F_log_errors_at_UI As Boolean
                    F_log_errors_at_UI = App.Devices.MdiController.IsRemoteSessionOpen
                    App.Devices.MdiController.IsRemoteSessionOpen = False
                    BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()

                    ' Opening the mapping takes the descriptor's category, name, progressive index
                    ' narrowed to Short, opener field, requested word and write-window address. If
                    ' it fails, the channels are flagged as not working.
                    If BitSequenceConversion.BitSequenceHelper.ValidatePasswordAndOpenMapping(ArrayIndex, AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename,
                                                                              AppState.DisplayState.FormStates(ArrayIndex).Base.CalibrationCategory, AppState.DisplayState.FormStates(ArrayIndex).Base.CalibrationDescriptorName,
                                    CShort(AppState.DisplayState.FormStates(ArrayIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex), AppState.DisplayState.FormStates(ArrayIndex).Base.CalibrationOpenerFieldContent, AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_richiesta,
                                    AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoWwTabSelezionata, connectionstring, False, EnableControlRedraw) = False Then
                        App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                        App.Devices.MdiController.IsRemoteSessionOpen = F_log_errors_at_UI
                        Exit Function
                    End If

                    Dim tmpread As Integer
                    ' Chosen once and passed as the fourth ReadMemoryBlock argument for all three
                    ' reads. It is the values length _minIndex when the whole table is larger than
                    ' 4096 bytes, and 128 otherwise.
                    If AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella > 4096 Then tmpread = _minIndex Else tmpread = 128
                    ' The buffer has _minIndex + 1 bytes because returned data starts at index 1,
                    ' and the copy skips index 0. With NByte 16 the buffer is 17 bytes, and bytes
                    ' 1..16 land in Tabella_array_valori 0..15. _minIndex was set by an earlier
                    ' first-stage call.
                    Dim valore_ritornato_verbo_emm(_minIndex) As Byte


                    ' A read counts only when Parola_Ok is set and ReadMemoryBlock succeeds. On
                    ' success the window switches to continuous reading and the stage jumps to
                    ' Stabilizzato, so decoding follows in this same call.
                    If AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok And ReadMemoryBlock(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, _keyFlagsA, _minIndex, tmpread, True, valore_ritornato_verbo_emm) Then
                        Array.Copy(valore_ritornato_verbo_emm, 1, Tabella_array_valori, 0, _minIndex)

                        esito = False
                        ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, esito).SettaLetturaContinua()
                        Stability = LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato
                        App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = True
                    Else
                        App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                        App.Devices.MdiController.IsRemoteSessionOpen = F_log_errors_at_UI
                        Exit Function
                    End If

                    If AppState.DisplayState.FormStates(ArrayIndex).CalibrationSharedAxesBased Then 'Caso array

                        ' Each breakpoint table is read from its own address range with its own
                        ' byte count: _bgIndex for the first axis and _dragIndex for the second.
                        ' The buffers use the same one-byte-offset layout as the values read.
                        Dim valore_ritornato_verbo_emm_bp(_bgIndex) As Byte


                        If AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok And ReadMemoryBlock(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, _mapKeyA, _bgIndex, tmpread, True, valore_ritornato_verbo_emm_bp) Then
                            Array.Copy(valore_ritornato_verbo_emm_bp, 1, Tabella_array_bp1, 0, _bgIndex)

                            esito = False
                            ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, esito).SettaLetturaContinua()
                            Stability = LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato
                            App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = True
                        Else
                            App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                            App.Devices.MdiController.IsRemoteSessionOpen = F_log_errors_at_UI
                            Exit Function
                        End If

                        ' Stability was already set to Stabilizzato by the values read, so a
                        ' failure here returns False without moving the stage back.
                        If AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint2_Count") Then

                            Dim valore_ritornato_verbo_emm_bp2(_dragIndex) As Byte

                            If AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok And ReadMemoryBlock(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, _bitMaskA, _dragIndex, tmpread, True, valore_ritornato_verbo_emm_bp2) Then
                                Array.Copy(valore_ritornato_verbo_emm_bp2, 1, Tabella_array_bp2, 0, _dragIndex)

                                esito = False
                                ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, esito).SettaLetturaContinua()
                                Stability = LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = True
                            Else
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                                App.Devices.MdiController.IsRemoteSessionOpen = F_log_errors_at_UI
                                Exit Function
                            End If

                        End If


                    Else 'caso independente

                        ' Nothing is read here. With real breakpoints, both breakpoint tables get
                        ' a copy of the first _minIndex bytes of the values buffer, and the decode
                        ' stage finds the axis entries inside that block at element offsets ahead
                        ' of the values.
                        If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False Then
                            Array.Copy(Tabella_array_valori, 0, Tabella_array_bp1, 0, _minIndex)
                            If AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint2_Count") Then
                                Array.Copy(Tabella_array_valori, 0, Tabella_array_bp2, 0, _minIndex)
                            End If
                        End If
                    End If
                    App.Devices.MdiController.IsRemoteSessionOpen = F_log_errors_at_UI

                Else

                    ' Reached when the refreshed static table start address is invalid.
                    ' IsRemoteSessionOpen has not been changed yet, so there is nothing to
                    ' restore.
                    App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                    Exit Function


                End If
            Else


                Exit Function
            End If

        End If


        ' Grid layout and element geometry are set up on every first-stage call, whether or not
        ' the table address is valid yet.
        If Stability = LandaVik.LorneNex.ArrayStabilitylevels.Waiting_First_Data Then
            ' The titles come from columns named by appending AppState.DisplayState.TitleText to
            ' VarName and Desc.
            GroupBoxPrincipaleArrayCalibrazione.Text = CStr(RigaVal.Item("VarName" & AppState.DisplayState.TitleText))
            vettore2.Text = CStr(RigaVal.Item("Desc" & AppState.DisplayState.TitleText)) & FormatUnitSuffix(RigaVal)
            ' These fields carry the values geometry into later calls: _minIndex is the byte
            ' count, _maxIndex the width of one element and _isPointSelected its signedness. The
            ' read and decode stages depend on them.
            _shiftIndex = CInt(RigaVal.Item("OffsetByte"))
            _minIndex = CInt(RigaVal.Item("NByte"))
            _maxIndex = Dialogs.CommonHelpers.GetTypeByteLength(RigaVal)
            _isPointSelected = CBool(RigaVal.Item("Signed"))
            If RigaVal.Table.Columns.Contains("BreakPoint2_Count") = True Then

                ' In a two-axis map, _workIndexB is the first-axis count and becomes the column
                ' count, and _workIndexA is the second-axis count and becomes the row count.
                ' Offsets, byte counts, widths and signedness of both breakpoint tables are saved
                ' only for real breakpoints.
                _workIndexB = CInt(RigaBP1.Item(BP1Prefix & "Count"))
                _workIndexA = CInt(RigaBP2.Item(BP2Prefix & "Count"))

                If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                    _pvIndex = CInt(RigaBP1.Item("OffsetByte"))
                    _bgIndex = CInt(RigaBP1.Item("NByte"))
                    _depthIndex = Dialogs.CommonHelpers.GetTypeByteLength(RigaBP1)
                    _isZoomed = CBool(RigaBP1.Item("Signed"))
                    _hoverIndex = CInt(RigaBP2.Item("OffsetByte"))
                    _dragIndex = CInt(RigaBP2.Item("NByte"))
                    _dropIndex = Dialogs.CommonHelpers.GetTypeByteLength(RigaBP2)
                    _isDragging = CBool(RigaBP2.Item("Signed"))
                End If
            Else

                ' A one-axis array is a single data row whose columns are the first-axis
                ' breakpoints.
                _workIndexB = CInt(RigaBP1.Item(BP1Prefix & "Count"))
                _workIndexA = 1

                If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                    _pvIndex = CInt(RigaBP1.Item("OffsetByte"))
                    _bgIndex = CInt(RigaBP1.Item("NByte"))
                    _depthIndex = Dialogs.CommonHelpers.GetTypeByteLength(RigaBP1)
                    _isZoomed = CBool(RigaBP1.Item("Signed"))
                End If
            End If
            Grid_New.Rows.Clear()
            Grid_New.Columns.Clear()

            ' One column per first-axis breakpoint, named "1".."n". Trim drops the leading space
            ' Str puts before positive numbers.
            Dim NewCol(_workIndexB - 1) As DataGridViewColumn
            Dim m As Integer

            For m = 1 To _workIndexB

                Dim column As New DataGridViewTextBoxColumn
                column.Name = Trim(Str(m))
                column.HeaderText = ""
                column.SortMode = DataGridViewColumnSortMode.NotSortable
                column.DefaultCellStyle.Format = "0"
                ' The fill weights share 65500, so their total stays within the DataGridView limit
                ' of 65535 for any column count; 10 columns get 6550 each.
                column.FillWeight = CSng(65500 / _workIndexB)
                NewCol(m - 1) = column
            Next
            Grid_New.Columns.AddRange(NewCol)
            Grid_New.Rows.Clear()
            ' Rows.Add(n) adds n empty rows; a count of zero is skipped.
            If _workIndexA > 0 Then
                Grid_New.Rows.Add(_workIndexA)
            End If


            ' Passes the shown dimensions to the content object, together with the grid totals
            ' kept in FormStates.
            ArrayContent.Dimensioni_vettore_visualizzato(_workIndexA, _workIndexB, AppState.DisplayState.FormStates(ArrayIndex).GridTotRows, AppState.DisplayState.FormStates(ArrayIndex).GridTotCols)

            ResetCalibrationVectors()
            ColorCalibrationGrid()

            _statusLabel.Text = "900000.000"

        End If


        ' Runs both in the call that finished the read and in every later call, decoding again
        ' from the tables in memory.
        If Stability = LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato Then
            ' Here the breakpoints are values decoded from the breakpoint tables. With VirtualBP,
            ' each label is just its 1-based index.
            If CBool(RigaVal.Item("EquiSpaced")) = False Then 'Caso non equispaziato
                i = 0
                For j = 0 To _workIndexB - 1
                    If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                        ' First-axis element j starts at byte j × element width and is decoded
                        ' into s with the device's byte order.
                        If Not BitSequenceConversion.BitSequenceHelper.TryComputeValueFromBytes(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, Dialogs.CommonHelpers.GetTypeByteLength(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow), j * Dialogs.CommonHelpers.GetTypeByteLength(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow), s, Tabella_array_bp1) Then
                        End If
                        ' Scaling1 converts the raw value with the width and signedness saved in
                        ' the first stage.
                        x = Scaling1.BintoingDouble_X(s, _depthIndex, _isZoomed)
                    Else
                        x = j + 1
                    End If
                    ' Row 0 holds the first-axis labels from column 1 on, because cell (0,0) is
                    ' the corner header.
                    SetCalibrationLabel(0, j + 1, x)
                    ' Stores the low 32 bits of s as a signed Integer. &HFFFFFFFE is above
                    ' &H7FFFFFFF, so 4294967294 − 4294967296 = −2 is stored, while 100 stays 100.
                    ' Every raw value below uses the same conversion.
                    ArrayContent.Vettore_visualizzato(0, 0, j + 1) = CInt(If((s And &HFFFFFFFFUL) > &H7FFFFFFFUL, CLng(s And &HFFFFFFFFUL) - &H100000000L, CLng(s And &HFFFFFFFFUL)))
                Next
                ' i is an element offset. In the independent layout the first-axis entries come
                ' first, so the next data starts _workIndexB elements in; shared or virtual axes
                ' have their own tables, so i stays 0.
                If AppState.DisplayState.FormStates(ArrayIndex).CalibrationSharedAxesBased Or AppState.DisplayState.FormStates(ArrayIndex).VirtualBP Then
                    i = 0
                Else
                    i = i + _workIndexB
                End If

                ' A second axis exists only with more than one row. Its labels go down column 0,
                ' starting at row 1.
                If _workIndexA > 1 Then
                    For j = 0 To _workIndexA - 1
                        If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                            ' Reads at byte (i + j) × the second-axis element width. In the
                            ' independent layout this table holds a copy of the values block, so
                            ' with 8 first-axis entries the second axis begins at element 8.
                            If Not BitSequenceConversion.BitSequenceHelper.TryComputeValueFromBytes(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, Dialogs.CommonHelpers.GetTypeByteLength(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow), (i + j) * Dialogs.CommonHelpers.GetTypeByteLength(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow), s, Tabella_array_bp2) Then
                            End If
                            x = Scaling2.BintoingDouble_X(s, _dropIndex, _isDragging)
                        Else
                            x = j + 1
                        End If
                        SetCalibrationLabel(j + 1, 0, x)
                        ArrayContent.Vettore_visualizzato(0, j + 1, 0) = CInt(If((s And &HFFFFFFFFUL) > &H7FFFFFFFUL, CLng(s And &HFFFFFFFFUL) - &H100000000L, CLng(s And &HFFFFFFFFUL)))
                    Next
                    ' In the independent layout the values then follow both axes: with 8 columns
                    ' and 4 rows they start at element 12.
                    i = i + _workIndexA
                End If
            Else 'Caso equispaziato

                ' Here the breakpoint labels are generated, not read. The range runs from the
                ' scaled value of raw 0 to that of raw 255, split into count − 1 equal steps.
                i = 0

                Dim passo1 As Double
                Dim LimiteBP As Double
                Dim MaxBP1 As Double
                Dim StepBP1 As Double
                Dim MaxBP2 As Double
                Dim StepBP2 As Double
                Dim breakpoint As Double

                passo1 = Scaling1.BintoingDouble_X(2, _depthIndex, _isZoomed) - Scaling1.BintoingDouble_X(1, _depthIndex, _isZoomed)

                LimiteBP = Scaling1.BintoingDouble_X(255, _depthIndex, _isZoomed)

                ' The span and the start use unsigned conversion, while the limit LimiteBP uses
                ' the axis signedness. For instance, if raw 0 and 255 scaled to 0 and 127.5 with
                ' six columns, the step would be 25.5 and the labels 0, 25.5, 51, 76.5, 102 and
                ' 127.5.
                MaxBP1 = Scaling1.BintoingDouble_X(255, _depthIndex, False) - Scaling1.BintoingDouble_X(0, _depthIndex, False)
                ' With a single breakpoint the divisor is 0 and the Double step becomes infinite
                ' or NaN, but only the starting label is shown.
                StepBP1 = MaxBP1 / (_workIndexB - 1)
                breakpoint = Scaling1.BintoingDouble_X(0, _depthIndex, False)

                For j = 0 To _workIndexB - 1
                    ' No label goes past LimiteBP, the scaled value of raw 255 with the axis
                    ' signedness.
                    If breakpoint > LimiteBP Then breakpoint = LimiteBP
                    SetCalibrationLabel(0, j + 1, breakpoint)

                    breakpoint = breakpoint + StepBP1
                Next


                If _workIndexA > 1 Then

                    ' The second axis gets the same generation through Scaling2 with its saved
                    ' width and signedness, and its labels go down column 0.
                    passo1 = Scaling2.BintoingDouble_X(2, _dropIndex, _isDragging) - Scaling2.BintoingDouble_X(1, _dropIndex, _isDragging)

                    LimiteBP = Scaling2.BintoingDouble_X(255, _dropIndex, _isDragging)

                    MaxBP2 = Scaling2.BintoingDouble_X(255, _dropIndex, False) - Scaling2.BintoingDouble_X(0, _dropIndex, False)
                    StepBP2 = MaxBP2 / (_workIndexA - 1)
                    breakpoint = Scaling2.BintoingDouble_X(0, _dropIndex, False)
                    For j = 0 To _workIndexA - 1
                        If breakpoint > LimiteBP Then breakpoint = LimiteBP
                        SetCalibrationLabel(j + 1, 0, breakpoint)
                        breakpoint = breakpoint + StepBP2
                    Next

                End If
            End If

            ' With shared or virtual axes, the values start at element 0 of their own table.
            ' Otherwise i keeps the offset left by the breakpoint step, which is 0 in the
            ' equispaced case.
            If AppState.DisplayState.FormStates(ArrayIndex).CalibrationSharedAxesBased Or AppState.DisplayState.FormStates(ArrayIndex).VirtualBP Then 'Caso array
                i = 0
            End If
            Dim m As Integer
            For m = 1 To _workIndexA
                For c = 1 To _workIndexB
                    ' Row-major index: i + (m − 1) × columns + (c − 1). With i = 12 and 8 columns,
                    ' cell (2, 3) is element 12 + 8 + 2 = 22, read at byte 22 × the values width.
                    indice = i
                    indice = indice + (m - 1) * _workIndexB
                    indice = indice + (c - 1)
                    If Not BitSequenceConversion.BitSequenceHelper.TryComputeValueFromBytes(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, Dialogs.CommonHelpers.GetTypeByteLength(RigaVal), indice * Dialogs.CommonHelpers.GetTypeByteLength(RigaVal), s, Tabella_array_valori) Then
                    End If
                    ' ScalingV scales each value cell with the values width and signedness, and
                    ' the raw value goes into the same (m, c) slot of ArrayContent.
                    x = ScalingV.BintoingDouble_X(s, _maxIndex, _isPointSelected)
                    SetCalibrationLabel(m, c, x)
                    ArrayContent.Vettore_visualizzato(0, m, c) = CInt(If((s And &HFFFFFFFFUL) > &H7FFFFFFFUL, CLng(s And &HFFFFFFFFUL) - &H100000000L, CLng(s And &HFFFFFFFFUL)))
                Next
            Next
            SetGridHeaderColor(Grid_New, 0, 0, LandaVik.LorneNex.COLORE_VALORI)

            ' With a BreakPoint2_Label column, the corner shows the second and first axis labels
            ' separated by a backslash, or "#\#" for virtual axes. A one-axis array shows the
            ' first-axis label in the corner and the variable label in cell (1, 0), at the start
            ' of its single data row.
            If RigaVal.Table.Columns.Contains("BreakPoint2_Label") = True Then
                If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                    intestazione = " " & Trim(CStr(RigaBP2.Item(BP2Prefix & "Label"))) & " \ " & Trim(CStr(RigaBP1.Item(BP1Prefix & "Label"))) & " "
                Else
                    intestazione = " #\# "
                End If
                SetHeaderText(0, 0, intestazione, "")

            Else
                If (AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False) Then
                    intestazione = " " & Trim(CStr(RigaBP1.Item(BP1Prefix & "Label"))) & " "
                Else
                    intestazione = " # "
                End If

                SetHeaderText(0, 0, intestazione, "")

                intestazione = " " & Trim(CStr(RigaVal.Item("Var_Label"))) & " "

                SetHeaderText(1, 0, intestazione, "")
            End If

            ' The header row and header column get the heading colour. The value area is then
            ' coloured over the extent that GetRowCount and GetColumnCount report.
            For ii As Integer = 1 To _workIndexB
                SetGridHeaderColor(Grid_New, 0, ii, LandaVik.LorneNex.COLORE_INTESTAZIONI)
            Next

            For jj As Integer = 1 To _workIndexA
                SetGridHeaderColor(Grid_New, jj, 0, LandaVik.LorneNex.COLORE_INTESTAZIONI)
            Next

            Dim p As Integer
            Dim q As Integer
            For p = 1 To GetRowCount()
                For q = 1 To GetColumnCount()
                    SetGridHeaderColor(Grid_New, p, q, LandaVik.LorneNex.COLORE_VALORI)
                Next
            Next

        End If
        RigaVal = Nothing

        If Stability = LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato Then

            ' Jumps to the top data row only on the wrapper's first run.
            If controllowrapper.CalibrationArray_First_Run = True Then
                SetGridTopRow(1)
            End If
            ' The defaults are refreshed from the shown raw values on every stabilized call. Both
            ' bounds are inclusive, so the header row and column at index 0 are copied too.
            For jjj As Integer = 0 To GetRowCount()
                For iii As Integer = 0 To GetColumnCount()
                    ArrayContent.Vettore_default(0, jjj, iii) = ArrayContent.Vettore_visualizzato(0, jjj, iii)
                Next
            Next


            If controllowrapper.CalibrationArray_First_Run = True Then
                VerificaBPUtili()
            End If
            UpdateToolbarVisibility()

            ' Two-axis maps hide BUTTON11 and show BUTTON12 to BUTTON14; one-axis arrays do the
            ' reverse.
            If _workIndexA > 1 Then
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON11"), False)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON12"), True)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON13"), True)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON14"), True)
            Else
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON11"), True)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON12"), False)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON13"), False)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON14"), False)

            End If


            ' A reload keeps the 2D chart shown, and with it the buttons of its strip.
            If Not Is2dVisible() Then
                Me.MenuStrip2d.Items("BUTTON15").Visible = False
                Me.MenuStrip2d.Items("BUTTON16").Visible = False
                Me.MenuStrip2d.Items("BUTTON17").Visible = False
                Me.MenuStrip2d.Items("BUTTON18").Visible = False
                Me.MenuStrip2d.Items("BUTTON19").Visible = False
                Me.MenuStrip2d.Items("BUTTON32").Visible = False
            End If

            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON21"), False)

            IsReadOnly = False

            ' The reference channel names come from the values row and the breakpoint rows,
            ' through the same prefixes. The second-axis name stays empty unless the grid has more
            ' than one row.
            TmpReferenceChannelName = CStr(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Item("Var_ReferenceChannel"))

            TmpReferenceChannelBP1Name = CStr(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow.Item(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1Prefix & "ReferenceChannel"))

            TmpReferenceChannelBP2Name = ""

            ' With virtual breakpoints there are no reference channels, so animation is turned off
            ' and this call creates no channel objects.
            If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = True Then
                animation_is_available = False
                SetAnimationAvailable(animation_is_available)

            Else

                ' In the two-axis case the three channel objects are created first. Animation is
                ' enabled only when both breakpoint names pass StoElfNameValidoRigido for the
                ' device; the values channel name is not checked.
                If AppState.DisplayState.FormStates(ArrayIndex).GridTotRows > 1 Then

                    TmpReferenceChannelBP2Name = CStr(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow.Item(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2Prefix & "ReferenceChannel"))

                    AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_VAR = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
                    AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1 = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
                    AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP2 = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)

                    If App.Devices.MdiController.ServerNodes(0).ECTCommObj.StoElfNameValidoRigido(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, TmpReferenceChannelBP1Name) = True And App.Devices.MdiController.ServerNodes(0).ECTCommObj.StoElfNameValidoRigido(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, TmpReferenceChannelBP2Name) = True Then

                        animation_is_available = True
                        SetAnimationAvailable(animation_is_available)
                        ' The channels are initialised only if SetCurrentDtb succeeds. The values
                        ' channel gets an extra filter limiting Type to 1 or 257, and the
                        ' breakpoint channels get none.
                        If AppState.DisplayState.FormStates(ArrayIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, AppState.DisplayState.FormStates(ArrayIndex).Base.DeviceCompleFileName_full, App.Devices.MdiController.DeviceXmlStore) Then

                            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_VAR.InitAsChannel(TmpReferenceChannelName, AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName), AppState.DisplayState.FormStates(ArrayIndex).Base.ElfOriented, AppState.DisplayState.LanguageIndex, AppState.DisplayState.IsTooltipShown, " AND (Type = 1 OR Type = 257)")
                            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1.InitAsChannel(TmpReferenceChannelBP1Name, AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName), AppState.DisplayState.FormStates(ArrayIndex).Base.ElfOriented, AppState.DisplayState.LanguageIndex, AppState.DisplayState.IsTooltipShown, "")
                            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP2.InitAsChannel(TmpReferenceChannelBP2Name, AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName), AppState.DisplayState.FormStates(ArrayIndex).Base.ElfOriented, AppState.DisplayState.LanguageIndex, AppState.DisplayState.IsTooltipShown, "")

                        End If
                    Else
                        animation_is_available = False
                        SetAnimationAvailable(animation_is_available)
                    End If

                Else

                    ' In the one-axis case only the first breakpoint name is checked. The objects
                    ' are created after the check, and the second-axis object is created but not
                    ' initialised.
                    If App.Devices.MdiController.ServerNodes(0).ECTCommObj.StoElfNameValidoRigido(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename, TmpReferenceChannelBP1Name) = True Then

                        animation_is_available = True
                        SetAnimationAvailable(animation_is_available)

                        AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_VAR = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
                        AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1 = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
                        AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP2 = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)


                        If AppState.DisplayState.FormStates(ArrayIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, AppState.DisplayState.FormStates(ArrayIndex).Base.DeviceCompleFileName_full, App.Devices.MdiController.DeviceXmlStore) Then

                            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_VAR.InitAsChannel(TmpReferenceChannelName, AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName), AppState.DisplayState.FormStates(ArrayIndex).Base.ElfOriented, AppState.DisplayState.LanguageIndex, AppState.DisplayState.IsTooltipShown, "")
                            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1.InitAsChannel(TmpReferenceChannelBP1Name, AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, App.Devices.MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(AppState.DisplayState.FormStates(ArrayIndex).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName), AppState.DisplayState.FormStates(ArrayIndex).Base.ElfOriented, AppState.DisplayState.LanguageIndex, AppState.DisplayState.IsTooltipShown, "")
                        End If
                    Else
                        animation_is_available = False
                        SetAnimationAvailable(animation_is_available)
                    End If

                End If

            End If

            Dim forza_aggiornamento_chart As Boolean
            forza_aggiornamento_chart = True
            ' Forces a chart update along with the grid recolouring.
            RefreshGridColors(forza_aggiornamento_chart, animation_state_changed)

            ArrayContent.Vettore_colori(0, 0, 0) = LandaVik.LorneNex.COLORE_VALORI
        End If


        ' Any call that gets this far reports success, whatever its stage.
        returnvalue = True


        ' Stage changes happen here, after the current stage's work, so each call performs one
        ' stage. A call in Arrivato_inizio_Tabella only runs the common scaling check before it
        ' advances.
        Select Case Stability

            Case LandaVik.LorneNex.ArrayStabilitylevels.Waiting_First_Data

                ' The first stage is left only with a valid table address, and the remembered
                ' last-found cell and its data are cleared.
                If AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then
                    Stability = LandaVik.LorneNex.ArrayStabilitylevels.Arrivato_inizio_Tabella
                    Ripristina_colore_ex_breakpoint_attivo_in_Grid()
                    AppState.DisplayState.FormStates(ArrayIndex).LastDato1_Grid = ""
                    AppState.DisplayState.FormStates(ArrayIndex).LastDato2_Grid = ""
                    AppState.DisplayState.FormStates(ArrayIndex).Lastr_trovato = 0
                    AppState.DisplayState.FormStates(ArrayIndex).Lastc_trovato = 0

                End If


            Case LandaVik.LorneNex.ArrayStabilitylevels.Arrivato_inizio_Tabella
                ' The device read therefore happens on the call after this one.
                Stability = LandaVik.LorneNex.ArrayStabilitylevels.In_Stabilization

            Case LandaVik.LorneNex.ArrayStabilitylevels.Stabilizzato

                ' The wrapper's one-shot flags are used up here. After the first run, the columns
                ' switch to AllCells auto-sizing.
                If controllowrapper.CalibrationArray_Reset_Layout Then
                    controllowrapper.CalibrationArray_Reset_Layout = False
                End If
                If controllowrapper.CalibrationArray_First_Run = True Then
                    controllowrapper.CalibrationArray_First_Run = False
                    Grid_New.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                End If

                ' The tool strips and the grid/chart splitter appear only when Parola_Ok is set.
                SetToolStripArrayVisibility(AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok)
                SetToolOnLineVisibility(AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok)
                SplitGridE2D.Visible = AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok

                If controllowrapper.GridIsVisible Then
                    ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items("BUTTON10"))
                Else
                    ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON10"))
                End If


                ' Chart types 1, 2 and 3 highlight BUTTON11, BUTTON12 and BUTTON13 in turn and
                ' clear the other two. Type 0 clears all three, and any other value leaves them as
                ' they were.
                Select Case controllowrapper.TwoDChartType
                    Case 0
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON11"))
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON13"))
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON12"))

                    Case 1

                        ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items("BUTTON11"))
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON13"))
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON12"))

                    Case 2
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON11"))
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON13"))
                        ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items("BUTTON12"))

                    Case 3
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON11"))
                        ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items("BUTTON13"))
                        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON12"))

                End Select

                ' These highlights follow the wrapper's 3D-chart and single-curve flags.
                If controllowrapper.ThreeDChartIsVisible Then
                    ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items("BUTTON14"))
                Else
                    ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON14"))
                End If


                If controllowrapper.TwoDChartSingleCurve Then
                    ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(Me.MenuStrip2d.Items("BUTTON15"))
                Else
                    ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(Me.MenuStrip2d.Items("BUTTON15"))
                End If

                ' A new descriptor is built on each stabilized call. Each reference channel
                ' display identifier comes from its channel object in FormStates, or is left empty
                ' when that object is Nothing.
                Descriptor = CreaOggettoInModifica()

                If AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_VAR Is Nothing Then
                    Descriptor.Var_ReferenceChannel_DisplayIdentifier = ""
                Else
                    Descriptor.Var_ReferenceChannel_DisplayIdentifier = AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_VAR.DisplayIdentifier
                End If

                If AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1 Is Nothing Then
                    Descriptor.Bp1_ReferenceChannel_DisplayIdentifier = ""
                Else
                    Descriptor.Bp1_ReferenceChannel_DisplayIdentifier = AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1.DisplayIdentifier
                End If

                If AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP2 Is Nothing Then
                    Descriptor.Bp2_ReferenceChannel_DisplayIdentifier = ""
                Else
                    Descriptor.Bp2_ReferenceChannel_DisplayIdentifier = AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP2.DisplayIdentifier
                End If


                SetAnimationActive(animation_is_active)

                SetVisibilityOfAnimationRelatedCommandAndValues()
                CaricaParametriDiModificaInEditParameters()
                CaricaSettaggioDiDefaultDiGridExpandableSplitter()
                ' The selection lock set at the top is released here, at the end of a stabilized
                ' pass.
                AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False

        End Select

        Return returnvalue


    End Function


#End Region

End Class
End Namespace
