' Fills one calibration editor's grid with the table of a single calibration object, then sets up
' the editor's toolbar, layout and animation state around it. ReadCalibrationObject runs first,
' and the With block then sizes the displayed arrays from the object's two breakpoint counts. It
' writes breakpoint headers as plain indices offset by ApplicationState.ZoomLevel, then reads each
' data cell from memory and scales it. Each raw value goes into both Vettore_visualizzato and
' Vettore_default, so the shown and default arrays start out identical after every load.
Imports ECTSList2

Imports ECT1402COMMRO
Imports TorriRix
Imports LandaVik
Imports ECTSBRWLibrary
Imports IxneLor

Imports App.State
Imports App.Data
Imports App.Highlight
Imports CalibrationGrid
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule



#Region "Load Calibration"
    ''' <summary>
    ''' e indexes both ApplicationState.Calibrations and CalibrationEditors, and m picks the object
    ''' in that calibration's OGGETTI_ARRAY. Passing True for disabilita_aggiornamento_grafici skips
    ''' only the memo matrix reset and the toolbar state update at the end; every other step still
    ''' runs.
    ''' </summary>
    Public Sub LoadObjectIntoGrid(ByVal e As Integer, ByVal m As Integer, Optional ByVal disabilita_aggiornamento_grafici As Boolean = False)

        Dim risp As Boolean
        Dim DispTitle As String
        Dim in_use As Boolean
        Dim i As Integer, j As Integer
        Dim valore As ULong
        Dim rValue As Double

        Dim offset_ind, offset As Integer
        ' numero bytes di una variabile (calcolati in base al tipo)
        Dim ActAddr As Boolean = True

        ' Recomputed on every load: ProtonicReversal is True only when MaxIterations equals 1.
        ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = (ApplicationState.MaxIterations = 1)

        Call HideGridFilter(e)

        Call SetBp3dLabel(e, False, "", "")


        'Attivo Grid Editor
        ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 25 * ApplicationState.ScaleY
        ' Refresh applies the first-row height set just above, 25 times ScaleY, so a scale of 2
        ' gives 50.
        ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()

        ' Must run before the With block, which reads the object's counts, format row, start byte
        ' and cell size.
        Call ReadCalibrationObject(e, m)


        With ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)
            '1) TIPO clib
            Call UpdateBpsCount(e, .Bp2Count, .Bp1Count, .riga(2).Format)

            Call ResetFilterHeaderHeight(e)
            'determino la dim vettori caricati e visualizzati
            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, ApplicationState.Calibrations(e).GridTotRows, ApplicationState.Calibrations(e).GridTotCols)
            ' Cell values are reset only after the displayed dimensions have been set from the two
            ' counts.
            Call ResetCellValues(e)


            Call ColorGridHeaders(e, m)
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
            Call HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

            ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False
            offset_ind = 0
            ' Bp1 headers fill row 0, columns 1 to Bp1Count, with index plus ZoomLevel: with
            ' ZoomLevel 3 and Bp1Count 4 they read 3, 4, 5, 6. The same value goes into both
            ' arrays and, unscaled, onto the grid.
            For i = 0 To .Bp1Count - 1

                Dim valoreBp1 As ULong = i + ApplicationState.ZoomLevel
                rValue = valoreBp1
                StartupModule.ContentArray.Vettore_visualizzato(e, 0, i + 1) = valoreBp1
                StartupModule.ContentArray.Vettore_default(e, 0, i + 1) = valoreBp1

                Call WriteCellValue(e, 0, i + 1, rValue, m, 3)
            Next

            offset_ind = 0
            ' Bp2 headers mirror the Bp1 loop but fill column 0, rows 1 to Bp2Count, and pass 4
            ' instead of 3 to WriteCellValue.
            For i = 0 To .Bp2Count - 1

                'se corretto può essere convertito in uinteger
                Dim valoreBp2 As ULong = i + ApplicationState.ZoomLevel
                rValue = valoreBp2
                StartupModule.ContentArray.Vettore_visualizzato(e, i + 1, 0) = valoreBp2
                StartupModule.ContentArray.Vettore_default(e, i + 1, 0) = valoreBp2
                Call WriteCellValue(e, i + 1, 0, rValue, m, 4)
            Next

            offset_ind = 0

            ' j walks rows (Bp2) and i walks columns (Bp1), both from 1, so data cell (j, i) lines
            ' up with the headers written in row 0 and column 0.
            For j = 1 To .Bp2Count
                For i = 1 To .Bp1Count
                    offset = offset_ind
                    offset += (j - 1) * .Bp1Count 'offset riga precedenti
                    offset += (i - 1) 'offset riga corrente

                    ' Cells are stored row by row, BytesSingolaVar bytes apart, from byte_inizio. With
                    ' Bp1Count = 8, j = 3 and i = 5, offset = 2*8 + 4 = 20, so with two-byte cells the
                    ' read starts 40 bytes past the table start.
                    risp = ReadValueFromBytes(e, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), .byte_inizio.QByte + offset * .BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), valore, ActAddr)
                    ' A failed read does not stop the load; the cell shows 0 and both arrays hold
                    ' 0, so the grid is still fully populated.
                    If Not risp Then valore = 0
                    ' Only the grid text is scaled through the format row; the arrays below keep
                    ' the raw memory value.
                    rValue = ScaleRawValue(valore, .riga(2), .BytesSingolaVar, .Signed)
                    StartupModule.ContentArray.Vettore_visualizzato(e, j, i) = valore
                    StartupModule.ContentArray.Vettore_default(e, j, i) = valore

                    Call WriteCellValue(e, j, i, rValue, m, 2)
                Next i
            Next j


            'inserico label valori in filter grid
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)
            DispTitle = " #\# "
            ' The corner cell (0, 0) gets the fixed title and the value colour, while headers get
            ' the header colour below.
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, DispTitle, "")

            'intestazioni riga
            For i = 1 To .Bp1Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, i, LandaVik.LorneNex.COLORE_INTESTAZIONI)
            Next i
            'intestazioni colonna
            For i = 1 To .Bp2Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(i, 0, LandaVik.LorneNex.COLORE_INTESTAZIONI)
            Next i
            'valori tabella parametri letti
            For j = 1 To ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).Bp2Count
                For i = 1 To ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).Bp1Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(j, i, LandaVik.LorneNex.COLORE_VALORI)
                Next i
            Next j
            ' Marks the object as already read once its whole table has been loaded.
            .GiaLetto = True

        End With

        Call SetBpsInEditPhase(e, False)
        ' Switches to the array view only when the vector flag is not set.
        If Not IsVectorFlagSet(e) Then Call SetArrayCalibrationView(e, True)

        Call UpdateChartLayout(e, m)
        Call UpdateObjectLabel(e, m)
        ' Scrolls the filter grid back to the first Bp2 row for the newly loaded object.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(1)

        Call GridCalibration.RefreshBreakpointVisibility(e, m, True, False)
        ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0

        Call UpdateToolbarButtons(e, m)

        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)

        ' BUTTON03 is shown only for calibrations that are not read-only, and even then it starts
        ' disabled.
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)

        ' Zero row height and zero column width together collapse the axis-direction panel.
        ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height = 0 ' pannello direzione assi diventa invisibile
        ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0

        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON26"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

        ' Animation is fully reset on each load: reference flag cleared, animation inactive and
        ' unavailable, the last found breakpoints set to 0, and the sources of channels 0 to 2
        ' re-initialized.
        ApplicationState.Calibrations(e).extern_animation_referenceOK = False

        Call UpdateTableRowHeight(e)
        Call SetAnimationActive(e, False)
        Call SetAnimationAvailable(e, False)

        Call CalibrationCommands.RefreshButtonVisibility(e)
        ApplicationState.Calibrations(e).LastBp2_trovato = 0
        ApplicationState.Calibrations(e).LastBp1_trovato = 0

        ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        Call UpdateChartLayout(e, m)

        Call ColorizeComparison(e, True, in_use, False)

        ' Clears the last X data shown for entries 1 and 2, so values from the previous object are
        ' not carried over.
        ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""

        ' Keeps the colour array's corner in step with the value colour given to the grid's corner
        ' cell.
        StartupModule.ContentArray.Vettore_colori(e, 0, 0) = LandaVik.LorneNex.COLORE_VALORI

        If Not disabilita_aggiornamento_grafici Then
            Call ResetMemoMatrix(e)
            ' aggiornamento dei pannelli dopo il caricamento
            Call UpdateToolbarState(e, m)
        End If


        ' Runs whatever the value of disabilita_aggiornamento_grafici, so errors are always
        ' refreshed for the loaded object.
        Call UpdateErrorDisplay(e, m, False)
    End Sub
#End Region
End Module
End Namespace
