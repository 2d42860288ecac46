' Applies queued calibration edits to the connected device and lays out selected display controls
' on the editor grid. WritePendingCalibration takes the first entry of _pendingWrites and converts
' its text through ValidateAndConvertInput. It then writes the bytes through ServerNodes(0),
' reports the changed memory area in a copy-data message and refreshes the matching cached
' control. WriteBitFlags does the same kind of write for individual bits of a control's value.
' Both switch off IsRemoteSessionOpen and call BitSequenceHelper.WaitForPendingCheck before any
' device access, then put the saved flag back. AlignControlsToGrid groups selected controls into
' columns by horizontal overlap, orders each column by vertical position and places the columns
' side by side, using the temporary alignment fields that ResetTempAlignment_xy1_xy2 clears.
Imports System.Threading
Imports MelriZa
Imports VallaLin
Imports GallaNor
Imports GallaNor.MathModule
Imports GallaNor.CommonModuleAC
Imports LandaVik
Imports LandaVik.StringModule
Imports AppState
Imports App.Devices
Imports BitSequenceConversion
Imports StreamCopy
Imports ControlConfiguration
Imports CalibrationNotifications
Imports Dialogs

Namespace App.Calibration
Partial Friend Class DisplayWindow

    'Writing
    Private Function WritePendingCalibration() As Boolean

        ' Handles at most one queued entry per call; False means a write is already in progress or
        ' the queue is empty.
        If _isBusy Then
            Return False
        End If
        If _pendingWrites.Count = 0 Then
            Return False
        End If
        Dim CWC As CtrlWinClass
        Dim ModbusCoherenceCode As String = ""
        Dim ReadBackValue As Decimal
        Dim NewContent As String

        Dim ScaledToString As String
        ' Entries are taken from the front of the queue, and the same index 0 is removed at the
        ' end of the method.
        Dim BB As BookWritingClass = _pendingWrites(0)
        CWC = BB.GetControl()
        NewContent = BB.GetContentToWrite
        ' In calibration mode a read-only form stops here with True, before _isBusy, the remote
        ' session flag or the queue are touched.
        If DisplayState.FormStates(CWC.windowindex _
        ).Sottomodalita_comunicazione = _
        DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            If DisplayState.FormStates(CWC.windowindex _
            ).Base.ReadOnlyFlag Then
                Return True
            End If
        End If


        _isBusy = True
        ' Snapshot of the control's hex value before the write, in 0x form; it is passed later to
        ' GetChangedBufferInfo together with the new coherence code.
        Dim BeforeChecksum As String = "0x" & CWC.DatoHex_Originale

        ModbusCoherenceCode = ""
        ' Remote session mode is switched off for the whole write and the previous value is
        ' restored at the end; WaitForPendingCheck is called only after clearing it.
        Dim oldSpontaneousModbusMessageModesValue As Boolean = MdiController.IsRemoteSessionOpen
        MdiController.IsRemoteSessionOpen = False
        BitSequenceHelper.WaitForPendingCheck()

        Dim ReadOnlyFlag As Boolean
        Dim selectedAddress As ULong
        ' Outside calibration mode selectedAddress stays 0 when it is passed to
        ' ResolveControlAddress below.
        If DisplayState.FormStates(CWC.windowindex).Sottomodalita_comunicazione = _
                    DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            ReadOnlyFlag = False
            selectedAddress = BitSequenceHelper.GetControlAddress(CWC, ReadOnlyFlag).ReadOnlyAddressValue()
        End If

        ReadBackValue = 0

        ScaledToString = ""
        ' Nothing is written unless validation succeeds; ReadBackValue, ModbusCoherenceCode and
        ' ScaledToString, cleared just above, are the values the rest of this block reads after
        ' the call.
        If ValidateAndConvertInput(CWC, NewContent, True, ReadBackValue, ModbusCoherenceCode, ScaledToString) Then
            ' Write enable is turned on before the write and off after it, except for controls
            ' whose measurement base is _PPCI_244_, which skip both calls.
            If CWC.DbMisBasePuro_get <> "_PPCI_244_" Then
                MdiController.ServerNodes(0).ECTCommObj.SCO_EnWren()
            End If
            'devo settare per la coerenza tutto il db
            Dim ad As AddressS
            ' A clone of the resolved address is kept; when it is not OK no write is sent, but the
            ' loop below still records its address and size as the changed area.
            ad = BitSequenceHelper.ResolveControlAddress(CWC, selectedAddress).Clone
            If ad.IsOK Then
                MdiController.ServerNodes(0).ECTCommObj.WriteCAN_Hex_versioni(CWC.DbMisBasePuro_get, ad.ReadOnlyAddressValue, ModbusCoherenceCode _
  , CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), 4, 20)
                System.Threading.Thread.Sleep(10)
            End If
            If CWC.DbMisBasePuro_get <> "_PPCI_244_" Then
                MdiController.ServerNodes(0).ECTCommObj.SCO_DisWren()
            End If
            ' Only the first cached control with the same collection key is updated, because Exit
            ' For leaves after it; that control is then set for continuous reading and its last
            ' read result cleared.
            For Each C2 As CtrlWinClass In DisplayState.ControlCache(Me.WindowIndex).Values
                If C2.MyKeyInCollection = CWC.MyKeyInCollection Then
                    ' The changed area recorded here, start address plus variable size, is sent
                    ' with the modification info in the copy-data message with code 1300.
                    DisplayState.FormStates(Me.WindowIndex).CalibrazionePassaggio.ChangedMemoryAreaStartAddress = _
                      ad.ReadOnlyAddressValue
                    DisplayState.FormStates(Me.WindowIndex).CalibrazionePassaggio.ChangedMemoryAreaSize = CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                    Dim modificationsInfo As EvneZa.ModifiedByteInfo() = MdiController.ServerNodes(0).ECTCommObj.GetChangedBufferInfo(CWC.DbMisBasePuro_get, _
                     CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), CWC.VarAddressAndSize.VarSource.CalibrationOffset, BeforeChecksum, ModbusCoherenceCode)
                    WindowMessageNotifier.SendCopyDataPayload(DisplayState.FormStates(Me.WindowIndex).CalibrazionePassaggio, 1300, modificationsInfo)
                    C2.SettaLetturaContinua()
                    C2.RisultatoUltimaLettura = False
                    ' The edit text is replaced only when the converted text differs from what was
                    ' queued, for example if an entry of 1.5 comes back as 1.50; the slider below
                    ' is always set to ReadBackValue.
                    If NewContent <> ScaledToString Then
                        ' Failures while updating the text or the slider are caught and ignored,
                        ' so they cannot stop the dequeue and flag restore that follow.
                        Try

                            Dim textHandler As ControlTextHandler = New ControlTextHandler(AddressOf SetEditText)
                            textHandler.Invoke(C2, ScaledToString)
                        Catch ex As Exception

                        End Try

                    End If
                    Try

                        Dim valueHandler As ControlValueHandler = New ControlValueHandler(AddressOf SetSliderValue)
                        valueHandler.Invoke(C2, CDbl(ReadBackValue))
                    Catch ex As Exception

                    End Try
                    Exit For
                End If
            Next C2
        End If
        ' Runs whether or not validation succeeded, so an entry that fails validation is dropped
        ' rather than retried.
        _pendingWrites.RemoveAt(0)
        MdiController.IsRemoteSessionOpen = oldSpontaneousModbusMessageModesValue
        ' _isBusy is cleared only here, after the remote session flag has been restored.
        _isBusy = False
        Return True
    End Function

    Private Function ConvertValueToHex(ByVal CWC As CtrlWinClass, ByVal daValo As Double, ByRef ReturnResultSet As Boolean _
       ) As String
        ' ReturnResultSet becomes True only for sizes other than 4 or 8, and then the result is
        ' the literal "0".
        ReturnResultSet = False
        Dim tipoval() As Byte
        Dim newtipoval() As Byte
        ' The variable size picks the binary form: 4 bytes as a Single, 8 bytes as a Double, each
        ' passed through the control's CustomScaling conversion before BitConverter turns it into
        ' bytes in machine order.
        Select Case CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)

            Case 4
                ' Is a Single
                Dim newval As Single = daValo
                newval = CWC.CustomScaling.IngToIng_Scaled_to_Orig_X_Single(newval, False)
                tipoval = BitConverter.GetBytes(newval)
            Case 8
                ' Is a Double
                Dim newval As Double = 0
                newval = daValo
                newval = CWC.CustomScaling.IngToIng_Scaled_to_Orig_X_Double(newval, False)
                tipoval = BitConverter.GetBytes(newval)
            Case Else
                ReturnResultSet = True
                Return "0"
        End Select
        ' The VB upper bound makes this array one byte longer than the size; bytes are copied from
        ' index 1, leaving index 0 unused for the one-based converter. For size 4 the array has
        ' indexes 0 to 4 with the Single's bytes at 1 to 4.
        newtipoval = New Byte(CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)) {}
        Array.Copy(tipoval, 0, newtipoval, 1, CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))
        Dim parametri2 As String = ""
        ' A control with an empty measurement base gets an empty string back rather than a hex
        ' value.
        If CWC.DbMisBasePuro_get <> "" Then
            parametri2 = StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), True, newtipoval)
        End If
        Return parametri2
    End Function

    ''' <summary>
    ''' Reverses the order of two-character pairs. Example: "A1B2C3" becomes "C3B2A1". An odd
    ''' length gets a leading "0" first ("ABC" gives "BC0A"), and an empty string gives "".
    ''' </summary>
    Private Function ReverseHexBytes(ByVal NewValue As String) As String

        Dim z As String = ""
        Dim i As Integer
        If NewValue.Length Mod 2 = 1 Then NewValue = "0" & NewValue
        For i = 0 To NewValue.Length - 2 Step 2
            z = NewValue.Substring(i, 2) + z
        Next
        Return z

    End Function

    ''' <summary>
    ''' Sets or clears each bit listed in toWrite, a comma-separated list of bit indexes such as
    ''' "0,3,7", on the control's value and writes the whole value back.
    ''' </summary>
    Private Sub WriteBitFlags(ByVal CWC As CtrlWinClass, ByVal toWrite As String, ByVal bit_flag_operation As BitOperation)

        ' Stays 0 unless the form is in calibration mode, where it takes the control's address.
        Dim TUTTO As ULong
        Dim oldSpontaneousModbusMessageModesValue As Boolean = MdiController.IsRemoteSessionOpen
        MdiController.IsRemoteSessionOpen = False
        BitSequenceHelper.WaitForPendingCheck()
        ' A read-only calibration form jumps to ERRORE, which only restores the remote session
        ' flag, so nothing is written.
        If DisplayState.FormStates(CWC.windowindex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            If DisplayState.FormStates(CWC.windowindex).Base.ReadOnlyFlag Then
                GoTo ERRORE
            End If
            ' verifico anche che l area sia congruente
            Dim ReadOnlyFlag As Boolean = False
            TUTTO = BitSequenceHelper.GetControlAddress(CWC, ReadOnlyFlag).ReadOnlyAddressValue()
        End If
        ' The bits are applied to the value parsed from the control's original hex, not to a fresh
        ' read from the device.
        Dim valNumericoTUTTO As ULong = ValEsa("0x" & CWC.DatoHex_Originale)
        Try
            ' Each entry goes through CByte, so a non-numeric entry or one outside 0 to 255
            ' throws; an empty toWrite gives one empty entry and throws too. The message then
            ' shows toWrite and the jump to ERRORE skips the write.
            Dim chk() As String = Split(toWrite, ",")
            For Each bit As String In chk
                If bit_flag_operation = BitOperation.BIT_FLAG_ON Then
                    Setta_Bit_on(valNumericoTUTTO, CByte(bit))
                Else
                    Setta_Bit_off(valNumericoTUTTO, CByte(bit))
                End If
            Next
        Catch ex As Exception
            SuperDebugPrint(ex.Message)

            AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), New String() {toWrite}))

            GoTo ERRORE
        End Try
        ' Same write-enable bracketing and _PPCI_244_ exception as in WritePendingCalibration.
        If CWC.DbMisBasePuro_get <> "_PPCI_244_" Then
            MdiController.ServerNodes(0).ECTCommObj.SCO_EnWren()
        End If
        Dim ad As AddressS = New AddressS
        ad = BitSequenceHelper.ResolveControlAddress(CWC, TUTTO).Clone
        If ad.IsOK Then

            Dim modbusWriteCommand As Boolean = False
            ' Representation types 512 and 768 write with the flag False; any other type takes it
            ' from the device variable's LSBMSB setting.
            Select Case CWC.RepresentationAndControlType
                Case 512, 768

                    modbusWriteCommand = False
                Case Else
                    modbusWriteCommand = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CWC.DbMisBasePuro_get).LSBMSB
            End Select
            MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(CWC.DbMisBasePuro_get, _
                            ad.ReadOnlyAddressValue, _
                                  valNumericoTUTTO, CWC.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), modbusWriteCommand)

            Thread.Sleep(10)

        End If
        If CWC.DbMisBasePuro_get <> "_PPCI_244_" Then
            MdiController.ServerNodes(0).ECTCommObj.SCO_DisWren()
        End If
        ' The matching cached control gets the same refresh calls as in WritePendingCalibration,
        ' but no change message and no text or slider update.
        For Each C2 As CtrlWinClass In DisplayState.ControlCache(Me.WindowIndex).Values
            If C2.MyKeyInCollection = CWC.MyKeyInCollection Then
                C2.SettaLetturaContinua()
                C2.RisultatoUltimaLettura = False

                Exit For
            End If
        Next C2
' Reached by normal completion and by both jumps, so each of those paths puts the remote session
' flag back.
ERRORE:
        MdiController.IsRemoteSessionOpen = oldSpontaneousModbusMessageModesValue
    End Sub
#Region "STEP 1 aggiorna valori"
    Public Sub Reset()

    End Sub


#End Region


#Region "STEP 2 gestione scrittura automatica"
    Public Sub HideWaitIndicator()
        ErrorHighlight.Visible = False

    End Sub

#End Region

#Region "STEP 3 settaggio risultato lettura"
    '
    Private Sub SetMeasureText(ByVal newTipoMisura As Controllo_tipo_misura, ByVal newvalore As String)
        ' Assigns only on a real change, as SetPotentiometerText does, so the property setter does
        ' not run for an unchanged value.
        If newTipoMisura.MyValueText <> newvalore Then
            newTipoMisura.MyValueText = newvalore
        End If
    End Sub
    Private Sub SetPotentiometerText(ByVal TipoPotenziometro As Controllo_tipo_potenziometro, ByVal newvalore As String)
        If TipoPotenziometro.MyValueText <> newvalore Then
            TipoPotenziometro.MyValueText = newvalore
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Zeroes the temporary bounds and row and column numbers of every control in this window;
    ''' AlignControlsToGrid treats column 0 as not yet in a column and calls this before and after
    ''' its work.
    ''' </summary>
    Private Sub ResetTempAlignment_xy1_xy2()


        For Each CWC As CtrlWinClass In DisplayState.ControlCache(Me.WindowIndex).Values

            CWC.Unzoomed_tmp_alignment_x1 = 0
            CWC.Unzoomed_tmp_alignment_y1 = 0
            CWC.Unzoomed_tmp_alignment_x2 = 0
            CWC.Unzoomed_tmp_alignment_y2 = 0
            CWC.tmp_alignment_column = 0
            CWC.tmp_alignment_row = 0
        Next
    End Sub

    Private Sub ResetSelectedLayout()
        Dim CWC As CtrlWinClass
        Dim controlFound As Boolean

        ' Each selected control that has a live UI control is hidden, recorded for undo, has its
        ' three text widths zeroed and is laid out again, then recorded for redo and shown;
        ' entries without a UI control are skipped.
        For Each CWC In DisplayState.ControlCache(Me.WindowIndex).Values
            If CWC.Selected Then
                Dim ControlObj As Control = New Control
                TryGetControl(CWC.MyKeyInCollection, controlFound, ControlObj)
                If controlFound Then
                    ControlObj.Visible = False
                    PushUndoState(CWC)
                    CWC.LarghezzaTesto1 = 0
                    CWC.LarghezzaTesto2 = 0
                    CWC.LarghezzaTestoV = 0
                    PlaceControl(False, CWC, -1, False, True, True, False)
                    PushRedoState(CWC)
                    ControlObj.Visible = True
                End If
            End If

        Next

        ' Alignment groups are cleared and the selection redrawn once after the loop, and the
        ' window is marked modified even when nothing was selected.
        AlignmentGroups.Clear()
        RefreshSelection(3, False)
        DataModified = True

    End Sub

#Region "STEP 11 allineamento CWC in modalita calibrazione"
    Private Sub AlignControlsToGrid()

        ' Starts from cleared temporary fields so column numbers from an earlier run cannot carry
        ' over.
        ResetTempAlignment_xy1_xy2()

        Dim var_lista_non_algne As List(Of CtrlWinClass)
        Dim PiuPiccoloX As PositionAndSize()
        Dim PiuPiccoloY As PositionAndSize()
        Dim SelectedRows As List(Of CtrlWinClass)

        Dim temp_col_count As Integer
        Dim selLeft As Integer
        Dim selTop As Integer
        Dim selRight As Integer
        Dim selBottom As Integer

        Dim CWC_var_1 As CtrlWinClass
        Dim list_Sel_Columns As List(Of CtrlWinClass)
        Dim minimumOverlap As Integer
        Dim v4_PiuPiccoloY As PositionAndSize()
        Dim index_var_1 As Integer
        Dim index_var_2 As Integer
        Dim CWC_var_2 As CtrlWinClass
        Dim b5_temp_col_count As Integer
        Dim i_list_Sel_Columns As CtrlWinClass
        Dim controlFound As Boolean
        Dim temp_x As Integer
        Dim temp_y As Integer

        ' Only selected controls get their on-screen bounds copied into the temporary fields; all
        ' others keep the zeros set above.
        For Each t4 As CtrlWinClass In DisplayState.ControlCache(Me.WindowIndex).Values

            If t4.Selected Then
                Dim controlBounds As Bounds = GetDisplayControlBounds(t4)
                t4.Unzoomed_tmp_alignment_x1 = controlBounds.Left
                t4.Unzoomed_tmp_alignment_y1 = controlBounds.Top
                t4.Unzoomed_tmp_alignment_x2 = controlBounds.Right
                t4.Unzoomed_tmp_alignment_y2 = controlBounds.Bottom
            End If

        Next

        'creo array
        Dim array_di_CWC(-1) As CtrlWinClass
        ' The whole cache, selected or not, is copied into a list, and PositionAndSize.Index
        ' values from BuildSortedPositions are used as positions in this list.
        Array.Resize(array_di_CWC, DisplayState.ControlCache(Me.WindowIndex).Values.Count)
        DisplayState.ControlCache(Me.WindowIndex).Values.CopyTo(array_di_CWC, 0)
        var_lista_non_algne = New List(Of CtrlWinClass)
        var_lista_non_algne = array_di_CWC.ToList()

        PiuPiccoloX = New PositionAndSize(-1) {}
        ' A result of -1 from either sort abandons the alignment and clears the temporary fields,
        ' leaving every control where it was.
        If BuildSortedPositions(True, False, True, PiuPiccoloX, var_lista_non_algne) = -1 Then
            ResetTempAlignment_xy1_xy2()
        Else
            PiuPiccoloY = New PositionAndSize(-1) {}
            If BuildSortedPositions(False, True, True, PiuPiccoloY, var_lista_non_algne) = -1 Then
                ResetTempAlignment_xy1_xy2()
            Else
                SelectedRows = New List(Of CtrlWinClass)
                temp_col_count = 0

                ' Controls are visited in X order, and each one not yet in a column starts a new
                ' column, numbered from 1.
                For index_var_1 = 0 To UBound(PiuPiccoloX)
                    CWC_var_1 = var_lista_non_algne(PiuPiccoloX(index_var_1).Index)

                    If CWC_var_1.tmp_alignment_column = 0 Then

                        temp_col_count += 1
                        CWC_var_1.tmp_alignment_column = temp_col_count
                        list_Sel_Columns = New List(Of CtrlWinClass) From {CWC_var_1}
                        ' Candidates are tried in Y order and join when their horizontal overlap
                        ' with the most recently added member is above 50 percent, so a column can
                        ' drift sideways through a chain of overlapping controls.
                        minimumOverlap = 50 'soglia minima
                        For index_var_2 = 0 To UBound(PiuPiccoloY)
                            CWC_var_2 = var_lista_non_algne(PiuPiccoloY(index_var_2).Index)

                            If CWC_var_2.tmp_alignment_column = 0 Then
                                If ComputeOverlapPercent(list_Sel_Columns(list_Sel_Columns.Count - 1), CWC_var_2) > minimumOverlap Then

                                    CWC_var_2.tmp_alignment_column = temp_col_count
                                    list_Sel_Columns.Add(CWC_var_2)

                                End If
                            End If

                        Next

                        'ordino la colonna per righe
                        v4_PiuPiccoloY = New PositionAndSize(-1) {}
                        ' Members are sorted again by Y and numbered as rows from 1; SelectedRows
                        ' receives them column by column in that order.
                        BuildSortedPositions(False, True, True, v4_PiuPiccoloY, list_Sel_Columns)

                        For b5_temp_col_count = 0 To UBound(v4_PiuPiccoloY)
                            i_list_Sel_Columns = list_Sel_Columns(v4_PiuPiccoloY(b5_temp_col_count).Index)

                            i_list_Sel_Columns.tmp_alignment_row = b5_temp_col_count + 1
                            SelectedRows.Add(i_list_Sel_Columns)

                        Next
                    End If

                Next index_var_1

                'calcolo posizione iniziale colonna
                Call GetSelectionBounds(selLeft, selTop, selRight, selBottom)
                ' The layout starts at the selection's top-left corner converted to unzoomed
                ' units.
                Dim Sposta_X As Integer = CInt(ToUnzoomedCoordinate(selLeft))
                Dim Sposta_Y As Integer = CInt(ToUnzoomedCoordinate(selTop))
                Dim BrdrStepX As Integer = CInt(ToUnzoomedCoordinate(selRight))
                Dim BrdrStepY As Integer = CInt(ToUnzoomedCoordinate(selBottom))
                temp_x = Sposta_X
                temp_y = Sposta_Y

                Dim Colonna_id As Integer
                Dim z As Boolean
                Dim loops3_index_max_colonna_x As Integer

                ' Column numbers are consecutive from 1, so the loop ends at the first number with
                ' no members; 10000 only bounds it.
                For Colonna_id = 1 To 10000

                    loops3_index_max_colonna_x = 0
                    z = False

                    ' se trova un elemento con tmp_column = Colonna_id prosegue, altrimenti esce dal ciclo
                    For Each i_j_line As CtrlWinClass In SelectedRows
                        If i_j_line.tmp_alignment_column = Colonna_id Then
                            'sposto ogni controllo della colonna
                            Dim columnvoid As Control = New Control
                            Call TryGetControl(i_j_line.MyKeyInCollection, controlFound, columnvoid)
                            If controlFound Then

                                Call PushUndoState(i_j_line)
                                columnvoid.Visible = False ' rendo invisibile quel controllo

                                ' Positions are stored as the running coordinates multiplied by
                                ' DefaultPageRows and DefaultColumnCount, then PlaceControl lays
                                ' the control out between the undo and redo records.
                                i_j_line.ControlUnzoomedXPosition = temp_x * MdiController.DefaultPageRows
                                i_j_line.ControlUnzoomedYPosition = temp_y * MdiController.DefaultColumnCount
                                PlaceControl(False, i_j_line, CalibrationWindowLoader.Level, False, True, True, False)
                                columnvoid.Visible = True  ' lo riapro

                                Call PushRedoState(i_j_line)
                            End If

                            ' aumento y dell' altezza di quello selezionato
                            temp_y = temp_y + (i_j_line.Unzoomed_tmp_alignment_y2 - i_j_line.Unzoomed_tmp_alignment_y1)
                            ' e lo approssimo
                            If DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(temp_y) < temp_y Then
                                ' Y advances by the control's height and is snapped; when snapping
                                ' lands below the running value one grid step is added. For
                                ' example, with a grid step of 8, if snapping 21 gives 16, the
                                ' next row starts at 24.
                                temp_y = DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(temp_y) + CInt(DisplayState.FormStates(Me.WindowIndex).WINEDITOR_GRID_Rescaled_Y)
                            Else
                                temp_y = DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(temp_y)
                            End If
                            ' The widest member of the column sets how far X advances for the next
                            ' column.
                            If loops3_index_max_colonna_x < (i_j_line.Unzoomed_tmp_alignment_x2 - i_j_line.Unzoomed_tmp_alignment_x1) Then

                                loops3_index_max_colonna_x = (i_j_line.Unzoomed_tmp_alignment_x2 - i_j_line.Unzoomed_tmp_alignment_x1)

                            End If
                            z = True

                        End If

                    Next

                    ' No control carried this column number, so every column has been placed.
                    If z = False Then
                        'scappo se non trova piu righe
                        Exit For

                    End If

                    ' aumento x della misura maggiore
                    temp_x = temp_x + loops3_index_max_colonna_x
                    ' X is snapped with the same rule as Y, and Y goes back to the snapped
                    ' starting row for the next column.
                    If DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(temp_x) < temp_x Then
                        temp_x = DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(temp_x) + CInt(DisplayState.FormStates(Me.WindowIndex).WINEDITOR_GRID_Rescaled_X)
                    Else
                        temp_x = DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(temp_x)
                    End If
                    ' RIPRISTINO Y
                    temp_y = Sposta_Y
                    If DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(temp_y) < temp_y Then
                        temp_y = DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(temp_y) + CInt(DisplayState.FormStates(Me.WindowIndex).WINEDITOR_GRID_Rescaled_Y)
                    Else
                        temp_y = DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(temp_y)
                    End If

                Next

                ' Reached only when both sorts succeeded; the temporary fields are cleared after
                ' the selection is redrawn.
                AlignmentGroups.Clear()
                Call RefreshSelection(3, False)
                DataModified = True
                Call ResetTempAlignment_xy1_xy2()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns how much two controls overlap horizontally, as a percentage, using the temporary
    ''' alignment bounds; matching left and right edges give 100, and no overlap gives 0.
    ''' </summary>
    Private Function ComputeOverlapPercent(ByVal quale As CtrlWinClass, ByVal aBulle As CtrlWinClass _
         ) As Double
        'ok se è la stessa riga
        If quale.Unzoomed_tmp_alignment_x1 = aBulle.Unzoomed_tmp_alignment_x1 And
    quale.Unzoomed_tmp_alignment_x2 = aBulle.Unzoomed_tmp_alignment_x2 Then

            Return 100
        Else

            ' Each IsInRange test checks one edge of one control against the other's span and,
            ' when it holds, stores the overlap relative to the width of the control whose edge
            ' was tested. Example: quale 0 to 100 and aBulle 50 to 150 give 50 from the first and
            ' the last test, so the result is 50, which fails the strict test against 50 in
            ' AlignControlsToGrid.
            Dim myPercent As Double() = New Double(3) {}

            If CommonHelpers.IsInRange(quale.Unzoomed_tmp_alignment_x1, aBulle.Unzoomed_tmp_alignment_x1, quale.Unzoomed_tmp_alignment_x2) Then
                myPercent(0) = (CDbl(quale.Unzoomed_tmp_alignment_x2 - aBulle.Unzoomed_tmp_alignment_x1) / CDbl(aBulle.Unzoomed_tmp_alignment_x2 - aBulle.Unzoomed_tmp_alignment_x1)) * 100
            End If

            If CommonHelpers.IsInRange(quale.Unzoomed_tmp_alignment_x1, aBulle.Unzoomed_tmp_alignment_x2, quale.Unzoomed_tmp_alignment_x2) Then
                myPercent(1) = (CDbl(aBulle.Unzoomed_tmp_alignment_x2 - quale.Unzoomed_tmp_alignment_x1) / CDbl(aBulle.Unzoomed_tmp_alignment_x2 - aBulle.Unzoomed_tmp_alignment_x1)) * 100
            End If

            If CommonHelpers.IsInRange(aBulle.Unzoomed_tmp_alignment_x1, quale.Unzoomed_tmp_alignment_x1, aBulle.Unzoomed_tmp_alignment_x2) Then
                myPercent(2) = (CDbl(aBulle.Unzoomed_tmp_alignment_x2 - quale.Unzoomed_tmp_alignment_x1) / CDbl(quale.Unzoomed_tmp_alignment_x2 - quale.Unzoomed_tmp_alignment_x1)) * 100
            End If

            If CommonHelpers.IsInRange(aBulle.Unzoomed_tmp_alignment_x1, quale.Unzoomed_tmp_alignment_x2, aBulle.Unzoomed_tmp_alignment_x2) Then
                myPercent(3) = (CDbl(quale.Unzoomed_tmp_alignment_x2 - aBulle.Unzoomed_tmp_alignment_x1) / CDbl(quale.Unzoomed_tmp_alignment_x2 - quale.Unzoomed_tmp_alignment_x1)) * 100
            End If
            'prendo quella con il valore massimo
            Dim percentOVERlAP_FINAL As Double = 0

            ' The largest of the four values is returned; the division is done in Double, so a
            ' zero-width control yields Infinity or NaN instead of an exception.
            For x9 As Integer = 0 To 3
                If myPercent(x9) > percentOVERlAP_FINAL Then
                    percentOVERlAP_FINAL = myPercent(x9)

                End If
            Next
            Return percentOVERlAP_FINAL
        End If

    End Function
#End Region

End Class

End Namespace
