' Edits, sorts and checks the breakpoint axes of one- and two-dimensional calibration objects held
' in StartupModule.ContentArray.Vettore_visualizzato, with Vettore_default holding the values last
' read from raw bytes. ReadBytesIntoGrid, ReadBytesIntoGridAlt and CheckMonotonicity load raw
' bytes into both arrays. ApplyMonotonicSort and its Sort helpers order the breakpoints, and
' RefreshBreakpointVisibility then treats leading slots that repeat slot 1's breakpoint as hidden
' and copies the first visible slot's data into them. EditCellValues inserts breakpoints by
' overwriting slot 1, ShiftCellsAfterDelete removes one by turning it into a duplicate, and both
' must sort before refreshing visibility, then recolour, reselect and call
' UpdateToolbarForSelection. ReorderObjectsAndReport runs the load-sort-refresh chain over every
' object, writes changes through SyncDefaultVector when not loading, and reports object names,
' while BPModificabileNelVettoreCorrente gates most sorting and checks.
Imports GallaNor
Imports GallaNor.EvneZa
Imports App.State
Imports App.Data
Imports App.Messages
Imports App.Menus
Imports CalibrationGrid2
Imports BpGridLayout
Imports AppOptions
Imports CalibrationTreeView
Imports Calibration.Conversion

Namespace CalibrationGrid
''' <summary>
''' Grid layout used throughout: for two-dimensional objects the first index of Vettore_visualizzato
''' walks the slots whose breakpoints sit in column 0 (sized from the bp2 byte range, Bp2Count), and
''' the second index walks the slots whose breakpoints sit in row 0 (bp1 range, Bp1Count); data
''' cells are at indexes 1 and above on both axes. One-dimensional objects keep breakpoints in row 0
''' and data in row 1 at positions 1..n. Grid_Filter reports the current cell as (indice_bp1,
''' indice_bp2) in that same (first, second) order.
''' </summary>
Module GridCalibration

    ''' <summary>
    ''' Deletes the breakpoint under the current header cell without shrinking any array: the slot
    ''' is overwritten so that it duplicates another slot, and the sort plus
    ''' RefreshBreakpointVisibility that follow hide it. Example: headers 10,20,30,40 all visible,
    ''' delete at slot 3 → slot 3 takes slot 1 → 10,20,10,40 → stable sort → 10,10,20,40 → slot 1
    ''' hidden, visible 10,20,40.
    ''' </summary>
    Public Sub ShiftCellsAfterDelete(ByVal indice_applicazione As Integer)
        Dim indice_oggetto As Integer
        Dim indice_bp1 As Integer
        Dim indice_bp2 As Integer
        Dim ReferenceCalibration As Boolean

        indice_oggetto = ApplicationState.Calibrations(indice_applicazione).indice_oggetto

        ' indice_oggetto 0 means no object is selected, so there is no grid to change.
        If indice_oggetto = 0 Then Exit Sub

        ' GetCurrentCellBPsIndexes fills both coordinates of the current cell; they decide which
        ' axis is being edited.
        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetCurrentCellBPsIndexes(indice_bp1, indice_bp2)

        ' Only a header cell qualifies: exactly one coordinate must be 0. A data cell (both
        ' non-zero) or the corner cell (both zero) leaves the grid untouched.
        If indice_bp1 <> 0 And indice_bp2 <> 0 Then
            Exit Sub
        ElseIf indice_bp1 = 0 And indice_bp2 = 0 Then
            Exit Sub
        End If

        Dim MODIFICATO As Boolean
        Dim indice_vettore_visualizzato_selezionato As Integer
        ' The first visible indexes are read before anything changes, so the branch choices below
        ' reflect the visibility at the moment the delete was requested.
        Dim primo_bp2 As Integer = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto)
        Dim primo_bp1 As Integer = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto)
        Dim BP1_riferimento As Integer
        Dim BP2_riferimento As Integer
        Dim i As Integer

        ' indice_bp2 = 0 means the cursor is in column 0, so a whole first-index slot is removed,
        ' including its data at second index 0..Bp1Count.
        If indice_bp2 = 0 Then

            ' When the first visible slot is already the last one, only one breakpoint is visible
            ' and it is kept.
            If primo_bp2 = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count Then Exit Sub

            Dim riga As Integer

            ' Deleting the first visible slot: every slot from 1 up to it takes the next slot's
            ' contents, so all of them become hidden duplicates of the new first visible slot.
            ' Example: primo 2, headers 10,10,20,30, delete at 2 → slots 1 and 2 become 20 →
            ' 20,20,20,30 → visible 20,30.
            If primo_bp2 = indice_bp1 Then
                indice_vettore_visualizzato_selezionato = indice_bp1 + 1

                For i = 1 To indice_vettore_visualizzato_selezionato - 1
                    For riga = 0 To ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count
                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, riga) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_vettore_visualizzato_selezionato, riga)
                        ' Each rewritten cell goes through UpdateScaledCell so the grid shows the
                        ' new contents.
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, i, riga, indice_oggetto, False)
                    Next
                Next
            Else
                ' Deleting a later slot: its source is slot 1, which after a sort holds the
                ' smallest breakpoint, so the deleted slot becomes a duplicate of it and sorts
                ' into the hidden leading block.
                indice_vettore_visualizzato_selezionato = 1
            End If

            ' With source indice_bp1 + 1 this repeats the last copy of the loop above; with source
            ' 1 it is the only copy performed.
            For riga = 0 To ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count
                StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, riga) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_vettore_visualizzato_selezionato, riga)
                CalibrationGridModule.UpdateScaledCell(indice_applicazione, indice_bp1, riga, indice_oggetto, False)
            Next

        Else
            ' Same procedure on the other axis: the cursor is in row 0, so second-index slot
            ' indice_bp2 is replaced for every first index 0..Bp2Count.
            If primo_bp1 = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count Then Exit Sub

            Dim col As Integer

            ' Mirrors the first-visible case above: second-index slots 1..indice_bp2 take slot
            ' indice_bp2 + 1.
            If primo_bp1 = indice_bp2 Then
                indice_vettore_visualizzato_selezionato = indice_bp2 + 1

                For i = 1 To indice_vettore_visualizzato_selezionato - 1
                    For col = 0 To ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count
                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, col, i) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, col, indice_vettore_visualizzato_selezionato)
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, col, i, indice_oggetto, False)
                    Next
                Next
            Else
                indice_vettore_visualizzato_selezionato = 1
            End If

            For col = 0 To ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count
                StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, col, indice_bp2) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, col, indice_vettore_visualizzato_selezionato)
                CalibrationGridModule.UpdateScaledCell(indice_applicazione, col, indice_bp2, indice_oggetto, False)
            Next

        End If

        ' Sorting must precede RefreshBreakpointVisibility, which compares every slot with slot 1.
        ' Unsorted, 10,20,10,40 would mark slot 2 (value 20) hidden because slot 3 equals slot 1,
        ' and copy slot 3's data over it. Both calls update the view and their results are not
        ' used here.
        ApplyMonotonicSort(indice_applicazione, indice_oggetto, True, False)
        RefreshBreakpointVisibility(indice_applicazione, indice_oggetto, True, False)

        ' IsVectorFlagSet supplies the reference flag for ColorizeComparison; MODIFICATO starts
        ' False and, when True after the call, this object is recorded in
        ' MEMO_indice_oggetto_modificato.
        ReferenceCalibration = CalibrationGridModule.IsVectorFlagSet(indice_applicazione)

        CalibrationGridModule.ColorizeComparison(indice_applicazione, ReferenceCalibration, MODIFICATO, False)
        If MODIFICATO Then
            ApplicationState.Calibrations(indice_applicazione).MEMO_indice_oggetto_modificato = indice_oggetto
        End If

        ' Choose the cell to reselect: the zero coordinate stays 0 while the other moves to the
        ' last visible slot not beyond the deleted position, walking forward from the first
        ' visible slot. Example: first visible 2, slots 2..4 visible, deleted at 3 → walk 2, 3,
        ' stop at 4 → reselect 3.
        BP1_riferimento = indice_bp1
        BP2_riferimento = indice_bp2

        ' BP1_riferimento 0 means a row-0 header, so BP2_riferimento is the coordinate that moves,
        ' starting at the first visible second-index slot.
        If BP1_riferimento = 0 Then
            BP2_riferimento = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto)

            Dim Bp1_count As Integer
            Bp1_count = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count

            ' The walk stops at the first hidden slot or at the first position past the deleted
            ' one, whichever comes first.
            If CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) > 0 Then
                For i = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) To Bp1_count Step 1
                    If i <= indice_bp2 And ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp1IsVisible(i) Then
                        BP2_riferimento = i
                    Else
                        Exit For
                    End If
                Next
            End If
        Else
            ' Column-0 header: BP1_riferimento moves along the first index, using Bp2 visibility.
            BP1_riferimento = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto)

            Dim Bp2_count As Integer
            Bp2_count = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count

            If CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) > 0 Then
                For i = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) To Bp2_count Step 1
                    If i <= indice_bp1 And ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp2IsVisible(i) Then
                        BP1_riferimento = i
                    Else
                        Exit For
                    End If
                Next
            End If
        End If

        ' The old highlight is cleared before the selection moves; UpdateToolbarForSelection reads
        ' the current cell from Grid_Filter, so it has to run after SetCurrentCellCoordinates.
        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.AzzeraColoreBpSelezionato(indice_oggetto)
        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1_riferimento, BP2_riferimento)

        UpdateToolbarForSelection(indice_applicazione, indice_oggetto)
    End Sub

    ''' <summary>
    ''' Edits a breakpoint header, or with between_bp inserts several breakpoints with a constant
    ''' step. New values are written into slot 1 of the header axis, which is a hidden duplicate
    ''' when a free slot exists; the new slot's data are interpolated from its neighbouring
    ''' breakpoints, then ApplyMonotonicSort moves it into place and RefreshBreakpointVisibility
    ''' recomputes the hidden block. The dialog is initialised from the cell the user selected.
    ''' </summary>
    Public Sub EditCellValues(ByVal indice_applicazione As Integer, Optional ByVal between_bp As Boolean = False)
        Dim nome_descrittore As String
        Dim indice_riga As Integer
        Dim indice_oggetto As Integer
        Dim indice_bp1 As Integer
        Dim indice_bp2 As Integer

        ' The object index is not checked for 0 here, unlike in ShiftCellsAfterDelete.
        indice_oggetto = ApplicationState.Calibrations(indice_applicazione).indice_oggetto

        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetCurrentCellBPsIndexes(indice_bp1, indice_bp2)

        ' Same header-cell precondition as ShiftCellsAfterDelete: exactly one coordinate must be
        ' 0.
        If indice_bp1 <> 0 And indice_bp2 <> 0 Then
            Exit Sub
        ElseIf indice_bp1 = 0 And indice_bp2 = 0 Then
            Exit Sub
        End If

        Dim value As Double
        Dim valore_byte As Byte
        Dim valore_ulong As ULong
        Dim valore_bin As Integer
        Dim MaxCount As Integer
        Dim MinCount As Integer
        Dim StartColBasePointOff As Integer
        Dim StartRowBasePointOff As Integer
        Dim NextStepColBasePointOn As Integer
        Dim NextStepRowBasePointOn As Integer
        Dim StartColBasePointOn As Integer
        Dim StartRowBasePointOn As Integer
        Dim resultmodified As Boolean
        Dim ReferenceCalibration As Boolean
        Dim MODIFICATO As Boolean
        Dim MinEq As Double
        Dim MaxEq As Double
        Dim MinCalcolato As Double
        Dim MaxCalcolato As Double
        ' Captured before any write; they are the fallback anchors for interpolation and the bound
        ' for the hidden-slot copies further down.
        Dim primo_bp2 As Integer = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto)
        Dim primo_bp1 As Integer = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto)

        ' MaxCount bounds the first index and MinCount the second; positions 1..count are slots
        ' and position 0 holds the other axis's breakpoints.
        MaxCount = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count
        MinCount = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count
        ' The original coordinates are kept: they supply the value shown in the editor and the
        ' cell reselected at the end, while indice_bp1/indice_bp2 are redirected below.
        StartColBasePointOff = indice_bp1
        StartRowBasePointOff = indice_bp2

        ' The zero coordinate stays 0 and the other is forced to 1, so every write below targets
        ' slot 1 of the header axis. Example: cursor at (0, 4) → writes go to (0, 1). The second
        ' test cannot fire after the first, because indice_bp2 is then 1.
        If indice_bp1 = 0 Then
            indice_bp2 = 1
        End If
        If indice_bp2 = 0 Then
            indice_bp1 = 1
        End If

        ' GetDimensionKind picks the descriptor row (indice_riga) whose scaling, format, limits
        ' and name apply to this axis, using the redirected coordinates.
        indice_riga = CalibrationGridModule.GetDimensionKind(indice_applicazione, indice_oggetto, indice_bp1, indice_bp2)

        Dim CntCbp1 As Integer
        Dim CntCbp2 As Integer
        Dim insertnewbpatnewbpbeginning As Boolean
        Dim NextStepValueCount As Double
        Dim Increment As Double
        Dim count As Integer
        Dim _Result As Double
        Dim passo As Double
        Dim BP1_riferimento As Integer
        Dim BP2_riferimento As Integer
        Dim MinEdit As Double
        Dim MaxEdit As Double

        With ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto)
            ' MinEq/MaxEq start at the widest Double range and are replaced below by the range the
            ' raw type allows.
            MinEq = Double.MaxValue
            MaxEq = Double.MinValue
            Dim MinBin As ULong = 0
            Dim MaxBin As ULong = 0
            ' MinMaxIngCalcolato gives the range the raw type can represent under this scaling;
            ' the two ends are swapped when the scaling reverses them. Example: computed 100 to 0
            ' → MinEq 0, MaxEq 100.
            MinMaxIngCalcolato(.riga(indice_riga).Scaling, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, MinCalcolato, MaxCalcolato, MinBin, MaxBin)
            If MinCalcolato < MaxCalcolato Then
                MinEq = MinCalcolato
                MaxEq = MaxCalcolato
            Else
                MinEq = MaxCalcolato
                MaxEq = MinCalcolato
            End If
            MinEdit = .riga(indice_riga).MinEdit
            MaxEdit = .riga(indice_riga).MaxEdit
            ' The range is then narrowed to MinEdit..MaxEdit. Example: 0..100 with MinEdit 10 and
            ' MaxEdit 200 → 10..100. These bounds limit both the editor and the step check below.
            If MinEq < MinEdit Then MinEq = MinEdit
            If MaxEq > MaxEdit Then MaxEq = MaxEdit
            nome_descrittore = .riga(indice_riga).VarName
        End With

        Dim VarOBP As Integer
        Dim annullato As Boolean
        Dim messaggi() As String
        Dim annullato_passo As Boolean
        Dim MaxPasso As Double
        Dim messaggi_passo() As String

        ' Plain edit: one value, no step.
        If Not between_bp Then
            count = 1
            With ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto)
                ' One-byte variables go through EditBinaryValue and wider ones through
                ' EditCalibrationValue; each gets the selected cell converted by
                ' Scaling.BintoingDouble_X plus the MinEq..MaxEq bounds, and value is read back
                ' afterwards as the new breakpoint.
                If .BytesSingolaVar = 1 Then
                    valore_byte = CByte(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOff, StartRowBasePointOff))
                    value = .riga(indice_riga).Scaling.BintoingDouble_X(valore_byte, .BytesSingolaVar, .Signed)
                    CalibrationGridModule.EditBinaryValue(indice_applicazione, ApplicationState.CalibrationEditors(indice_applicazione), value, "", .DescrizioneOggetto(ApplicationState.LanguageIndex + 1), ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto), .riga(indice_riga).VarName, .riga(indice_riga).Format, .riga(indice_riga).Unita, .riga(indice_riga).Scaling, MinEq, MaxEq, .Signed, resultmodified, False, "")
                Else
                    valore_ulong = CULng(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOff, StartRowBasePointOff))
                    value = .riga(indice_riga).Scaling.BintoingDouble_X(valore_ulong, .BytesSingolaVar, .Signed)
                    CalibrationGridModule.EditCalibrationValue(indice_applicazione, ApplicationState.CalibrationEditors(indice_applicazione), value, "", .DescrizioneOggetto(ApplicationState.LanguageIndex + 1), ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto), .riga(indice_riga).VarName, .riga(indice_riga).Format, .riga(indice_riga).Unita, .riga(indice_riga).Scaling, MinEq, MaxEq, .Signed, resultmodified, False, "")
                End If
            End With
            ' A True resultmodified ends the edit with the grid unchanged.
            If resultmodified Then Exit Sub

            _Result = value
            count = 1
            passo = 0
        Else
            ' VarOBP is the number of slots in front of the first visible one, i.e. how many
            ' breakpoints can still be inserted. Example: first visible slot 4 → VarOBP 3.
            If indice_bp1 = 0 Then
                VarOBP = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) - 1
            Else
                VarOBP = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) - 1
            End If

            ' The count prompt (text id 17, digits only, default 1) shows the limit and repeats
            ' until count does not exceed VarOBP; cancelling exits. Val of an empty answer is 0,
            ' which passes the test and makes the insertion loop run zero times.
            Do
                messaggi = {" (1 : " & Trim(Str(VarOBP)) & ")"}
                count = CInt(Val(GeneralUtilities.ShowLocalizedInputBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, 17, messaggi, "1", "1234567890", annullato, False)))
                If annullato Then Exit Sub
            Loop While count > VarOBP

            ' The start value is edited with the same dialogs as a plain edit, plus an extra INP19
            ' text line.
            With ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto)
                If .BytesSingolaVar = 1 Then
                    valore_byte = CByte(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOff, StartRowBasePointOff))
                    value = .riga(indice_riga).Scaling.BintoingDouble_X(valore_byte, .BytesSingolaVar, .Signed)
                    CalibrationGridModule.EditBinaryValue(indice_applicazione, ApplicationState.CalibrationEditors(indice_applicazione), value, MenuTextHelper.GetMenuItemText("InputBox", "INP19", Nothing) & vbCrLf, .DescrizioneOggetto(ApplicationState.LanguageIndex + 1), ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto), .riga(indice_riga).VarName, .riga(indice_riga).Format, .riga(indice_riga).Unita, .riga(indice_riga).Scaling, MinEq, MaxEq, .Signed, resultmodified, False, "")
                Else
                    valore_ulong = CULng(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOff, StartRowBasePointOff))
                    value = .riga(indice_riga).Scaling.BintoingDouble_X(valore_ulong, .BytesSingolaVar, .Signed)
                    CalibrationGridModule.EditCalibrationValue(indice_applicazione, ApplicationState.CalibrationEditors(indice_applicazione), value, MenuTextHelper.GetMenuItemText("InputBox", "INP19", Nothing) & vbCrLf, .DescrizioneOggetto(ApplicationState.LanguageIndex + 1), ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto), .riga(indice_riga).VarName, .riga(indice_riga).Format, .riga(indice_riga).Unita, .riga(indice_riga).Scaling, MinEq, MaxEq, .Signed, resultmodified, False, "")
                End If
            End With
            If resultmodified Then Exit Sub
            _Result = value

            ' With several breakpoints a step is asked. MaxPasso is the step that puts the last
            ' value exactly on MaxEq. Example: start 20, MaxEq 50, count 4 → MaxPasso 10 → values
            ' 20,30,40,50.
            If count > 1 Then
                MaxPasso = (MaxEq - _Result) / (count - 1)
                Do
                    messaggi_passo = {" (max = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(MaxPasso, 3, ".") & ")"}
                    ' The step prompt (text id 18) accepts digits, "." and "-"; it repeats until
                    ' start + (count − 1)·passo lies within MinEq..MaxEq, so a negative step is
                    ' accepted while the last value stays above MinEq.
                    passo = Val(GeneralUtilities.ShowLocalizedInputBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, 18, messaggi_passo, "", "1234567890.-", annullato_passo, False))
                    If annullato_passo Then Exit Sub
                Loop While _Result + (count - 1) * passo < MinEq Or _Result + (count - 1) * passo > MaxEq
            End If
        End If

        ' Each pass inserts one value: write into slot 1, interpolate its data, then sort and
        ' refresh, so the next pass finds slot 1 again holding a hidden duplicate. That is why
        ' count is limited to VarOBP.
        For i = 1 To count
            With ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto)
                ' With count 1 passo is 0, so the single pass writes _Result.
                value = _Result + (i - 1) * passo

                Dim esitoarrotondamento As Boolean = False

                ' Ingtobin_X turns the scaled value back into the raw integer kept in the grid;
                ' the raw value, not the scaled one, drives the comparisons below.
                valore_bin = CInt(.riga(indice_riga).Scaling.Ingtobin_X(value, .BytesSingolaVar, .Signed, esitoarrotondamento))
                StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, indice_bp2) = valore_bin

                CalibrationGridModule.UpdateScaledCell(indice_applicazione, indice_bp1, indice_bp2, indice_oggetto, False)

                ' Row-0 header: search from slot 2 (slot 1 now holds the new value) for the last
                ' breakpoint below the new raw value. StartRowBasePointOn is that slot and
                ' NextStepRowBasePointOn the one after it, or the same slot at the end of the
                ' axis. Example: slot 1 = 30, others 10,20,40 → start 3 (20), next 4 (40).
                If indice_bp1 = 0 Then
                    insertnewbpatnewbpbeginning = False
                    For CntCbp1 = 2 To MinCount
                        If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, CntCbp1) < valore_bin Then
                            insertnewbpatnewbpbeginning = True
                            StartRowBasePointOn = CntCbp1
                            If CntCbp1 < MinCount Then
                                NextStepRowBasePointOn = CntCbp1 + 1
                            Else
                                NextStepRowBasePointOn = MinCount
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    ' No smaller breakpoint from slot 2 on: both anchors fall back to the first
                    ' visible slot, so the new slot copies that slot's data.
                    If Not insertnewbpatnewbpbeginning Then
                        NextStepRowBasePointOn = primo_bp1
                        StartRowBasePointOn = primo_bp1
                    End If
                Else
                    ' Column-0 header: same search down the first index, comparing column 0
                    ' against the new raw value.
                    insertnewbpatnewbpbeginning = False
                    For CntCbp1 = 2 To MaxCount
                        If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, indice_bp2) < valore_bin Then
                            insertnewbpatnewbpbeginning = True
                            StartColBasePointOn = CntCbp1
                            If CntCbp1 < MaxCount Then
                                NextStepColBasePointOn = CntCbp1 + 1
                            Else
                                NextStepColBasePointOn = MaxCount
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    If Not insertnewbpatnewbpbeginning Then
                        NextStepColBasePointOn = primo_bp2
                        StartColBasePointOn = primo_bp2
                    End If
                End If

                ' Linear weight: Increment = (new − start)/(next − start) on raw breakpoints.
                ' Example: start 20, next 40, new 30 → 0.5, so each data cell becomes start +
                ' (next − start)·0.5, rounded by CInt.
                If indice_bp1 = 0 Then
                    NextStepValueCount = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, NextStepRowBasePointOn) - StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, StartRowBasePointOn)
                    ' Equal anchors (gap within 0.001) give Increment 1, which selects the
                    ' midpoint branch; with identical anchors that is a copy of the anchor's data.
                    If Math.Abs(NextStepValueCount) > 0.001 Then
                        Increment = (StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, indice_bp2) - StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, StartRowBasePointOn)) / NextStepValueCount
                    Else
                        Increment = 1
                    End If

                    ' Fills the new slot's data across first index 1..MaxCount and passes each
                    ' cell to UpdateScaledCell.
                    For CntCbp1 = 1 To MaxCount
                        If Increment = 1 Then
                            StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, indice_bp2) = CInt((StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, StartRowBasePointOn) + StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, NextStepRowBasePointOn)) / 2)
                        Else
                            StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, indice_bp2) = CInt(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, StartRowBasePointOn) + (StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, NextStepRowBasePointOn) - StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, StartRowBasePointOn)) * Increment)
                        End If
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, CntCbp1, indice_bp2, indice_oggetto, False)
                    Next

                    ' When the new value is not above slot 2 (no insertion point was found),
                    ' hidden slots 1..primo_bp1 − 1 other than the new one become full copies of
                    ' it, header included, so after sorting they stay hidden duplicates of it and
                    ' the new breakpoint becomes the first visible one.
                    If Not insertnewbpatnewbpbeginning Then
                        For CntCbp2 = 1 To primo_bp1 - 1
                            If CntCbp2 <> indice_bp2 Then
                                For CntCbp1 = 0 To MaxCount
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, CntCbp2) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, indice_bp2)
                                Next
                            End If
                        Next
                    End If
                Else
                    ' Column-0 counterpart of the interpolation above, using column 0 for the
                    ' anchor breakpoints and writing across second index 1..MinCount.
                    NextStepValueCount = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, NextStepColBasePointOn, 0) - StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOn, 0)
                    If Math.Abs(NextStepValueCount) > 0.001 Then
                        Increment = (StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, indice_bp2) - StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOn, 0)) / NextStepValueCount
                    Else
                        Increment = 1
                    End If

                    For CntCbp1 = 1 To MinCount
                        If Increment = 1 Then
                            StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, CntCbp1) = CInt((StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOn, CntCbp1) + StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, NextStepColBasePointOn, CntCbp1)) / 2)
                        Else
                            StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, CntCbp1) = CInt(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOn, CntCbp1) + (StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, NextStepColBasePointOn, CntCbp1) - StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, StartColBasePointOn, CntCbp1)) * Increment)
                        End If
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, indice_bp1, CntCbp1, indice_oggetto, False)
                    Next

                    ' Column-0 counterpart of the hidden-slot copy: earlier first-index slots take
                    ' every second index 0..MinCount from the new slot.
                    If Not insertnewbpatnewbpbeginning Then
                        For CntCbp1 = 1 To primo_bp2 - 1
                            If CntCbp1 <> indice_bp1 Then
                                For CntCbp2 = 0 To MinCount
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, CntCbp1, CntCbp2) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, indice_bp1, CntCbp2)
                                Next
                            End If
                        Next
                    End If
                End If
            End With
            ' Sorting and refreshing inside the loop return slot 1 to the hidden block before the
            ' next value is written.
            ApplyMonotonicSort(indice_applicazione, indice_oggetto, True, False)
            RefreshBreakpointVisibility(indice_applicazione, indice_oggetto, True, False)
        Next

        ' Recolour once after all insertions; MODIFICATO is handled as in ShiftCellsAfterDelete.
        ReferenceCalibration = CalibrationGridModule.IsVectorFlagSet(indice_applicazione)

        CalibrationGridModule.ColorizeComparison(indice_applicazione, ReferenceCalibration, MODIFICATO, False)
        If MODIFICATO Then
            ApplicationState.Calibrations(indice_applicazione).MEMO_indice_oggetto_modificato = indice_oggetto
        End If

        ' Reselect near the originally selected cell, using the saved coordinates rather than the
        ' redirected ones.
        BP1_riferimento = StartColBasePointOff
        BP2_riferimento = StartRowBasePointOff

        Dim limite As Integer
        Dim j As Integer

        ' Row-0 header: walk visible second-index slots up to the original position. The bound
        ' here is Bp1Count − 1, so the loop itself never selects the last slot.
        If BP1_riferimento = 0 Then
            BP2_riferimento = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto)
            limite = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count - 1

            If CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) > 0 Then
                For j = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) To limite
                    If j <= StartRowBasePointOff And ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp1IsVisible(j) Then
                        BP2_riferimento = j
                    Else
                        Exit For
                    End If
                Next
            End If
        Else
            ' Column-0 header: same walk on the first index, bounded by Bp2Count − 1.
            BP1_riferimento = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto)
            limite = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count - 1

            If CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) > 0 Then
                For j = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) To limite
                    If j <= StartColBasePointOff And ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp2IsVisible(j) Then
                        BP1_riferimento = j
                    Else
                        Exit For
                    End If
                Next
            End If
        End If

        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.AzzeraColoreBpSelezionato(indice_oggetto)
        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1_riferimento, BP2_riferimento)

        UpdateToolbarForSelection(indice_applicazione, indice_oggetto)
    End Sub

    ''' <summary>
    ''' Makes every slot before a given first-visible position a copy of it, so the leading hidden
    ''' slots mirror the first visible breakpoint. Only the grid arrays change; no cell update or
    ''' sort follows.
    ''' </summary>
    Public Sub RemoveSelectedRowColumn(ByVal indice_applicazione As Integer, ByVal righe As Integer, ByVal colonne As Integer)
        Dim indice_oggetto As Integer
        Dim riga As Integer, col As Integer
        Dim count_bp1 As Integer, count_bp2 As Integer

        ' Both righe and colonne positive means a data cell, which is ignored.
        If righe > 0 And colonne > 0 Then Exit Sub
        indice_oggetto = ApplicationState.Calibrations(indice_applicazione).indice_oggetto

        ' Objects flagged BpVirtuali are left unchanged.
        If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).BpVirtuali Then Exit Sub

        ' count_bp2/count_bp1 hold first-visible indexes, not counts; the copy runs only when the
        ' passed position equals the first visible one on its axis.
        count_bp2 = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto)
        count_bp1 = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto)

        ' colonne 0: first-index slot righe is copied into slots 1..righe − 1 over second index
        ' 0..Bp1Count, breakpoint included.
        If colonne = 0 Then
            If righe = count_bp2 Then
                For riga = 1 To righe - 1
                    For col = 0 To ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count
                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, col) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, righe, col)
                    Next
                Next
            End If
        Else
            ' Otherwise the same on the second index: slot colonne is copied into 1..colonne − 1
            ' over first index 0..Bp2Count.
            If colonne = count_bp1 Then
                For col = 1 To colonne - 1
                    For riga = 0 To ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count
                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, col) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, colonne)
                    Next
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Treats leading slots whose breakpoint repeats slot 1's as hidden, copies the first visible
    ''' slot's data into them and stores Primo_Bp1_Visibile/Primo_Bp2_Visibile. Returns True when
    ''' any data cell was rewritten or, in view mode, when a first-visible index moved. View mode is
    ''' DeclareToBlockingModeView True with LoadingFromRemoteModeView False; only then are toolbar,
    ''' Grid_Filter and cells touched. With CalibrationStepSize 0 hidden slots are hidden in
    ''' Grid_Filter, otherwise drawn LightGray.
    ''' </summary>
    Public Function RefreshBreakpointVisibility(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer, Optional ByVal DeclareToBlockingModeView As Boolean = True, Optional ByVal LoadingFromRemoteModeView As Boolean = False) As Boolean
        Dim tmp_count_bp1 As Integer, tmp_count_bp2 As Integer
        Dim ValoreInteroVarInifoCbp1 As Integer
        Dim ValoreInteroVarFinalCbp1 As Integer
        Dim ValoreInteroVarInifoRbp1 As Integer
        Dim ValoreInteroVarFinalRbp1 As Integer
        Dim ValoreInteroVarInifoCbp2 As Integer
        Dim ValoreInteroVarFinalCbp2 As Integer
        Dim ValoreInteroVarInifo As Integer
        Dim ValoreInteroVarFinal As Integer
        Dim ValoreInteroVarInifo_X As Integer
        Dim ValoreInteroVarFinal_X As Integer
        Dim riga As Integer, col As Integer, colonne As Integer
        Dim valore_riferimento As Integer
        Dim riga_corrente As Integer, colonna_corrente As Integer
        Dim BpInit1 As Integer, BpInit2 As Integer

        RefreshBreakpointVisibility = False

        ' In view mode the first visible indexes are remembered so the end of the method can tell
        ' whether they moved. BPModificabileNelVettoreCorrente False stops here, before any data
        ' change.
        If DeclareToBlockingModeView Then
            If Not LoadingFromRemoteModeView Then
                riga_corrente = CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto)
                colonna_corrente = CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto)

                If Not ApplicationState.Calibrations(indice_applicazione).BPModificabileNelVettoreCorrente Then Exit Function

                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                ' insert_delete_bp is reset and set again below only for objects with
                ' CalibrationStepSize 0 that pass the type checks.
                ApplicationState.Calibrations(indice_applicazione).insert_delete_bp = False
            End If
        End If

        ' No object selected: nothing to scan.
        If indice_oggetto = 0 Then
            Exit Function
        End If

        With ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto)
            ' Only tipondim 1 and 2 are scanned; the listed tipo values are left with their
            ' current visibility.
            Select Case .tipondim
                Case 1, 2
                Case Else
                    Exit Function
            End Select

            Select Case .tipo
                Case 60, 61, 72, 73, 74, 75
                    Exit Function
            End Select

            Select Case .tipondim
                Case 1
                    ' For tipondim 1 a tipo of 2 with Equispaziato set ends the method before any
                    ' slot is examined.
                    If .tipo = 2 Then
                        If .Equispaziato Then Exit Function
                    End If

                    If CalibrationGridModule.CalibrationStepSize = 0 Then
                        If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                            ApplicationState.Calibrations(indice_applicazione).insert_delete_bp = True
                        End If
                    End If

                    ' Slot 1 starts visible (or black); the scan below hides it if slot 2 repeats
                    ' it.
                    If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                        If CalibrationGridModule.CalibrationStepSize = 0 Then
                            ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1Visible(1, True)
                        Else
                            ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1ForeColor(1, Color.Black)
                        End If
                    End If

                    ' The offsets from AreeDiMemoriaPerXYZ are not used by the scan that follows.
                    ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto), ValoreInteroVarInifoCbp1, ValoreInteroVarInifoRbp1, ValoreInteroVarInifoCbp2, ValoreInteroVarFinalCbp1, ValoreInteroVarFinalRbp1, ValoreInteroVarFinalCbp2, ValoreInteroVarInifo_X, ValoreInteroVarFinal_X)

                    ' Breakpoints are in row 0 at second index 1..Bp1Count; Primo_Bp1_Visibile
                    ' restarts at 1 and is raised by the scan.
                    tmp_count_bp2 = .Bp1Count
                    .Primo_Bp1_Visibile = 1

                    '****** CONTROLLO DI VETTORI GIA SPOSTATI *******'
                    valore_riferimento = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, 1)
                    ' Every slot whose breakpoint equals slot 1's makes the previous slot hidden
                    ' and becomes the current first visible one; on a sorted axis these duplicates
                    ' form one block at the front. Example: 10,10,10,20 → slots 1 and 2 hidden,
                    ' Primo_Bp1_Visibile 3, slot 4 visible.
                    For col = 2 To tmp_count_bp2
                        If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, col) = valore_riferimento Then
                            If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                                If CalibrationGridModule.CalibrationStepSize = 0 Then
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1Visible(col - 1, False)
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1Visible(col, True)
                                    .Primo_Bp1_Visibile = col
                                Else
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1ForeColor(col - 1, Color.LightGray)
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1ForeColor(col, Color.Black)
                                End If
                            End If

                            ' Set outside the view branch as well, so the no-view path used while
                            ' loading records the first visible slot too.
                            .Primo_Bp1_Visibile = col
                            ' Each earlier slot gets this slot's data value from row 1; any
                            ' difference makes the result True. UpdateScaledCell is called only in
                            ' view mode.
                            For predecessor = 1 To col - 1
                                For altra_riga = 1 To 1
                                    If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, altra_riga, predecessor) <> StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, altra_riga, col) Then
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, altra_riga, predecessor) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, altra_riga, col)
                                        RefreshBreakpointVisibility = True
                                        If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                                            CalibrationGridModule.UpdateScaledCell(indice_applicazione, altra_riga, predecessor, indice_oggetto, False)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                                If CalibrationGridModule.CalibrationStepSize = 0 Then
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1Visible(col, True)
                                Else
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1ForeColor(col, Color.Black)
                                End If
                            End If
                        End If
                    Next

                    ' The breakpoint cell of the first visible slot is updated; tipo 7 updates
                    ' every breakpoint cell of the row.
                    If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, 0, .Primo_Bp1_Visibile, indice_oggetto, True)

                        If .tipo = 7 Then
                            For col = 1 To tmp_count_bp2
                                CalibrationGridModule.UpdateScaledCell(indice_applicazione, 0, col, indice_oggetto, True)
                            Next
                        End If
                    End If

                ' Two-dimensional objects scan both axes, first-index slots (column 0) first, then
                ' second-index slots (row 0).
                Case 2
                    If .tipo = 3 Then
                        If .Equispaziato Then Exit Function
                    End If

                    ' As for tipondim 1, step size 0 re-enables insert_delete_bp in view mode.
                    If CalibrationGridModule.CalibrationStepSize = 0 Then
                        If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                            ApplicationState.Calibrations(indice_applicazione).insert_delete_bp = True
                        End If
                    End If

                    ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto), ValoreInteroVarInifoCbp1, ValoreInteroVarInifoRbp1, ValoreInteroVarInifoCbp2, ValoreInteroVarFinalCbp1, ValoreInteroVarFinalRbp1, ValoreInteroVarFinalCbp2, ValoreInteroVarInifo, ValoreInteroVarFinal)

                    ' tmp_count_bp2 holds Bp1Count (second-index length) and tmp_count_bp1 holds
                    ' Bp2Count (first-index length).
                    tmp_count_bp2 = .Bp1Count
                    tmp_count_bp1 = .Bp2Count

                    '****** CONTROLLO DI VETTORI GIA SPOSTATI *******'
                    valore_riferimento = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, 0)

                    ' Visibility is first collected in Bp2Visible/Bp1Visible, indexed by slot, and
                    ' applied to Grid_Filter afterwards only where it differs. Slot 1 and the last
                    ' slot start visible; the scan decides the rest.
                    Dim Bp2Visible(tmp_count_bp1 + 1) As Boolean
                    Dim Bp1Visible() As Boolean

                    Bp2Visible(tmp_count_bp1) = True
                    Bp2Visible(1) = True

                    ' In view mode all forecolors are reset to Black first, so greyed slots from
                    ' an earlier state do not persist.
                    If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                        For col = 1 To tmp_count_bp2
                            ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1ForeColor(col, Color.Black)
                        Next
                        For col = 1 To tmp_count_bp1
                            ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetAllBp1CellOfBp2ForeColor(col, Color.Black)
                        Next
                    End If

                    .Primo_Bp2_Visibile = 1

                    ' First-index scan on column 0: a duplicate of slot 1's breakpoint hides the
                    ' previous slot and copies this slot's data across second index 1..Bp1Count
                    ' into every earlier slot.
                    For riga = 2 To tmp_count_bp1
                        If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, 0) = valore_riferimento Then
                            Bp2Visible(riga - 1) = False
                            Bp2Visible(riga) = True

                            .Primo_Bp2_Visibile = riga
                            For colonne = 1 To riga - 1
                                For col = 1 To tmp_count_bp2
                                    If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, colonne, col) <> StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, col) Then
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, colonne, col) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, col)
                                        RefreshBreakpointVisibility = True
                                        If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                                            CalibrationGridModule.UpdateScaledCell(indice_applicazione, colonne, col, indice_oggetto, False)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            Bp2Visible(riga) = True
                        End If
                    Next

                    ' Apply the collected first-index visibility: hide/show with step size 0,
                    ' otherwise LightGray/Black on the whole slot.
                    If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, .Primo_Bp2_Visibile, 0, indice_oggetto, True)
                        For col = 1 To tmp_count_bp1
                            If ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp2IsVisible(col) <> Bp2Visible(col) Then
                                If CalibrationGridModule.CalibrationStepSize = 0 Then
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp2Visible(col, Bp2Visible(col))
                                Else
                                    If Bp2Visible(col) Then
                                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetAllBp1CellOfBp2ForeColor(col, Color.Black)
                                    Else
                                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetAllBp1CellOfBp2ForeColor(col, Color.LightGray)
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' Second-index scan on row 0, run after the first-index copies, so hidden
                    ' cells on both axes end up mirroring the first visible data.
                    valore_riferimento = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, 1)

                    ReDim Bp1Visible(tmp_count_bp2 + 1)

                    Bp1Visible(tmp_count_bp2) = True
                    Bp1Visible(1) = True
                    .Primo_Bp1_Visibile = 1

                    ' A duplicate here copies whole data columns (first index 1..Bp2Count) into
                    ' every earlier second-index slot.
                    For col = 2 To tmp_count_bp2
                        If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, col) = valore_riferimento Then
                            Bp1Visible(col - 1) = False
                            Bp1Visible(col) = True
                            .Primo_Bp1_Visibile = col
                            For colonne = 1 To col - 1
                                For riga = 1 To tmp_count_bp1
                                    If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, colonne) <> StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, col) Then
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, colonne) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, riga, col)
                                        RefreshBreakpointVisibility = True
                                        If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                                            CalibrationGridModule.UpdateScaledCell(indice_applicazione, riga, colonne, indice_oggetto, False)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            Bp1Visible(col) = True
                        End If
                    Next

                    ' Apply the second-index visibility the same way as for the first index.
                    If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
                        CalibrationGridModule.UpdateScaledCell(indice_applicazione, 0, .Primo_Bp1_Visibile, indice_oggetto, True)

                        For col = 1 To tmp_count_bp2
                            If ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp1IsVisible(col) <> Bp1Visible(col) Then
                                If CalibrationGridModule.CalibrationStepSize = 0 Then
                                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetBp1Visible(col, Bp1Visible(col))
                                Else
                                    If Bp1Visible(col) Then
                                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetAllBp2CellOfBp1ForeColor(col, Color.Black)
                                    Else
                                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetAllBp2CellOfBp1ForeColor(col, Color.LightGray)
                                    End If
                                End If
                            End If
                        Next

                        ' tipo 8 updates every breakpoint cell on both axes.
                        If .tipo = 8 Then
                            For riga = 1 To tmp_count_bp1
                                CalibrationGridModule.UpdateScaledCell(indice_applicazione, riga, 0, indice_oggetto, True)
                            Next
                            For col = 1 To tmp_count_bp2
                                CalibrationGridModule.UpdateScaledCell(indice_applicazione, 0, col, indice_oggetto, True)
                            Next
                        End If
                    End If
            End Select
        End With

        ' With hiding (step size 0), a current cell left inside the hidden block is moved to the
        ' first visible slot on each affected axis. Example: current (1, 5) with first visible (3,
        ' 2) → (3, 5).
        If DeclareToBlockingModeView And Not LoadingFromRemoteModeView Then
            If CalibrationGridModule.CalibrationStepSize = 0 Then
                ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetCurrentCellBPsIndexes(BpInit1, BpInit2)

                If BpInit1 < CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) And BpInit2 < CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) Then
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto), CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto))
                ElseIf BpInit1 < CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) Then
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto), BpInit2)
                ElseIf BpInit2 < CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) Then
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BpInit1, CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto))
                End If

                ' A moved first-visible index also makes the result True, so callers know the
                ' layout changed even without data rewrites.
                If riga_corrente <> CalibrationGridModule.GetFirstVisibleBp2Index(indice_applicazione, indice_oggetto) Then RefreshBreakpointVisibility = True
                If colonna_corrente <> CalibrationGridModule.GetFirstVisibleBp1Index(indice_applicazione, indice_oggetto) Then RefreshBreakpointVisibility = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks every object of the calibration: sorts breakpoints, repairs hidden-slot data and
    ''' tests monotonicity, then reports object names in message boxes. With LoadingFromModeView
    ''' problems are only listed and flagged; otherwise fixes are written through SyncDefaultVector
    ''' and the object's session is restarted.
    ''' </summary>
    Public Sub ReorderObjectsAndReport(ByVal indice_applicazione As Integer, ByVal LoadingFromModeView As Boolean, ByVal DeclareMessagesToBlockingModeView As Boolean)
        Dim InGetM As Boolean

        ' BPModificabileNelVettoreCorrente is forced True so ApplyMonotonicSort and
        ' CheckMonotonicity process every object type; the previous value is restored from InGetM
        ' at the end.
        InGetM = ApplicationState.Calibrations(indice_applicazione).BPModificabileNelVettoreCorrente
        ApplicationState.Calibrations(indice_applicazione).BPModificabileNelVettoreCorrente = True

        ' Five name lists: pending sort, pending hidden-slot reassignment, sorted and written,
        ' reassigned and written, and failing the monotonicity check.
        Dim DaRiordinareList As List(Of String)
        DaRiordinareList = New List(Of String)
        Dim DaRiassegnareInBpNascostiList As List(Of String)
        DaRiassegnareInBpNascostiList = New List(Of String)
        Dim DaRiordinaEdEseguitoList As List(Of String)
        DaRiordinaEdEseguitoList = New List(Of String)
        Dim RiassegnatiInBpNascostiList As List(Of String)
        RiassegnatiInBpNascostiList = New List(Of String)
        Dim NonRaggiungibiliList As List(Of String)
        NonRaggiungibiliList = New List(Of String)

        Dim inizio_oggetto As Integer, fine_oggetto As Integer
        Dim inizio_bp1 As Integer, fine_bp1 As Integer
        Dim inizio_dati As Integer, fine_dati As Integer
        Dim inizio_bp2 As Integer, fine_bp2 As Integer

        Dim TotOggetti As Integer

        TotOggetti = ApplicationState.Calibrations(indice_applicazione).num_oggetti
        ' Objects are numbered 1..num_oggetti.
        For ObjIndex = 1 To TotOggetti

            ' Flags are cleared per object so results from an earlier run do not linger.
            ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DaRiordinare = False
            ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DaRiassegnareInBpNascosti = False

            Dim esito_Result_Bp1 As Boolean
            Dim esito_Result_Bp2 As Boolean
            Dim result As Boolean

            ' ReadBytesIntoGridAlt reloads the object from raw bytes and returns True when the
            ' sort had to move a cell.
            If ReadBytesIntoGridAlt(indice_applicazione, ObjIndex, LoadingFromModeView, inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2) Then
                Dim DaRiordinareStr As String = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
                ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DaRiordinare = True
                ' While loading, the object is only listed; otherwise the table is marked modified
                ' and the sorted grid is written back.
                If LoadingFromModeView Then
                    DaRiordinareList.Add(DaRiordinareStr)
                Else
                    ApplicationState.SetTableModified(indice_applicazione, True)
                    ' On success the grid selection is saved, the calibration session for this
                    ' object restarted and Apply_SettaggioBP applied; the flag is then cleared and
                    ' the name moves to the done list.
                    If SyncDefaultVector(indice_applicazione, ObjIndex, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2) Then
                        CalibrationCommands.SaveGridSelection(indice_applicazione)
                        CalibrationGridModule.StartCalibrationSession(My.Forms.MainForm, indice_applicazione, ObjIndex, True)
                        CalibrationCommands.Apply_SettaggioBP(indice_applicazione, ObjIndex, True, True)
                        ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DaRiordinare = False
                        DaRiordinaEdEseguitoList.Add(DaRiordinareStr)
                    Else
                        DaRiordinareList.Add(DaRiordinareStr)
                    End If
                End If
            End If

            ' Defaults are True because ReadBytesIntoGrid calls CheckMonotonicity only for the
            ' types and sizes it loads; other objects are not listed as failing.
            esito_Result_Bp1 = True
            esito_Result_Bp2 = True
            ' ReadBytesIntoGrid reloads the raw bytes (including anything just written) and
            ' returns RefreshBreakpointVisibility's no-view result, True when hidden slots had to
            ' take the first visible slot's data.
            result = ReadBytesIntoGrid(indice_applicazione, ObjIndex, LoadingFromModeView, inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2, esito_Result_Bp1, esito_Result_Bp2)

            If result Then
                Dim RiassegnareInBpNascostiStr As String = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
                ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DaRiassegnareInBpNascosti = True
                If LoadingFromModeView Then
                    DaRiassegnareInBpNascostiList.Add(RiassegnareInBpNascostiStr)
                Else
                    ApplicationState.SetTableModified(indice_applicazione, True)
                    If SyncDefaultVector(indice_applicazione, ObjIndex, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2) Then
                        CalibrationCommands.SaveGridSelection(indice_applicazione)
                        CalibrationGridModule.StartCalibrationSession(My.Forms.MainForm, indice_applicazione, ObjIndex, True)
                        CalibrationCommands.Apply_SettaggioBP(indice_applicazione, ObjIndex, True, True)
                        ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DaRiassegnareInBpNascosti = False
                        RiassegnatiInBpNascostiList.Add(RiassegnareInBpNascostiStr)
                    Else
                        DaRiassegnareInBpNascostiList.Add(RiassegnareInBpNascostiStr)
                    End If
                End If
            End If

            ' An object failing on either axis is listed in NonRaggiungibiliList; nothing is
            ' changed for it.
            If Not esito_Result_Bp1 Or Not esito_Result_Bp2 Then
                Dim NonRaggiungibiliStr As String = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
                NonRaggiungibiliList.Add(NonRaggiungibiliStr)
            End If
        Next

        ' Each non-empty list is shown as one message with a name per line; the message ids select
        ' the texts from the resource data.
        If DeclareMessagesToBlockingModeView Then
            If DaRiordinaEdEseguitoList.Count > 0 Then
                Dim messaggi() As String = {String.Join(vbCrLf, DaRiordinaEdEseguitoList.ToArray())}
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 47, messaggi)
            End If
            If DaRiordinareList.Count > 0 Then
                Dim messaggi() As String = {String.Join(vbCrLf, DaRiordinareList.ToArray())}
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 49, messaggi)
            End If
            If RiassegnatiInBpNascostiList.Count > 0 Then
                Dim messaggi() As String = {String.Join(vbCrLf, RiassegnatiInBpNascostiList.ToArray())}
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 48, messaggi)
            End If
            If DaRiassegnareInBpNascostiList.Count > 0 Then
                Dim messaggi() As String = {String.Join(vbCrLf, DaRiassegnareInBpNascostiList.ToArray())}
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 50, messaggi)
            End If
            If NonRaggiungibiliList.Count > 0 Then
                Dim messaggi() As String = {String.Join(vbCrLf, NonRaggiungibiliList.ToArray())}
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 53, messaggi)
            End If

            ' Pending fixes found while loading trigger a Yes/No question (message 51) filled with
            ' device key, descriptor name, descriptor size, calibration name and table size.
            If (DaRiordinareList.Count > 0 Or DaRiassegnareInBpNascostiList.Count > 0) And LoadingFromModeView Then
                Dim messages4() As String

                messages4 = {ApplicationState.Calibrations(indice_applicazione).Device_selezionato_DeviceKey, ApplicationState.Calibrations(indice_applicazione).descriptorName, CStr(ApplicationState.Calibrations(indice_applicazione).BasicCalibrationInfo.num_bytes_descrittore), ApplicationState.Calibrations(indice_applicazione).NomeInCalibrazione, CStr(ApplicationState.Calibrations(indice_applicazione).BasicCalibrationInfo.num_bytes_tabella)}
                Select Case GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 51, messages4)
                    Case MsgBoxResult.Yes
                        ' Yes: a further notice (message 52) appears only when
                        ' ReferenceCalibrationType is False.
                        If Not ApplicationState.Calibrations(indice_applicazione).ReferenceCalibrationType Then
                            GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 52, Nothing)
                        End If

                    ' No: the calibration view is reset and four lists cleared, which hides
                    ' FixArrays below; NonRaggiungibiliList is kept.
                    Case MsgBoxResult.No
                        CalibrationManager.ResetCalibrationView(indice_applicazione)
                        DaRiordinareList.Clear()
                        DaRiassegnareInBpNascostiList.Clear()
                        DaRiordinaEdEseguitoList.Clear()
                        RiassegnatiInBpNascostiList.Clear()
                End Select
            End If
        End If

        ' FixArrays stays visible while fixes remain pending.
        ApplicationState.CalibrationEditors(indice_applicazione).FixArrays.Visible = DaRiordinareList.Count > 0 Or DaRiassegnareInBpNascostiList.Count > 0

        ' While loading, the device tree is refreshed only when something is pending.
        If DaRiordinareList.Count > 0 Or DaRiassegnareInBpNascostiList.Count > 0 Then
            If LoadingFromModeView Then
                If ApplicationState.CalibrationEditors(indice_applicazione).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then CalibrationTreeBuilder.UpdateNodeValues(indice_applicazione, ApplicationState.CalibrationEditors(indice_applicazione).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
                ComparisonModule.RefreshDeviceTree(indice_applicazione)
                ApplicationState.CalibrationEditors(indice_applicazione).ElencoGruppiEOggettiTreeDEV.Refresh()
            End If
        End If

        ' After writing, the tree, comparison state and menus are always refreshed.
        If Not LoadingFromModeView Then
            If ApplicationState.CalibrationEditors(indice_applicazione).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then CalibrationTreeBuilder.UpdateNodeValues(indice_applicazione, ApplicationState.CalibrationEditors(indice_applicazione).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
            ComparisonModule.RefreshDeviceTree(indice_applicazione)
            ApplicationState.CalibrationEditors(indice_applicazione).ElencoGruppiEOggettiTreeDEV.Refresh()
            ComparisonModule.RefreshCalibrationMenus(True)
        End If

        ' Restores the saved flag so the current grid keeps its own setting.
        ApplicationState.Calibrations(indice_applicazione).BPModificabileNelVettoreCorrente = InGetM
    End Sub

    ''' <summary>
    ''' Loads one object's breakpoints and data from raw bytes into Vettore_visualizzato and
    ''' Vettore_default, applies the hidden-slot rules without touching the view and checks
    ''' monotonicity into Result_Bp1/Result_Bp2. Returns RefreshBreakpointVisibility's result, or
    ''' False for skipped types and small ranges; the ByRef offsets come back from
    ''' AreeDiMemoriaPerXYZ for SyncDefaultVector.
    ''' </summary>
    Public Function ReadBytesIntoGrid(ByVal indice_applicazione As Integer, ByVal ObjIndex As Integer, ByVal LoadingFromModeView As Boolean, ByRef inizio_oggetto As Integer, ByRef fine_oggetto As Integer, ByRef inizio_bp1 As Integer, ByRef fine_bp1 As Integer, ByRef inizio_dati As Integer, ByRef fine_dati As Integer, ByRef inizio_bp2 As Integer, ByRef fine_bp2 As Integer, ByRef Result_Bp1 As Boolean, ByRef Result_Bp2 As Boolean) As Boolean
        Dim indirizzo As Integer
        Dim valore As UInteger
        Dim contatore As Integer

        ReadBytesIntoGrid = False

        ' The listed tipo values are skipped for each tipondim.
        Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipondim
            Case 1
                Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipo
                    Case 62, 64, 67, 72, 74
                    Case Else
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)
                        ' A bp1 range wider than one byte is required; the slot count is its byte
                        ' length over BytesSingolaVar. Example: offsets 100..107 with 2-byte
                        ' variables → 8 / 2 = 4 slots.
                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(2, CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            ' bufter holds up to four bytes per read; ReadRawBytes reads at
                            ' byte_inizio.QByte plus the relative offset, and a failed read leaves
                            ' that slot as it was.
                            Dim bufter(3) As Byte
                            contatore = 0

                            ' Breakpoints go to row 0 and data to row 1 at positions 1..n; writing
                            ' Vettore_default too makes it the baseline SyncDefaultVector compares
                            ' against.
                            For indirizzo = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                contatore += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + indirizzo) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, contatore) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, contatore) = CInt(valore)
                                End If
                            Next

                            contatore = 0
                            For indirizzo = inizio_dati To fine_dati Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                contatore += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + indirizzo) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, contatore) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 1, contatore) = CInt(valore)
                                End If
                            Next

                            ' DeclareToBlockingModeView False runs the hidden-slot copy with no UI
                            ' work and without the BPModificabileNelVettoreCorrente check.
                            ReadBytesIntoGrid = RefreshBreakpointVisibility(indice_applicazione, ObjIndex, False, LoadingFromModeView)

                            CheckMonotonicity(indice_applicazione, ObjIndex, Result_Bp1, Result_Bp2)
                        End If
                End Select
            Case 2
                Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipo
                    Case 63, 65, 68, 73, 75
                    Case Else
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)
                        If fine_bp1 - inizio_bp1 > 0 Then
                            ' The first dimension is sized from the bp2 range and the second from
                            ' the bp1 range.
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(CInt((fine_bp2 - inizio_bp2 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            Dim TotRowGrid As Integer
                            Dim TotColsGrid As Integer
                            contatore = 0

                            ' bp1 breakpoints fill row 0 along the second index.
                            For indirizzo = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                contatore += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + indirizzo) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, contatore) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, contatore) = CInt(valore)
                                End If
                            Next

                            contatore = 0
                            ' bp2 breakpoints fill column 0 along the first index.
                            For indirizzo = inizio_bp2 To fine_bp2 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                contatore += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + indirizzo) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, contatore, 0) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, contatore, 0) = CInt(valore)
                                End If
                            Next

                            ' Data are stored with the second index varying fastest. Example: 3
                            ' bp1 and 2 bp2 slots of 2 bytes → offsets +0, +2, +4 fill (1,1),
                            ' (1,2), (1,3) and +6 starts (2,1). The address advances even after a
                            ' failed read, so later cells keep their positions.
                            TotRowGrid = CInt((1 + fine_bp1 - inizio_bp1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                            TotColsGrid = CInt((1 + fine_bp2 - inizio_bp2) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                            indirizzo = inizio_dati
                            For i = 1 To TotColsGrid
                                For j = 1 To TotRowGrid
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + indirizzo) Then
                                        valore = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, j) = CInt(valore)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, i, j) = CInt(valore)
                                    End If
                                    indirizzo += ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                Next
                            Next

                            ReadBytesIntoGrid = RefreshBreakpointVisibility(indice_applicazione, ObjIndex, False, LoadingFromModeView)

                            CheckMonotonicity(indice_applicazione, ObjIndex, Result_Bp1, Result_Bp2)
                        End If
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Loads an object like ReadBytesIntoGrid but returns ApplyMonotonicSort's result, True when
    ''' the loaded breakpoints had to be reordered. The sort runs with no cell updates (first flag
    ''' False).
    ''' </summary>
    Public Function ReadBytesIntoGridAlt(ByVal indice_applicazione As Integer, ByVal ObjIndex As Integer, ByVal LoadingFromModeView As Boolean, ByRef inizio_oggetto As Integer, ByRef fine_oggetto As Integer, ByRef inizio_bp1 As Integer, ByRef fine_bp1 As Integer, ByRef inizio_dati As Integer, ByRef fine_dati As Integer, ByRef inizio_bp2 As Integer, ByRef fine_bp2 As Integer) As Boolean
        Dim riga As Integer
        Dim r As Integer
        Dim UINT_Value As UInt32

        ReadBytesIntoGridAlt = False
        Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipondim
            Case 1
                Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipo
                    Case 62, 64, 67, 72, 74

                    ' tipo 60 and 61 read only the bp1 range, into row 1, the row
                    ' SortSingleRowVector sorts.
                    Case 60, 61
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)

                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(2, CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            r = 0

                            For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                r += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, r) = CInt(UINT_Value)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 1, r) = CInt(UINT_Value)
                                End If
                            Next

                            ReadBytesIntoGridAlt = ApplyMonotonicSort(indice_applicazione, ObjIndex, False, LoadingFromModeView)
                        End If
                    ' Other one-dimensional types: breakpoints to row 0, data to row 1, then
                    ' sorted as pairs.
                    Case Else
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)

                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(2, CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            r = 0

                            For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                r += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, r) = CInt(UINT_Value)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, r) = CInt(UINT_Value)
                                End If
                            Next

                            r = 0
                            For riga = inizio_dati To fine_dati Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                r += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, r) = CInt(UINT_Value)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 1, r) = CInt(UINT_Value)
                                End If
                            Next

                            ReadBytesIntoGridAlt = ApplyMonotonicSort(indice_applicazione, ObjIndex, False, LoadingFromModeView)
                        End If
                End Select

            ' Two-dimensional objects are loaded as in ReadBytesIntoGrid and sorted on both axes.
            Case 2
                Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipo
                    Case 63, 65, 68, 73, 75
                    Case Else
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)
                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(CInt((fine_bp2 - inizio_bp2 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            Dim TotRowGrid As Integer
                            Dim TotColsGrid As Integer
                            r = 0
                            For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                r += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, r) = CInt(UINT_Value)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, r) = CInt(UINT_Value)
                                End If
                            Next

                            r = 0
                            For riga = inizio_bp2 To fine_bp2 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                r += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, r, 0) = CInt(UINT_Value)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, r, 0) = CInt(UINT_Value)
                                End If
                            Next

                            TotRowGrid = CInt((1 + fine_bp1 - inizio_bp1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                            TotColsGrid = CInt((1 + fine_bp2 - inizio_bp2) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                            riga = inizio_dati
                            For i = 1 To TotColsGrid
                                For j = 1 To TotRowGrid
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                        UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, j) = CInt(UINT_Value)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, i, j) = CInt(UINT_Value)
                                    End If
                                    riga += ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                Next
                            Next

                            ReadBytesIntoGridAlt = ApplyMonotonicSort(indice_applicazione, ObjIndex, False, LoadingFromModeView)
                        End If
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Reports per-axis monotonicity for one object. Raw bytes are loaded here only when
    ''' LoadingFromModeView, then CheckMonotonicity runs, which loads them again itself for the
    ''' types it handles. Its result is passed on only for an axis whose monotonicity setting is 2;
    ''' any other setting, skipped types and small ranges report True.
    ''' </summary>
    Public Sub ComputeMonotonicityFlags(ByVal indice_applicazione As Integer, ByVal ObjIndex As Integer, ByVal LoadingFromModeView As Boolean, ByRef Result_Bp1 As Boolean, ByRef Result_Bp2 As Boolean)
        Result_Bp1 = True
        Result_Bp2 = True

        Dim inizio_oggetto As Integer, fine_oggetto As Integer
        Dim inizio_bp1 As Integer, fine_bp1 As Integer
        Dim inizio_dati As Integer, fine_dati As Integer
        Dim inizio_bp2 As Integer, fine_bp2 As Integer
        Dim riga As Integer
        Dim r As Integer
        Dim UINT_Value As UInt32

        Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipondim
            Case 1
                Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipo
                    Case 62, 64, 67, 72, 74
                    Case Else
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)

                        If fine_bp1 - inizio_bp1 > 0 Then
                            ' Without LoadingFromModeView the grid is not reloaded at this point.
                            If LoadingFromModeView Then
                                StartupModule.ContentArray.Dimensioni_vettore_visualizzato(2, CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                                Dim bufter(3) As Byte
                                r = 0
                                For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                    r += 1
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                        UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, r) = CInt(UINT_Value)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, r) = CInt(UINT_Value)
                                    End If
                                Next

                                r = 0
                                For riga = inizio_dati To fine_dati Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                    r += 1
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                        UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, r) = CInt(UINT_Value)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, 1, r) = CInt(UINT_Value)
                                    End If
                                Next
                            End If

                            ' Both start False, but CheckMonotonicity sets them on every path
                            ' before returning.
                            Dim Result_Bp1_direct As Boolean, Result_Bp2_direct As Boolean
                            Result_Bp1_direct = False
                            Result_Bp2_direct = False
                            CheckMonotonicity(indice_applicazione, ObjIndex, Result_Bp1_direct, Result_Bp2_direct)
                            ' 2 is the setting for which CheckMonotonicity asks IsMonotonic for
                            ' strictly increasing values.
                            If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).Bp1Monotonicity = 2 Then
                                Result_Bp1 = Result_Bp1_direct
                            Else
                                Result_Bp1 = True
                            End If

                            ' One-dimensional objects have no second axis to check.
                            Result_Bp2 = True
                        End If
                End Select

            Case 2
                Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).tipo
                    Case 63, 65, 68, 73, 75
                    Case Else
                        ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)
                        If fine_bp1 - inizio_bp1 > 0 Then
                            If LoadingFromModeView Then
                                StartupModule.ContentArray.Dimensioni_vettore_visualizzato(CInt((fine_bp2 - inizio_bp2 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                                Dim bufter(3) As Byte
                                Dim TotRowGrid As Integer
                                Dim TotColsGrid As Integer
                                r = 0
                                For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                    r += 1
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                        UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, r) = CInt(UINT_Value)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, r) = CInt(UINT_Value)
                                    End If
                                Next

                                r = 0
                                For riga = inizio_bp2 To fine_bp2 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                    r += 1
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                        UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, r, 0) = CInt(UINT_Value)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, r, 0) = CInt(UINT_Value)
                                    End If
                                Next

                                TotRowGrid = CInt((1 + fine_bp1 - inizio_bp1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                                TotColsGrid = CInt((1 + fine_bp2 - inizio_bp2) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                                riga = inizio_dati
                                For i = 1 To TotColsGrid
                                    For j = 1 To TotRowGrid
                                        If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                            UINT_Value = MathModule.CalcolavaloreDaArray(bufter)
                                            StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, j) = CInt(UINT_Value)
                                            StartupModule.ContentArray.Vettore_default(indice_applicazione, i, j) = CInt(UINT_Value)
                                        End If
                                        riga += ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                    Next
                                Next
                            End If

                            Dim esitoMonoBP1 As Boolean, esitoMonoBP2 As Boolean
                            esitoMonoBP1 = False
                            esitoMonoBP2 = False
                            CheckMonotonicity(indice_applicazione, ObjIndex, esitoMonoBP1, esitoMonoBP2)
                            ' Each axis follows its own setting: Bp1Monotonicity for row 0,
                            ' Bp2Monotonicity for column 0.
                            If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).Bp1Monotonicity = 2 Then
                                Result_Bp1 = esitoMonoBP1
                            Else
                                Result_Bp1 = True
                            End If
                            If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).Bp2Monotonicity = 2 Then
                                Result_Bp2 = esitoMonoBP2
                            Else
                                Result_Bp2 = True
                            End If
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Writes back only the cells that differ from Vettore_default, updating the baseline first so
    ''' an immediate second call writes nothing. Index 0 is included on both axes, so breakpoint
    ''' cells are written together with data.
    ''' </summary>
    Public Function SyncDefaultVector(ByVal indice_applicazione As Integer, ByVal ObjIndex As Integer, ByVal inizio_bp1 As Integer, ByVal fine_bp1 As Integer, ByVal inizio_dati As Integer, ByVal fine_dati As Integer, ByVal inizio_bp2 As Integer, ByVal fine_bp2 As Integer) As Boolean
        Dim Counts_Rbp1, Counts_Cbp2 As Integer

        ' Example: a bp2 range of offsets 0 to 5 with 2-byte variables gives 3. With no bp2 range,
        ' Counts_Rbp1 is 1.
        If fine_bp2 - inizio_bp2 > 0 Then
            Counts_Rbp1 = CInt((1 + fine_bp2 - inizio_bp2) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
            Counts_Cbp2 = CInt((1 + fine_bp1 - inizio_bp1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
        Else
            Counts_Rbp1 = 1
            Counts_Cbp2 = CInt((1 + fine_bp1 - inizio_bp1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
        End If

        ' For one-dimensional objects i runs 0..1, covering the breakpoint row and the data row.
        For j = 0 To Counts_Cbp2
            For i = 0 To Counts_Rbp1
                If StartupModule.ContentArray.Vettore_default(indice_applicazione, i, j) <> StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, j) Then
                    StartupModule.ContentArray.Vettore_default(indice_applicazione, i, j) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, j)
                    Dim value As UInt64
                    value = CULng(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, j))

                    ' WriteObjectByType receives the grid coordinates (i, j) and the raw value
                    ' widened to UInt64.
                    CalibrationGridModule.WriteObjectByType(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), value, i, j)
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Sorts an object's breakpoints ascending by the Segnato key and moves the attached data with
    ''' them; returns True when any cell changed. VettoreVarioVisualizzatoNelGRID asks for cell
    ''' updates, which SetCellIfChanged skips when DeclareToBlockingModeView is True.
    ''' </summary>
    Public Function ApplyMonotonicSort(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer, ByVal VettoreVarioVisualizzatoNelGRID As Boolean, ByVal DeclareToBlockingModeView As Boolean) As Boolean
        Dim inizio_oggetto As Integer, fine_oggetto As Integer
        Dim inizio_bp1 As Integer, fine_bp1 As Integer
        Dim inizio_dati As Integer, fine_dati As Integer
        Dim inizio_bp2 As Integer, fine_bp2 As Integer
        Dim MMcount As Integer
        Dim OggettoDescrittoreInGetMemoryMod As OggettoDescrittoreClassFromDatabase

        OggettoDescrittoreInGetMemoryMod = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto)

        ' tipo 60 and 61 are sorted even while BPModificabileNelVettoreCorrente is False; every
        ' other type needs it True.
        Select Case OggettoDescrittoreInGetMemoryMod.tipo
            Case 60, 61
            Case Else
                If Not ApplicationState.Calibrations(indice_applicazione).BPModificabileNelVettoreCorrente Then Return False
        End Select

        ' The listed types are never sorted and report no change.
        Select Case OggettoDescrittoreInGetMemoryMod.tipo
            Case 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                Return False
            Case Else
                ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(OggettoDescrittoreInGetMemoryMod, inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)

                ' 60/61: the bp1 byte length gives the slot count, and row 1 is sorted alone.
                Select Case OggettoDescrittoreInGetMemoryMod.tipo
                    Case 60, 61
                        MMcount = CInt((1 + fine_bp1 - inizio_bp1) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                        Return SortSingleRowVector(indice_applicazione, indice_oggetto, OggettoDescrittoreInGetMemoryMod, MMcount, VettoreVarioVisualizzatoNelGRID, DeclareToBlockingModeView)
                End Select

                ' tipondim 1 needs a bp1 range wider than one byte. Example: offsets 0..7 with
                ' 4-byte variables → 2 slots.
                Select Case OggettoDescrittoreInGetMemoryMod.tipondim
                    Case 1
                        If (fine_bp1 - inizio_bp1) > 0 Then
                            MMcount = CInt((1 + fine_bp1 - inizio_bp1) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            Return SortVectorPairs(indice_applicazione, indice_oggetto, OggettoDescrittoreInGetMemoryMod, MMcount, VettoreVarioVisualizzatoNelGRID, DeclareToBlockingModeView)
                        End If
                    Case 2
                        If (fine_bp1 - inizio_bp1) > 0 Then
                            Dim TotRowsGrid As Integer
                            ' TotRowsGrid counts first-index slots from the bp2 range and MMcount
                            ' second-index slots from the bp1 range.
                            TotRowsGrid = CInt((1 + fine_bp2 - inizio_bp2) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            MMcount = CInt((1 + fine_bp1 - inizio_bp1) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            Return SortMatrixBreakpoints(indice_applicazione, indice_oggetto, OggettoDescrittoreInGetMemoryMod, TotRowsGrid, MMcount, VettoreVarioVisualizzatoNelGRID, DeclareToBlockingModeView)
                        End If
                End Select
        End Select
        ' Other tipondim values and small ranges report no change.
        Return False
    End Function

    ''' <summary>
    ''' Returns positions 1..TotCBP1 ordered by the Long key Segnato gives each raw entry (using
    ''' BytesSingolaVar and IsSigned), stored 0-based. Example: values(1..3) = 30,10,20 → {2,3,1}.
    ''' OrderBy is stable, so equal keys keep their order and duplicates stay in one block.
    ''' values(0) is not read.
    ''' </summary>
    Private Function GetSortedOrder(ByVal values() As Integer, ByVal TotCBP1 As Integer, ByVal BytesSingolaVar As Integer, ByVal IsSigned As Boolean) As Integer()
        Dim OrderedNaturalListrows As IEnumerable(Of Integer) = Enumerable.Range(1, TotCBP1).OrderBy(Function(index) CLng(Segnato(values(index), BytesSingolaVar, IsSigned)))
        Return OrderedNaturalListrows.ToArray()
    End Function

    ''' <summary>
    ''' Writes one grid cell and reports whether it differed.
    ''' </summary>
    Private Function SetCellIfChanged(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer, ByVal cbp_count As Integer, ByVal riga As Integer, ByVal val As Integer, ByVal PropagateView As Boolean, ByVal CalibrazioneDaLeggere As Boolean) As Boolean
        If StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, cbp_count, riga) = val Then
            Return False
        End If
        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, cbp_count, riga) = val
        ' UpdateScaledCell runs only when PropagateView is True and CalibrazioneDaLeggere is
        ' False; callers pass their DeclareToBlockingModeView as the second flag.
        If PropagateView AndAlso Not CalibrazioneDaLeggere Then
            CalibrationGridModule.UpdateScaledCell(indice_applicazione, cbp_count, riga, indice_oggetto, False)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sorts row 1 in place. Fewer than two slots leaves nothing to sort and returns False.
    ''' </summary>
    Private Function SortSingleRowVector(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer, ByVal OggettoDescrittoreInGetMemoryMod As OggettoDescrittoreClassFromDatabase, ByVal totale_oggetti As Integer, ByVal VettoreVarioVisualizzatoNelGRID As Boolean, ByVal DeclareToBlockingModeView As Boolean) As Boolean
        If totale_oggetti <= 1 Then Return False

        ' Values are snapshotted first so writing sorted entries cannot overwrite ones still to be
        ' read.
        Dim Cbp1Values(totale_oggetti) As Integer
        Dim _array As Integer()
        For i = 1 To totale_oggetti
            Cbp1Values(i) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, i)
        Next
        _array = GetSortedOrder(Cbp1Values, totale_oggetti, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed)

        Dim result As Boolean
        result = False
        For cbp1 = 1 To totale_oggetti
            Dim NewPos As Integer
            NewPos = _array(cbp1 - 1)
            ' SetCellIfChanged is evaluated before Or, so every slot is written and any earlier
            ' True is kept.
            result = SetCellIfChanged(indice_applicazione, indice_oggetto, 1, cbp1, Cbp1Values(NewPos), VettoreVarioVisualizzatoNelGRID, DeclareToBlockingModeView) Or result
        Next
        Return result
    End Function

    ''' <summary>
    ''' Sorts by row 0 (breakpoints) and moves row 1 (data) with the same permutation, both from
    ''' snapshots taken before any write. Example: breakpoints 30,10,20 with data a,b,c → 10,20,30
    ''' with b,c,a.
    ''' </summary>
    Private Function SortVectorPairs(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer, ByVal OggettoDescrittoreInGetMemoryMod As OggettoDescrittoreClassFromDatabase, ByVal totale_oggetti As Integer, ByVal VettoreVarioVisualizzatoNelGRID As Boolean, ByVal DeclareToBlockingModeView As Boolean) As Boolean
        If totale_oggetti <= 1 Then Return False

        Dim StaryValues(totale_oggetti) As Integer
        Dim Bp2Values(totale_oggetti) As Integer
        For i = 1 To totale_oggetti
            StaryValues(i) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, i)
            Bp2Values(i) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, i)
        Next

        Dim _array As Integer()
        _array = GetSortedOrder(StaryValues, totale_oggetti, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed)

        Dim result As Boolean
        result = False
        For cbp1 = 1 To totale_oggetti
            Dim NewPos As Integer
            NewPos = _array(cbp1 - 1)
            ' Breakpoint and data of one slot are written together, so pairs never separate.
            result = SetCellIfChanged(indice_applicazione, indice_oggetto, 0, cbp1, StaryValues(NewPos), VettoreVarioVisualizzatoNelGRID, DeclareToBlockingModeView) Or result
            result = SetCellIfChanged(indice_applicazione, indice_oggetto, 1, cbp1, Bp2Values(NewPos), VettoreVarioVisualizzatoNelGRID, DeclareToBlockingModeView) Or result
        Next
        Return result
    End Function

    ''' <summary>
    ''' Two passes: first-index slots are reordered by column 0, moving whole rows 0..TotColsGrid;
    ''' then second-index slots are reordered by row 0, moving whole columns 0..TotRowsGrid. A pass
    ''' runs only when its axis has more than one slot.
    ''' </summary>
    Private Function SortMatrixBreakpoints(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer, ByVal OggettoDescrittoreInGetMemoryMod As OggettoDescrittoreClassFromDatabase, ByVal TotRowsGrid As Integer, ByVal TotColsGrid As Integer, ByVal VarioVisualizzatoNelGrid As Boolean, ByVal DeclareToBlockingModeView As Boolean) As Boolean
        Dim bp0Values() As Integer
        Dim MaxCbp1ValueToSelect As Integer
        Dim DT_Cbp1_CBP2_Positions() As Integer
        Dim GRID_Cbp1_CBP2_Positions(,) As Integer
        Dim colCounts As Integer
        Dim rowsCount As Integer
        Dim _Update As Boolean
        _Update = False
        ' First pass: snapshot column 0 and every row before writing.
        If TotRowsGrid > 1 Then
            ReDim bp0Values(TotRowsGrid)
            ReDim GRID_Cbp1_CBP2_Positions(TotRowsGrid, TotColsGrid)
            For rowsCount = 1 To TotRowsGrid
                bp0Values(rowsCount) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, rowsCount, 0)
                For colCounts = 0 To TotColsGrid
                    GRID_Cbp1_CBP2_Positions(rowsCount, colCounts) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, rowsCount, colCounts)
                Next
            Next

            DT_Cbp1_CBP2_Positions = GetSortedOrder(bp0Values, TotRowsGrid, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed)

            For rowsCount = 1 To TotRowsGrid
                MaxCbp1ValueToSelect = DT_Cbp1_CBP2_Positions(rowsCount - 1)
                ' A position that keeps its own entry is skipped, since its cells already hold the
                ' right values.
                If MaxCbp1ValueToSelect <> rowsCount Then
                    For colCounts = 0 To TotColsGrid
                        _Update = SetCellIfChanged(indice_applicazione, indice_oggetto, rowsCount, colCounts, GRID_Cbp1_CBP2_Positions(MaxCbp1ValueToSelect, colCounts), VarioVisualizzatoNelGrid, DeclareToBlockingModeView) Or _Update
                    Next
                End If
            Next
        End If

        ' Second pass: the snapshot is retaken after the first pass, so the moved rows are carried
        ' along correctly.
        If TotColsGrid > 1 Then
            ReDim bp0Values(TotColsGrid)
            ReDim GRID_Cbp1_CBP2_Positions(TotRowsGrid, TotColsGrid)
            For colCounts = 1 To TotColsGrid
                bp0Values(colCounts) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, colCounts)
                For rowsCount = 0 To TotRowsGrid
                    GRID_Cbp1_CBP2_Positions(rowsCount, colCounts) = StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, rowsCount, colCounts)
                Next
            Next
            DT_Cbp1_CBP2_Positions = GetSortedOrder(bp0Values, TotColsGrid, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed)
            For colCounts = 1 To TotColsGrid
                MaxCbp1ValueToSelect = DT_Cbp1_CBP2_Positions(colCounts - 1)
                If MaxCbp1ValueToSelect <> colCounts Then
                    For rowsCount = 0 To TotRowsGrid
                        _Update = SetCellIfChanged(indice_applicazione, indice_oggetto, rowsCount, colCounts, GRID_Cbp1_CBP2_Positions(rowsCount, MaxCbp1ValueToSelect), VarioVisualizzatoNelGrid, DeclareToBlockingModeView) Or _Update
                    Next
                End If
            Next
        End If

        Return _Update
    End Function

    ''' <summary>
    ''' Sets visibility and enabled state of the breakpoint toolbar buttons for the current cell and
    ''' collapses Grid_layout's first row and column on the paths that update them. Wherever
    ''' BUTTON40 is shown, its visibility follows ApplicationState.IsBusy.
    ''' </summary>
    Public Sub UpdateToolbarForSelection(ByVal indice_applicazione As Integer, ByVal indice_oggetto As Integer)
        Dim indice_bp1 As Integer
        Dim indice_bp2 As Integer

        ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetCurrentCellBPsIndexes(indice_bp1, indice_bp2)

        Dim esitoVarianteDinamicaAttiva As Boolean
        esitoVarianteDinamicaAttiva = False
        ' For the listed tipo values esitoVarianteDinamicaAttiva is True, and BUTTON05–07 stay
        ' hidden for them.
        Select Case ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).tipo
            Case 60, 61, 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                esitoVarianteDinamicaAttiva = True
        End Select

        With ApplicationState.CalibrationEditors(indice_applicazione)
        End With

        ' Data cell or corner cell: every button is hidden.
        If (indice_bp2 <> 0 And indice_bp1 <> 0) Or (indice_bp2 = 0 And indice_bp1 = 0) Then
            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), False)
            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), False)
            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
            ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.RowStyles(0).Height = 0
            ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.ColumnStyles(0).Width = 0
            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), False)
            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), False)
        Else
            ' CalibrationStepSize 1 or a listed tipo: BUTTON05–07 stay hidden. In the edit phase
            ' BUTTON26 is shown for a row-0 header, and for a column-0 header only on
            ' two-dimensional objects.
            If CalibrationGridModule.CalibrationStepSize = 1 Or esitoVarianteDinamicaAttiva Then
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                If CalibrationGridModule.AreBpsInEditPhase(indice_applicazione) Then
                    If indice_bp1 = 0 Then
                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.RowStyles(0).Height = 0
                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.ColumnStyles(0).Width = 0
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), True)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), ApplicationState.IsBusy)
                    Else
                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.RowStyles(0).Height = 0
                        ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.ColumnStyles(0).Width = 0
                        If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).tipondim = 2 Then
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), True)
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), ApplicationState.IsBusy)
                        Else
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), False)
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), False)
                        End If
                    End If
                End If

            ElseIf CalibrationGridModule.AreBpsInEditPhase(indice_applicazione) Then
                ' Column-0 header in the edit phase: BUTTON05/06 are shown, and enabled only while
                ' slot 1 of that axis is hidden, that is while a hidden slot is free for
                ' EditCellValues to fill.
                If indice_bp2 = 0 Then
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), True)
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), True)
                    If Not ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp2IsVisible(1) Then
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), True)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), True)
                    Else
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), False)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), False)
                    End If
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), True)
                    ' BUTTON07 is enabled only when slot Bp2Count − 1 is visible; with hidden
                    ' slots at the front this means at least two breakpoints are visible, matching
                    ' ShiftCellsAfterDelete, which keeps the last visible one.
                    If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count > 1 Then
                        If ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp2IsVisible(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp2Count - 1) Then
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), True)
                        Else
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                        End If
                    Else
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                    End If
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.RowStyles(0).Height = 0
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.ColumnStyles(0).Width = 0
                    If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).tipondim = 2 Then
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), True)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), ApplicationState.IsBusy)
                    Else
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), False)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), False)
                    End If

                Else
                    ' Row-0 header: the same rules on the Bp1 axis, and BUTTON26 is shown whatever
                    ' tipondim is.
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), True)
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), True)

                    If Not ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp1IsVisible(1) Then
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), True)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), True)
                    Else
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), False)
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), False)
                    End If
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), True)
                    If ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count > 1 Then
                        If ApplicationState.CalibrationEditors(indice_applicazione).Grid_Filter.GetBp1IsVisible(ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(indice_oggetto).Bp1Count - 1) Then
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), True)
                        Else
                            ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                        End If
                    Else
                        ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                    End If
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.RowStyles(0).Height = 0
                    ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.ColumnStyles(0).Width = 0
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), True)
                    ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), ApplicationState.IsBusy)
                End If
            Else
                ' Outside the edit phase every button is hidden.
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON05"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON06"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON07"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.RowStyles(0).Height = 0
                ApplicationState.CalibrationEditors(indice_applicazione).Grid_layout.ColumnStyles(0).Width = 0
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON26"), False)
                ApplicationState.CalibrationEditors(indice_applicazione).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_applicazione).ToolStripVettore.Items("BUTTON40"), False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reloads the object from raw bytes into both grids and checks breakpoint order per axis:
    ''' strictly increasing when the axis setting is 2, otherwise non-decreasing. Every path sets
    ''' both results; unchecked objects (listed types, or any type but 60/61 while
    ''' BPModificabileNelVettoreCorrente is False) report True.
    ''' </summary>
    Public Sub CheckMonotonicity(ByVal indice_applicazione As Integer, ByVal ObjIndex As Integer, ByRef Result_Bp1 As Boolean, ByRef Result_Bp2 As Boolean)
        Dim inizio_oggetto As Integer, fine_oggetto As Integer
        Dim inizio_bp1 As Integer, fine_bp1 As Integer
        Dim inizio_dati As Integer, fine_dati As Integer
        Dim inizio_bp2 As Integer, fine_bp2 As Integer
        Dim riga As Integer
        Dim MinCount As Integer
        Dim valore As UInteger
        Dim TotRowsGrid As Integer

        Result_Bp1 = False
        Result_Bp2 = False
        Dim OggettoDescrittoreInGetMemoryMod As OggettoDescrittoreClassFromDatabase
        OggettoDescrittoreInGetMemoryMod = ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex)

        ' tipo 60 and 61 are checked even while BPModificabileNelVettoreCorrente is False.
        Select Case OggettoDescrittoreInGetMemoryMod.tipo
            Case 60, 61
            Case Else
                If Not ApplicationState.Calibrations(indice_applicazione).BPModificabileNelVettoreCorrente Then
                    Result_Bp1 = True
                    Result_Bp2 = True
                    Exit Sub
                End If
        End Select

        Select Case OggettoDescrittoreInGetMemoryMod.tipo
            Case 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                Result_Bp1 = True
                Result_Bp2 = True

            Case Else
                ApplicationState.Calibrations(indice_applicazione).AreeDiMemoriaPerXYZ(OggettoDescrittoreInGetMemoryMod, inizio_oggetto, fine_oggetto, inizio_bp1, fine_bp1, inizio_dati, fine_dati, inizio_bp2, fine_bp2)

                Select Case OggettoDescrittoreInGetMemoryMod.tipo
                    ' 60/61: only the bp1 range is loaded, into row 1, and checked along it; a
                    ' small range leaves esito True.
                    Case 60, 61
                        Dim esito As Boolean = True
                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(2, CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            MinCount = 0
                            For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                MinCount += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, MinCount) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 1, MinCount) = CInt(valore)
                                End If
                            Next

                            TotRowsGrid = CInt((1 + fine_bp1 - inizio_bp1) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            esito = IsMonotonic(indice_applicazione, 1, TotRowsGrid, True, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed, OggettoDescrittoreInGetMemoryMod.Bp1Monotonicity = 2)
                        End If
                        Result_Bp1 = esito
                        Result_Bp2 = True
                        Exit Sub
                End Select

                ' tipondim 1: row 0 is checked over the bp1 slot count; bp2 is always reported
                ' True.
                Select Case OggettoDescrittoreInGetMemoryMod.tipondim
                    Case 1
                        Dim esito_bp1 As Boolean = True
                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(2, CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            MinCount = 0
                            For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                MinCount += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, MinCount) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, MinCount) = CInt(valore)
                                End If
                            Next

                            MinCount = 0
                            For riga = inizio_dati To fine_dati Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                MinCount += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, MinCount) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 1, MinCount) = CInt(valore)
                                End If
                            Next

                            TotRowsGrid = CInt((1 + fine_bp1 - inizio_bp1) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            esito_bp1 = IsMonotonic(indice_applicazione, 0, TotRowsGrid, True, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed, OggettoDescrittoreInGetMemoryMod.Bp1Monotonicity = 2)
                        End If
                        Result_Bp1 = esito_bp1
                        Result_Bp2 = True
                        Exit Sub

                    ' tipondim 2: row 0 is checked over the bp1 slot count and column 0 over the
                    ' bp2 slot count, each with its own setting.
                    Case 2
                        Dim esito_bp1 As Boolean = True
                        Dim esito_bp2 As Boolean = True
                        If fine_bp1 - inizio_bp1 > 0 Then
                            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(CInt((fine_bp2 - inizio_bp2 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), CInt((fine_bp1 - inizio_bp1 + 1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar), ApplicationState.Calibrations(indice_applicazione).GridTotRows, ApplicationState.Calibrations(indice_applicazione).GridTotCols)

                            Dim bufter(3) As Byte
                            Dim TotRowGrid As Integer
                            Dim TotColsGrid As Integer
                            MinCount = 0

                            For riga = inizio_bp1 To fine_bp1 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                MinCount += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 0, MinCount) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, 0, MinCount) = CInt(valore)
                                End If
                            Next

                            MinCount = 0
                            For riga = inizio_bp2 To fine_bp2 Step ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                MinCount += 1
                                If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                    valore = MathModule.CalcolavaloreDaArray(bufter)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, MinCount, 0) = CInt(valore)
                                    StartupModule.ContentArray.Vettore_default(indice_applicazione, MinCount, 0) = CInt(valore)
                                End If
                            Next

                            ' Data are loaded in the same storage order as ReadBytesIntoGrid,
                            ' second index fastest.
                            TotRowGrid = CInt((1 + fine_bp1 - inizio_bp1) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)
                            TotColsGrid = CInt((1 + fine_bp2 - inizio_bp2) / ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar)

                            riga = inizio_dati
                            For c = 1 To TotColsGrid
                                For r = 1 To TotRowGrid
                                    If CalibrationGridModule.ReadRawBytes(indice_applicazione, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex), bufter, ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).byte_inizio.QByte + riga) Then
                                        valore = MathModule.CalcolavaloreDaArray(bufter)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, c, r) = CInt(valore)
                                        StartupModule.ContentArray.Vettore_default(indice_applicazione, c, r) = CInt(valore)
                                    End If
                                    riga += ApplicationState.Calibrations(indice_applicazione).OGGETTI_ARRAY(ObjIndex).BytesSingolaVar
                                Next
                            Next

                            TotRowGrid = CInt((1 + fine_bp1 - inizio_bp1) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            TotColsGrid = CInt((1 + fine_bp2 - inizio_bp2) / OggettoDescrittoreInGetMemoryMod.BytesSingolaVar)
                            esito_bp1 = IsMonotonic(indice_applicazione, 0, TotRowGrid, True, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed, OggettoDescrittoreInGetMemoryMod.Bp1Monotonicity = 2)
                            esito_bp2 = IsMonotonic(indice_applicazione, 0, TotColsGrid, False, OggettoDescrittoreInGetMemoryMod.BytesSingolaVar, OggettoDescrittoreInGetMemoryMod.Signed, OggettoDescrittoreInGetMemoryMod.Bp2Monotonicity = 2)
                        End If
                        Result_Bp1 = esito_bp1
                        Result_Bp2 = esito_bp2
                        Exit Sub
                End Select

                ' Reached only for types outside tipondim 1 and 2, which count as ordered.
                Result_Bp1 = True
                Result_Bp2 = True
        End Select
    End Sub

    ''' <summary>
    ''' Walks one breakpoint line: IsRbp1 True walks the second index along row IndexCellOfCbp1,
    ''' False walks the first index down column IndexCellOfCbp1, positions 1..CountItemToAnalyze.
    ''' Values are compared through the Long keys from Segnato. Example: 10,10,20 fails the strict
    ''' test at position 2 but passes the non-strict one; 20,10 fails both.
    ''' </summary>
    Private Function IsMonotonic(ByVal indice_applicazione As Integer, ByVal IndexCellOfCbp1 As Integer, ByVal CountItemToAnalyze As Integer, ByVal IsRbp1 As Boolean, ByVal BytesSingolaVar As Integer, ByVal IsSigned As Boolean, ByVal IsMonotonicityOn As Boolean) As Boolean
        ' Zero or one item is ordered by definition.
        If CountItemToAnalyze <= 1 Then Return True

        Dim valorePrevious As Long
        Dim valoreOrig As Long
        If IsRbp1 Then
            valorePrevious = CLng(Segnato(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, IndexCellOfCbp1, 1), BytesSingolaVar, IsSigned))
        Else
            valorePrevious = CLng(Segnato(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, 1, IndexCellOfCbp1), BytesSingolaVar, IsSigned))
        End If

        For i = 2 To CountItemToAnalyze
            If IsRbp1 Then
                valoreOrig = CLng(Segnato(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, IndexCellOfCbp1, i), BytesSingolaVar, IsSigned))
            Else
                valoreOrig = CLng(Segnato(StartupModule.ContentArray.Vettore_visualizzato(indice_applicazione, i, IndexCellOfCbp1), BytesSingolaVar, IsSigned))
            End If
            ' IsMonotonicityOn demands each value exceed its predecessor; otherwise only a
            ' decrease fails.
            If IsMonotonicityOn Then
                If Not valoreOrig > valorePrevious Then
                    Return False
                End If
            Else
                If valoreOrig < valorePrevious Then
                    Return False
                End If
            End If
            valorePrevious = valoreOrig
        Next
        Return True
    End Function

End Module
End Namespace
