' Loads one calibration object (iobj) of calibration slot index_ into that editor's grid. Row 0
' holds the BP1 breakpoints, column 0 holds the BP2 breakpoints, and the Bp2Count×Bp1Count body
' holds map values. Each value is read from the calibration's flat 0-based array and scaled for
' display. Breakpoints are either read from the array (after one leading scalar for 3D-type
' objects) or, for equispaced objects, computed evenly from the scaling. The running offset
' oss_counter tells the map loop where its values begin. Raw values are mirrored into the shared
' ContentArray display and default vectors, and the method then resets toolbar, chart and
' animation state for the new object.
Imports GallaNor
Imports TalvaLor
Imports Nevron.Chart
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports IxneLor
Imports App.State
Imports App.Highlight


Namespace CalibrationGrid2
    Partial Module CalibrationGridModule
        ''' <summary>
        ''' index_ selects both the calibration and its editor throughout. sopp = True skips only
        ''' the memo-matrix and toolbar-state reset at the end.
        ''' </summary>
        Public Sub LoadObjectIntoGrid5(ByVal index_ As Integer, ByVal iobj As Integer, Optional sopp As Boolean = False)

            Dim FirstTitleTxt As String
            FirstTitleTxt = ""
            ' ProtonicReversal is true only when MaxIterations is exactly 1. Its one use here is
            ' to choose the axis-name order of the corner title further down.
            ApplicationState.CalibrationEditors(index_).Grid_Filter.ProtonicReversal = (ApplicationState.MaxIterations = 1)

            'passo 1
            HideGridFilter(index_)
            'passo 2
            SetBp3dLabel(index_, False, "", "")
            'passo 3
            ApplicationState.CalibrationEditors(index_).LayOutVettore.RowStyles.Item(0).Height = 0 * ApplicationState.ScaleY
            ApplicationState.CalibrationEditors(index_).LayOutVettore.Refresh()
            'passo 3.1
            ReadCalibrationObject(index_, iobj)
            'passo 3.2
            ClearAnimationChannels(index_)
            'passo 3.4
            Dim oss As OggettoDescrittoreClassFromDatabase
            ' The descriptor is fetched only after ReadCalibrationObject has run for the same
            ' index_ and iobj. Its counts, start position and row scalings drive every loop below.
            oss = ApplicationState.Calibrations(index_).OGGETTI_ARRAY(iobj)

            UpdateBpsCount(index_, oss.Bp2Count, oss.Bp1Count, oss.riga(2).Format)

            'passo 3.5
            ResetFilterHeaderHeight(index_)

            ' passo 3.6
            App.Data.StartupModule.ContentArray.Dimensioni_vettore_visualizzato(oss.Bp2Count, oss.Bp1Count, ApplicationState.Calibrations(index_).GridTotRows, ApplicationState.Calibrations(index_).GridTotCols)
            'passo 3.7
            ResetCellValues(index_)


            'passo 4

            ColorGridHeaders(index_, iobj)
            'passo 6
            Dim oss_counter As Integer
            Dim prov As ULong
            Dim i As Integer
            Dim real_value As Double

            ' Non-equispaced objects store their breakpoints in the calibration array, so they are
            ' read and stay editable. Equispaced objects have none stored, so the breakpoints are
            ' generated and breakpoint editing is turned off.
            If Not oss.Equispaziato Then
                'vettore di calibrazione da trasferire
                'BP1 principale
                If Not oss.ThreeD_type Then
                    ' BUTTON04 is shown only when the calibration is not read-only.
                    ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON04"), Not ApplicationState.Calibrations(index_).BasicCalibrationInfo.ReadOnlyFlag)
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON04"))
                    ApplicationState.Calibrations(index_).BPModificabileNelVettoreCorrente = True

                    ' With no leading scalar, BP1 starts right at QByte.
                    oss_counter = 0
                    For i = 0 To oss.Bp1Count - 1
                        Try
                            ' An out-of-range or failing read is logged and treated as raw 0, so
                            ' the grid still fills instead of aborting.
                            prov = ApplicationState.Calibrations(index_).Calibration_0based_Array(oss.byte_inizio.QByte + i + oss_counter)
                        Catch eccez As Exception
                            SuperDebugPrint(eccez.Message)
                            prov = 0
                        End Try
                        real_value = ScaleRawValue(prov, oss.riga(3), oss.BytesSingolaVar, oss.Signed)
                        ' The raw value, not the scaled one, goes to both the displayed and
                        ' default vectors. The two start identical, so later edits can be compared
                        ' against the default.
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(index_, 0, i + 1) = CInt(prov)
                        App.Data.StartupModule.ContentArray.Vettore_default(index_, 0, i + 1) = CInt(prov)
                        WriteCellValue(index_, 0, i + 1, real_value, iobj, 3)

                    Next
                    ' After BP1, the offset points at the first BP2 element. Example: with
                    ' Bp1Count = 4, BP2 is read from QByte+4 onward.
                    oss_counter = oss_counter + oss.Bp1Count
                    'BP2 principale
                    For i = 0 To oss.Bp2Count - 1
                        Try
                            prov = ApplicationState.Calibrations(index_).Calibration_0based_Array(oss.byte_inizio.QByte + i + oss_counter)
                        Catch eccez As Exception
                            SuperDebugPrint(eccez.Message)
                            prov = 0
                        End Try
                        real_value = ScaleRawValue(prov, oss.riga(4), oss.BytesSingolaVar, oss.Signed)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(index_, i + 1, 0) = CInt(prov)
                        App.Data.StartupModule.ContentArray.Vettore_default(index_, i + 1, 0) = CInt(prov)
                        WriteCellValue(index_, i + 1, 0, real_value, iobj, 4)

                    Next
                    ' oss_counter now equals Bp1Count + Bp2Count, which is the offset of the first
                    ' map value used by the map loop.
                    oss_counter = oss_counter + oss.Bp2Count
                Else
                    ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON04"), Not ApplicationState.Calibrations(index_).BasicCalibrationInfo.ReadOnlyFlag)
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON04"))
                    ApplicationState.Calibrations(index_).BPModificabileNelVettoreCorrente = True

                    ' A 3D-type object keeps one scalar at QByte, scaled with riga(1), so BP1
                    ' starts one element later. Example: with Bp1Count = 4 and Bp2Count = 3, BP1
                    ' is at QByte+1..+4, BP2 at QByte+5..+7, and the map starts at QByte+8.
                    oss_counter = 1
                    Try
                        prov = ApplicationState.Calibrations(index_).Calibration_0based_Array(oss.byte_inizio.QByte)
                    Catch eccez As Exception
                        SuperDebugPrint(eccez.Message)
                        prov = 0
                    End Try
                    real_value = ScaleRawValue(prov, oss.riga(1), oss.BytesSingolaVar, oss.Signed)
                    ' The filter grid's top position is converted from the stored GPaneltop twips
                    ' value to pixels for this editor.
                    ApplicationState.CalibrationEditors(index_).Grid_Filter.Top = FormAndControlModule.TwipsToPixelsY(ApplicationState.CalibrationEditors(index_), ApplicationState.Calibrations(index_).GPaneltop)

                    Dim tmptext As String
                    tmptext = oss.riga(1).VarName & " :"
                    SetBp3dLabel(index_, True, tmptext, FORMATTA_VALORE(real_value, oss.riga(1).Format))

                    ' The group cell shows the object description in the current language (index
                    ' LanguageIndex + 1), followed by the scalar's name and formatted value.
                    UpdateGroupCellText(index_, iobj, "cdesc", oss.DescrizioneOggetto(ApplicationState.LanguageIndex + 1) & " - " & oss.riga(1).VarName & " :" & FORMATTA_VALORE(real_value, oss.riga(1).Format), Nothing)
                    ApplicationState.CalibrationEditors(index_).LayOutVettore.RowStyles.Item(0).Height = 0 * ApplicationState.ScaleY
                    ApplicationState.CalibrationEditors(index_).LayOutVettore.Refresh()
                    'BP1 principale
                    For i = 0 To oss.Bp1Count - 1
                        Try
                            prov = ApplicationState.Calibrations(index_).Calibration_0based_Array(oss.byte_inizio.QByte + i + oss_counter)
                        Catch eccez As Exception
                            SuperDebugPrint(eccez.Message)
                            prov = 0
                        End Try
                        real_value = ScaleRawValue(prov, oss.riga(3), oss.BytesSingolaVar, oss.Signed)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(index_, 0, i + 1) = CInt(prov)
                        App.Data.StartupModule.ContentArray.Vettore_default(index_, 0, i + 1) = CInt(prov)
                        WriteCellValue(index_, 0, i + 1, real_value, iobj, 3)
                    Next
                    oss_counter = oss_counter + oss.Bp1Count
                    'BP2 principale
                    For i = 0 To oss.Bp2Count - 1
                        Try
                            prov = ApplicationState.Calibrations(index_).Calibration_0based_Array(oss.byte_inizio.QByte + i + oss_counter)
                        Catch eccez As Exception
                            SuperDebugPrint(eccez.Message)
                            prov = 0
                        End Try
                        real_value = ScaleRawValue(prov, oss.riga(4), oss.BytesSingolaVar, oss.Signed)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(index_, i + 1, 0) = CInt(prov)
                        App.Data.StartupModule.ContentArray.Vettore_default(index_, i + 1, 0) = CInt(prov)
                        WriteCellValue(index_, i + 1, 0, real_value, iobj, 4)
                    Next
                    oss_counter = oss_counter + oss.Bp2Count
                End If
            Else
                'vettore equispaziato
                ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON04"), False)
                ' Equispaced breakpoints are computed, not stored, so the edit button stays hidden
                ' and BPModificabileNelVettoreCorrente is false.
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON04"))
                ApplicationState.Calibrations(index_).BPModificabileNelVettoreCorrente = False

                ' The offset stays 0 because no breakpoints are stored, so the map values begin
                ' right at QByte.
                oss_counter = 0
                Dim delta_min As Double
                Dim delta_max As Double
                Dim delta As Double

                ' delta_min is the value of raw 255 under the object's real width and sign. It
                ' serves as an upper cap on every generated breakpoint.
                delta_min = oss.riga(3).Scaling.BintoingDouble_X(255, CInt(oss.BytesSingolaVar), oss.Signed)
                ' The span is taken over one unsigned byte, from raw 0 to raw 255.
                delta_max = oss.riga(3).Scaling.BintoingDouble_X(255, 1, False) - oss.riga(3).Scaling.BintoingDouble_X(0, 1, False)
                ' The span is divided into Bp1Count - 1 equal steps. Example: if raw 0 scales to
                ' 0.0 and raw 255 to 100.0, then with Bp1Count = 5 the step is 25 and the headers
                ' are 0, 25, 50, 75, 100. With a count of 1 the step is infinite, but only the
                ' start value is ever written.
                delta = delta_max / (oss.Bp1Count - 1)
                real_value = oss.riga(3).Scaling.BintoingDouble_X(0, 1, False)
                For i = 0 To oss.Bp1Count - 1
                    ' Values are clamped to delta_min before they are written, so rounding or
                    ' width differences cannot push a header past the cap.
                    If real_value > delta_min Then real_value = delta_min
                    ' Unlike the stored case, the equispaced headers are written only to the grid
                    ' and not to the ContentArray display or default vectors.
                    WriteCellValue(index_, 0, i + 1, real_value, iobj, 3)
                    real_value = real_value + delta
                Next
                ' The BP2 axis repeats the same generation, using the riga(4) scaling and
                ' Bp2Count.
                delta_min = oss.riga(4).Scaling.BintoingDouble_X(255, CInt(oss.BytesSingolaVar), oss.Signed)
                delta_max = oss.riga(4).Scaling.BintoingDouble_X(255, 1, False) - oss.riga(4).Scaling.BintoingDouble_X(0, 1, False)
                delta = delta_max / (oss.Bp2Count - 1)
                real_value = oss.riga(4).Scaling.BintoingDouble_X(0, 1, False)
                For i = 0 To oss.Bp2Count - 1
                    If real_value > delta_min Then real_value = delta_min
                    WriteCellValue(index_, i + 1, 0, real_value, iobj, 4)
                    real_value = real_value + delta
                Next
            End If

            'passo 6.1
            Dim posizione As Integer
            ' Grid rows run over BP2 and columns over BP1, and both loops are 1-based because row
            ' 0 and column 0 hold the headers.
            For i = 1 To oss.Bp2Count
                For j As Integer = 1 To oss.Bp1Count
                    ' The map is stored row by row, with BP1 varying fastest. Example: with
                    ' Bp1Count = 4 and oss_counter = 7, cell (2,3) reads QByte+7+4+2 = QByte+13.
                    posizione = oss.byte_inizio.QByte + oss_counter
                    posizione = posizione + (i - 1) * oss.Bp1Count
                    posizione = posizione + (j - 1)
                    Try
                        prov = ApplicationState.Calibrations(index_).Calibration_0based_Array(posizione)
                    Catch eccez As Exception
                        SuperDebugPrint(eccez.Message)
                        prov = 0
                    End Try
                    ' Map values use the riga(2) scaling, while the headers used riga(3) and
                    ' riga(4).
                    real_value = ScaleRawValue(prov, oss.riga(2), oss.BytesSingolaVar, oss.Signed)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(index_, i, j) = CInt(prov)
                    App.Data.StartupModule.ContentArray.Vettore_default(index_, i, j) = CInt(prov)
                    WriteCellValue(index_, i, j, real_value, iobj, 2)
                Next
            Next

            ApplicationState.CalibrationEditors(index_).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)
            ' The corner cell names both axes. Their order flips with ProtonicReversal, which was
            ' set from MaxIterations at the start.
            If ApplicationState.CalibrationEditors(index_).Grid_Filter.ProtonicReversal = True Then
                FirstTitleTxt = " " & Trim(oss.riga(3).VarName) & " \ " & Trim(oss.riga(4).VarName) & " "
            Else
                FirstTitleTxt = " " & Trim(oss.riga(4).VarName) & " \ " & Trim(oss.riga(3).VarName) & " "
            End If

            ApplicationState.CalibrationEditors(index_).Grid_Filter.SetCelltext(0, 0, FirstTitleTxt, "")

            ' These colour loops run for every object type, because they depend only on the
            ' counts.
            For i = 1 To oss.Bp1Count
                ApplicationState.CalibrationEditors(index_).Grid_Filter.SetFilteredCellBackColor(0, i, COLORE_INTESTAZIONI)
            Next
            For i = 1 To oss.Bp2Count
                ApplicationState.CalibrationEditors(index_).Grid_Filter.SetFilteredCellBackColor(i, 0, COLORE_INTESTAZIONI)
            Next

            For i = 1 To oss.Bp2Count
                For j As Integer = 1 To oss.Bp1Count
                    ApplicationState.CalibrationEditors(index_).Grid_Filter.SetFilteredCellBackColor(i, j, COLORE_VALORI)
                Next
            Next

            ' GiaLetto is set on the descriptor object itself before the local reference is
            ' dropped. Setting oss to Nothing releases only this variable, not the array entry.
            oss.GiaLetto = True

            oss = Nothing
            'passo 7 Disattivo protezione se variabile di stato
            SetBpsInEditPhase(index_, False)
            ' The array view is switched on only when IsVectorFlagSet returns false for this
            ' editor.
            If Not IsVectorFlagSet(index_) Then SetArrayCalibrationView(index_, True)

            'passo 8 eseguo calcoli
            UpdateObjectLabel(index_, iobj)
            'passo 9 evid situ condivise
            ApplicationState.CalibrationEditors(index_).InfoAssiCondivisi.Text = ""
            ' The view is scrolled back to the first BP2 row, so a newly loaded object always
            ' starts at its top.
            ApplicationState.CalibrationEditors(index_).Grid_Filter.SetFirstDisplayedBp2(1)

            'passo 9.1
            CalibrationGrid.GridCalibration.RefreshBreakpointVisibility(index_, iobj, True, False)
            ' The modified-object memo is reset to 0 for the new object.
            ApplicationState.Calibrations(index_).MEMO_indice_oggetto_modificato = 0

            'passo 10
            UpdateToolbarButtons(index_, iobj)
            ' Among these fixed visibility settings, BUTTON11 and BUTTON21 are always hidden and
            ' BUTTON12 to BUTTON14 are always shown.
            ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON11"), False)
            ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON12"), True)
            ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON13"), True)
            ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON14"), True)
            ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON21"), False)
            ApplicationState.CalibrationEditors(index_).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON03"), Not ApplicationState.Calibrations(index_).BasicCalibrationInfo.ReadOnlyFlag)
            ' BUTTON03 is shown unless the calibration is read-only, but it always starts
            ' disabled.
            ApplicationState.CalibrationEditors(index_).SetToolbarItemEnable(ApplicationState.CalibrationEditors(index_).ToolStripVettore.Items.Item("BUTTON03"), False)

            'passo 11 Primo trovato
            'Chart
            Dim varnameX As String = CType(ApplicationState.Calibrations(index_).OGGETTI_ARRAY(iobj).riga(3), RigaClass).ReferenceChannelStatTabOFactoryName
            Dim varnameY As String = CType(ApplicationState.Calibrations(index_).OGGETTI_ARRAY(iobj).riga(4), RigaClass).ReferenceChannelStatTabOFactoryName

            ' Grouped by its parentheses, animation is allowed when TabelType is 0, with no other
            ' condition. Otherwise it needs TabelType 1, both axis names valid for channel 1's
            ' base, and a non-3D object. VB's And and Or do not short-circuit, so both name checks
            ' run even when TabelType is 0.
            If (ApplicationState.Calibrations(index_).BasicCalibrationInfo.TabelType = 0) Or (((ApplicationState.Calibrations(index_).BasicCalibrationInfo.TabelType = 1) And ApplicationState.Calibrations(index_).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(index_).CanaliAnimazioni(1).DbMisBasePuro_get(), varnameX)) And (ApplicationState.Calibrations(index_).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(index_).CanaliAnimazioni(1).DbMisBasePuro_get(), varnameY)) And (Not CType(ApplicationState.Calibrations(index_).OGGETTI_ARRAY(iobj), OggettoDescrittoreClass).ThreeD_type)) Then
                ApplicationState.Calibrations(index_).extern_animation_referenceOK = True
                ' Both branches update the row height and button visibility in the same order, and
                ' they differ only in the animation flags.
                UpdateTableRowHeight(index_)
                SetAnimationActive(index_, True)
                SetAnimationAvailable(index_, True)
                BpGridLayout.CalibrationCommands.RefreshButtonVisibility(index_)
            Else
                ApplicationState.Calibrations(index_).extern_animation_referenceOK = False
                UpdateTableRowHeight(index_)
                SetAnimationActive(index_, False)
                SetAnimationAvailable(index_, False)
                BpGridLayout.CalibrationCommands.RefreshButtonVisibility(index_)
            End If

            'passo 11.0
            UpdateChartLayout(index_, iobj)

            'passo 11.1
            'Animazioni

            ApplicationState.Calibrations(index_).LastBp2_trovato = 0
            ' The remembered last-found breakpoint positions are zeroed, so animation tracking
            ' starts fresh for this object.
            ApplicationState.Calibrations(index_).LastBp1_trovato = 0

            ' Channels 0 to 2 all have their variable source reinitialized. The chart layout is
            ' then rebuilt a second time so it reflects the cleared channels.
            ApplicationState.Calibrations(index_).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
            ApplicationState.Calibrations(index_).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
            ApplicationState.Calibrations(index_).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

            UpdateChartLayout(index_, iobj)

            'passo 11.2
            ColorizeComparison(index_, True, False, False)
            ' The last X data shown in grid slots 1 and 2 is cleared, so values from the previous
            ' object are not carried over.
            ApplicationState.Calibrations(index_).LastDatoX_Grid(1) = ""
            ApplicationState.Calibrations(index_).LastDatoX_Grid(2) = ""

            ' The corner cell's stored colour matches the COLORE_VALORI back colour set on the
            ' grid above.
            App.Data.StartupModule.ContentArray.Vettore_colori(index_, 0, 0) = COLORE_VALORI

            ' When sopp is True, the memo matrix and the toolbar state keep their previous
            ' contents.
            If sopp = False Then
                ResetMemoMatrix(index_)
                'Modifica giugno 2016
                UpdateToolbarState(index_, iobj)

            End If

            ' The error display is refreshed last, after the grid, toolbar and animation state are
            ' all in place.
            UpdateErrorDisplay(index_, iobj, False)
        End Sub
    End Module
End Namespace
