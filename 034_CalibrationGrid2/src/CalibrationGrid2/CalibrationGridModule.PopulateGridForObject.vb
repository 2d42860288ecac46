' Loads one table object of a calibration page into that page's grid editor and keeps the page's
' shared ContentArray matrices in step with it. PopulateGridForObject works through consecutive
' 2-byte slots that start at byte_inizio.QByte. It reads an optional 3D scalar first, then the Bp1
' breakpoints, then the Bp2 breakpoints, then the Bp2-by-Bp1 values, and a running slot offset
' carries each section on to the next. Each raw value is scaled for display, and the raw integer
' is stored in both the display matrix and the default matrix. After filling, the routine resets
' toolbar, animation, comparison and memo state. SplitIntToBytes splits an integer into a high and
' a low byte, and ColorGridHeaders assigns header and value colours.
Imports App.Data
Imports App.Highlight
Imports App.State.ApplicationState
Imports BpGridLayout
Imports CalibrationGrid
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports IxneLor

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' ActualPageNumber indexes both Calibrations and CalibrationEditors, and IndiceCorrente
    ''' selects the object in OGGETTI_ARRAY. When BlinkingMode is True, only the memo matrix reset
    ''' and the toolbar state update at the end are skipped.
    ''' </summary>
    Public Sub PopulateGridForObject(ByVal ActualPageNumber As Integer, _
                                     ByVal IndiceCorrente As Integer, _
                                     Optional ByVal BlinkingMode As Boolean = False)

        Dim ret1 As ULong
        ' Passed unchanged to every ReadValueFromBytes call in this routine.
        Dim LeggiSubito As Boolean = True

        ' ProtonicReversal is True only when MaxIterations equals 1, and it later decides which
        ' axis name comes first in the corner cell.
        CalibrationEditors(ActualPageNumber).Grid_Filter.ProtonicReversal = (MaxIterations = 1)

        HideGridFilter(ActualPageNumber)
        SetBp3dLabel(ActualPageNumber, False, "", "") ' x nascondere tutto e mettere gli zeri
        ' 0 * ScaleY is always 0, so the first layout row is collapsed whatever the scale.
        CalibrationEditors(ActualPageNumber).LayOutVettore.RowStyles(0).Height = 0 * ScaleY
        CalibrationEditors(ActualPageNumber).LayOutVettore.Refresh()

        ' Must run before the With block, because the counts, riga formats and start byte used
        ' below come from the object it reads.
        ReadCalibrationObject(ActualPageNumber, IndiceCorrente)
        ClearAnimationChannels(ActualPageNumber)

        Dim nomeRiferimentoBp1 As String
        Dim nomeRiferimentoBp2 As String
        Dim confrontoEseguito As Boolean

        With Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente)

            ' aggiorna gli indici per le dimensioni della tabella
            UpdateBpsCount(ActualPageNumber, .Bp2Count, .Bp1Count, .riga(2).Format)

            ResetFilterHeaderHeight(ActualPageNumber)

            ' Sizes the display arrays from the two breakpoint counts before any cell is written
            ' into them.
            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, Calibrations(ActualPageNumber).GridTotRows, Calibrations(ActualPageNumber).GridTotCols)
            ResetCellValues(ActualPageNumber)
            ' Colours are assigned before any values are written, so headers keep their colour
            ' even for an object smaller than the previous one.
            ColorGridHeaders(ActualPageNumber, IndiceCorrente)
            ' 137 modificabile solo se non in read only
            CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON04"), Not (Calibrations(ActualPageNumber).BasicCalibrationInfo.ReadOnlyFlag))

            HighlightHelper.ClearHighlight(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON04"))

            ' Set unconditionally on every load, whatever the read-only flag.
            Calibrations(ActualPageNumber).BPModificabileNelVettoreCorrente = True

            ' Running offset in 2-byte slots from byte_inizio.QByte; each section below starts
            ' where the previous one ended.
            Dim deltaOFFESTetaXSottoTabellaError As Integer = 0
            Dim CustNumRowX As Integer
            Dim Numero As Double


            ' A 3D object stores one extra scalar ahead of the breakpoints. CustNumRowX is still 0
            ' and the offset is still 0 here, so the scalar is read from QByte itself.
            If .ThreeD_type Then

                If Not ReadValueFromBytes(ActualPageNumber, Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente), .byte_inizio.QByte + (CustNumRowX + deltaOFFESTetaXSottoTabellaError) * 2, Calibrations(ActualPageNumber).BasicCalibrationInfo.Devicename, Calibrations(ActualPageNumber).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), ret1, LeggiSubito) Then
                End If

                ' The scalar uses the riga(1) format; Bp1 uses riga(3), Bp2 uses riga(4), and
                ' table values use riga(2).
                Numero = CDbl(ScaleRawValue(ret1,
                                            .riga(1),
                                            .BytesSingolaVar,
                                            .Signed))


                CalibrationEditors(ActualPageNumber).Grid_Filter.Top = FormAndControlModule.TwipsToPixelsY(CalibrationEditors(ActualPageNumber), Calibrations(ActualPageNumber).GPaneltop)
                Dim s As String = .riga(1).VarName & " :"

                SetBp3dLabel(ActualPageNumber, True, s, FORMATTA_VALORE(Numero, .riga(1).Format))

                ' Fills the "cdesc" group cell with the object description in the current language
                ' (LanguageIndex + 1), followed by the same name and value shown in the label.
                UpdateGroupCellText(ActualPageNumber, _
                                    IndiceCorrente, _
                                    "cdesc", _
                                    .DescrizioneOggetto(LanguageIndex + 1) & " - " & .riga(1).VarName & " :" & FORMATTA_VALORE(Numero, .riga(1).Format), _
                                    Nothing)


                CalibrationEditors(ActualPageNumber).LayOutVettore.RowStyles(0).Height = 0 * ScaleY
                CalibrationEditors(ActualPageNumber).LayOutVettore.Refresh()

                ' Moves every later read one slot forward, past the scalar.
                deltaOFFESTetaXSottoTabellaError = 1

            End If


            ' 1 - lettura

            For CustNumRowX = 0 To .Bp1Count - 1

                ' Bp1 breakpoint CustNumRowX sits in slot offset + CustNumRowX. For example, a
                ' non-3D object with Bp1Count 4 reads bytes QByte+0, +2, +4 and +6.
                If Not ReadValueFromBytes(ActualPageNumber, _
                    Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente), _
                    .byte_inizio.QByte + (CustNumRowX + deltaOFFESTetaXSottoTabellaError) * 2, _
                    Calibrations(ActualPageNumber).BasicCalibrationInfo.Devicename, _
                    Calibrations(ActualPageNumber).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                    ret1, LeggiSubito) Then
                End If

                Numero = CDbl(ScaleRawValue(ret1, _
                                            .riga(3), _
                                            .BytesSingolaVar, _
                                            .Signed))


                ' gvetore_visualizzato =one based
                StartupModule.ContentArray.Vettore_visualizzato(ActualPageNumber, 0, CustNumRowX + 1) = CInt(ret1)
                ' Bp1 breakpoints go into row 0, columns 1..Bp1Count, because index 0 on each axis
                ' is reserved for the headers. Writing the same raw value into the default matrix
                ' gives later comparisons a baseline.
                StartupModule.ContentArray.Vettore_default(ActualPageNumber, 0, CustNumRowX + 1) = CInt(ret1)

                ' visualizza anche il valore
                WriteCellValue(ActualPageNumber, _
                               0, _
                               CustNumRowX + 1, _
                               Numero, _
                               IndiceCorrente, _
                               3)

            Next

            ' The Bp2 section starts right after the Bp1 section. For example, a 3D object with
            ' Bp1Count 4 starts Bp2 at slot 5.
            deltaOFFESTetaXSottoTabellaError = deltaOFFESTetaXSottoTabellaError + .Bp1Count

            ' 2 - lettura

            For CustNumRowX = 0 To .Bp2Count - 1


                ' Bp2 breakpoints fill column 0, rows 1..Bp2Count, which mirrors the Bp1 row.
                If Not ReadValueFromBytes(ActualPageNumber, _
                    Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente), _
                    .byte_inizio.QByte + (CustNumRowX + deltaOFFESTetaXSottoTabellaError) * 2, _
                    Calibrations(ActualPageNumber).BasicCalibrationInfo.Devicename, _
                    Calibrations(ActualPageNumber).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                    ret1, LeggiSubito) Then
                End If

                Numero = CDbl(ScaleRawValue(ret1, _
                                            .riga(4), _
                                            .BytesSingolaVar, _
                                            .Signed))

                ' assegno il valore anche al vettore dato x visualizzato
                StartupModule.ContentArray.Vettore_visualizzato(ActualPageNumber, CustNumRowX + 1, 0) = CInt(ret1)
                StartupModule.ContentArray.Vettore_default(ActualPageNumber, CustNumRowX + 1, 0) = CInt(ret1)

                ' visualizza anche il valore
                WriteCellValue(ActualPageNumber, _
                               CustNumRowX + 1, _
                               0, _
                               Numero, _
                               IndiceCorrente, _
                               4)

            Next

            ' The offset now points at the first table value.
            deltaOFFESTetaXSottoTabellaError = deltaOFFESTetaXSottoTabellaError + .Bp2Count

            ' 3 - lettura bp

            Dim riga As Integer
            Dim colonna As Integer


            For colonna = 1 To .Bp2Count


                For riga = 1 To .Bp1Count


                    ' Values are stored as one block of Bp1Count slots per Bp2 column. For
                    ' example, a non-3D object with Bp1Count 3 and Bp2Count 2 has an offset of 5,
                    ' so colonna 2, riga 3 gives 5 + 3 + 2 = 10, which is byte QByte+20.
                    Dim indicebyte As Integer = deltaOFFESTetaXSottoTabellaError

                    indicebyte = indicebyte + (colonna - 1) * .Bp1Count
                    indicebyte = indicebyte + (riga - 1)


                    If Not ReadValueFromBytes(ActualPageNumber, _
                        Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente), _
                        .byte_inizio.QByte + (indicebyte) * 2, _
                        Calibrations(ActualPageNumber).BasicCalibrationInfo.Devicename, _
                        Calibrations(ActualPageNumber).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                        ret1, LeggiSubito) Then
                    End If

                    Numero = CDbl(ScaleRawValue(ret1, _
                                                .riga(2), _
                                                .BytesSingolaVar, _
                                                .Signed))

                    ' gvetore_visualizzato =one based
                    StartupModule.ContentArray.Vettore_visualizzato(ActualPageNumber, colonna, riga) = CInt(ret1)
                    ' The first index is the Bp2 position and the second is the Bp1 position,
                    ' matching the header layout above.
                    StartupModule.ContentArray.Vettore_default(ActualPageNumber, colonna, riga) = CInt(ret1)

                    ' visualizza anche il valore
                    WriteCellValue(ActualPageNumber, _
                                   colonna, _
                                   riga, _
                                   Numero, _
                                   IndiceCorrente, _
                                   2)

                Next
            Next

            ' devo visualizzare anche il testo

            CalibrationEditors(ActualPageNumber).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)

            ' renderlo indipendente da inversioni
            Dim stringa As String
            ' The same corner text follows the axis order the grid is using, so the names match
            ' the headers whichever orientation is active.
            If CalibrationEditors(ActualPageNumber).Grid_Filter.ProtonicReversal Then

                stringa = " " & Trim(.riga(3).VarName) & " \ " & Trim(.riga(4).VarName) & " "

            Else

                stringa = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "

            End If

            CalibrationEditors(ActualPageNumber).Grid_Filter.SetCelltext(0, 0, stringa, "")


            ' Row 0, columns 1..Bp1Count, are the Bp1 header cells.
            For i = 1 To .Bp1Count
                CalibrationEditors(ActualPageNumber).Grid_Filter.SetFilteredCellBackColor(0, i, COLORE_INTESTAZIONI)
            Next

            ' Column 0, rows 1..Bp2Count, are the Bp2 header cells.
            For i = 1 To .Bp2Count
                CalibrationEditors(ActualPageNumber).Grid_Filter.SetFilteredCellBackColor(i, 0, COLORE_INTESTAZIONI)
            Next


            ' Every value cell is repainted in the grid here, because ColorGridHeaders only
            ' records value colours in Vettore_colori.
            For i = 1 To Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente).Bp2Count
                For j = 1 To Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente).Bp1Count
                    CalibrationEditors(ActualPageNumber).Grid_Filter.SetFilteredCellBackColor(i, j, COLORE_VALORI)
                Next
            Next


            ' Marks the object as already loaded.
            .GiaLetto = True
        End With

        SetBpsInEditPhase(ActualPageNumber, False)
        If Not IsVectorFlagSet(ActualPageNumber) Then SetArrayCalibrationView(ActualPageNumber, True)
        UpdateObjectLabel(ActualPageNumber, IndiceCorrente)
        CalibrationEditors(ActualPageNumber).InfoAssiCondivisi.Text = ""
        CalibrationEditors(ActualPageNumber).Grid_Filter.SetFirstDisplayedBp2(1)
        GridCalibration.RefreshBreakpointVisibility(ActualPageNumber, IndiceCorrente, True, False)
        ' Cleared on each load, so no object counts as modified right after it is shown.
        Calibrations(ActualPageNumber).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarButtons(ActualPageNumber, IndiceCorrente)

        CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON11"), False)
        CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON12"), True)
        CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON13"), True)
        CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON14"), True)
        CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is shown unless the calibration is read-only, but it stays disabled until the
        ' next line changes that.
        CalibrationEditors(ActualPageNumber).SetToolbarItemVisibility(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON03"), Not Calibrations(ActualPageNumber).BasicCalibrationInfo.ReadOnlyFlag)
        CalibrationEditors(ActualPageNumber).SetToolbarItemEnable(CalibrationEditors(ActualPageNumber).ToolStripVettore.Items("BUTTON03"), False)

        nomeRiferimentoBp1 = Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente).riga(3).ReferenceChannelStatTabOFactoryName
        nomeRiferimentoBp2 = Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente).riga(4).ReferenceChannelStatTabOFactoryName

        ' In VB, And binds tighter than Or. The test therefore reads TabelType = 0 Or (TabelType =
        ' 1 And both reference names are valid And the object is not 3D). Because neither operator
        ' short-circuits, both name checks run even when TabelType is 0.
        If Calibrations(ActualPageNumber).BasicCalibrationInfo.TabelType = 0 Or _
           Calibrations(ActualPageNumber).BasicCalibrationInfo.TabelType = 1 And _
           Calibrations(ActualPageNumber).ECTCommObj.StoElfNameValidoRigido(Calibrations(ActualPageNumber).CanaliAnimazioni(1).DbMisBasePuro_get(), nomeRiferimentoBp1) And _
           Calibrations(ActualPageNumber).ECTCommObj.StoElfNameValidoRigido(Calibrations(ActualPageNumber).CanaliAnimazioni(1).DbMisBasePuro_get(), nomeRiferimentoBp2) And _
           Not Calibrations(ActualPageNumber).OGGETTI_ARRAY(IndiceCorrente).ThreeD_type Then

            ' Both branches set the flag before recomputing the row height and button visibility,
            ' since those helpers run after it.
            Calibrations(ActualPageNumber).extern_animation_referenceOK = True
            UpdateTableRowHeight(ActualPageNumber)
            SetAnimationActive(ActualPageNumber, True)
            SetAnimationAvailable(ActualPageNumber, True)
            CalibrationCommands.RefreshButtonVisibility(ActualPageNumber)

        Else

            Calibrations(ActualPageNumber).extern_animation_referenceOK = False
            UpdateTableRowHeight(ActualPageNumber)
            SetAnimationActive(ActualPageNumber, False)
            SetAnimationAvailable(ActualPageNumber, False)
            CalibrationCommands.RefreshButtonVisibility(ActualPageNumber)

        End If

        ' Clears the last breakpoints found and reinitialises the variable sources of animation
        ' channels 0 to 2, so no state from the previous object carries over.
        Calibrations(ActualPageNumber).LastBp2_trovato = 0
        Calibrations(ActualPageNumber).LastBp1_trovato = 0
        Calibrations(ActualPageNumber).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        Calibrations(ActualPageNumber).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        Calibrations(ActualPageNumber).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        UpdateChartLayout(ActualPageNumber, IndiceCorrente)
        ColorizeComparison(ActualPageNumber, True, confrontoEseguito, False)

        ' Empties the remembered X data for both grid axes.
        Calibrations(ActualPageNumber).LastDatoX_Grid(1) = ""
        Calibrations(ActualPageNumber).LastDatoX_Grid(2) = ""
        ' The corner cell gets the value colour, matching the grid corner painted above;
        ' ColorGridHeaders leaves this cell alone.
        StartupModule.ContentArray.Vettore_colori(ActualPageNumber, 0, 0) = COLORE_VALORI

        If Not BlinkingMode Then
            ResetMemoMatrix(ActualPageNumber)
            UpdateToolbarState(ActualPageNumber, IndiceCorrente)
        End If

        ' Runs in every mode, including blinking mode.
        UpdateErrorDisplay(ActualPageNumber, IndiceCorrente, False)

    End Sub

    ''' <summary>
    ''' Splits QByte into two bytes by using Mod 256 for the low byte and division by 256 for the
    ''' high byte. For example, 1000 gives a low byte of 232 and a high byte of 3, stored as {3,
    ''' 232} when unsigned and {232, 3} when signed. ByteArray needs at least two elements.
    ''' </summary>
    Public Sub SplitIntToBytes(ByRef QByte As Integer, _
                               ByRef ByteArray() As Byte, _
                               ByVal IsSigned As Boolean, _
                               ByRef OutOfBounds As Boolean)

        OutOfBounds = False

        ' A negative QByte gives a negative remainder, and CByte rejects it with an
        ' OverflowException.
        Dim LowByte As Byte = CByte(QByte Mod 256)
        Dim dblDouble1 As Double
        dblDouble1 = (QByte - LowByte) / 256
        ' Anything above 65535 gives a high part over 255. For example, 65536 gives 256, which
        ' sets OutOfBounds and leaves ByteArray unchanged.
        If (dblDouble1 > 255) Then
            OutOfBounds = True 'La variabile esce dal range possibile
        Else
            Dim HighByte As Byte = CByte((QByte - LowByte) / 256)

            If Not IsSigned Then
                ByteArray(0) = HighByte
                ByteArray(1) = LowByte
            Else
                ByteArray(0) = LowByte
                ByteArray(1) = HighByte
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks every cell from (0,0) to (Bp2Count, Bp1Count) of the object. Header cells are coloured
    ''' both in Vettore_colori and in the grid, while value cells are coloured only in
    ''' Vettore_colori. Index is never changed, despite being ByRef.
    ''' </summary>
    Public Sub ColorGridHeaders(ByRef Index As Integer, _
                                ByVal indnevron As Integer)


        For i = 0 To Calibrations(Index).OGGETTI_ARRAY(indnevron).Bp2Count


            For j = 0 To Calibrations(Index).OGGETTI_ARRAY(indnevron).Bp1Count

                ' The corner cell is skipped here; callers colour it themselves.
                If (i = 0 And j = 0) Then
                Else
                    If ((i = 0) Or (j = 0)) Then

                        ' Header cells also get black text.
                        StartupModule.ContentArray.Vettore_colori(Index, i, j) = COLORE_INTESTAZIONI
                        CalibrationEditors(Index).Grid_Filter.SetFilteredCellForeColor(i, j, Color.Black)
                        CalibrationEditors(Index).Grid_Filter.SetFilteredCellBackColor(i, j, COLORE_INTESTAZIONI)

                    Else

                        ' The grid's value cells are not repainted here, so callers paint them.
                        StartupModule.ContentArray.Vettore_colori(Index, i, j) = COLORE_VALORI

                    End If
                End If

            Next
        Next

    End Sub

End Module
End Namespace
