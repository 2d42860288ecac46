' Fills a two-row calibration grid for one selected vector object and sets up the editor around
' it. Row 0 holds breakpoint values read from the object's shared axis, and row 1 holds the
' selected object's own values. Each raw integer is stored in both the displayed and the default
' content arrays, and its scaled value is written to the grid cell. After loading, the editor's
' toolbar, layout, animation channels, chart and comparison colouring are reset to match.
Imports GallaNor
Imports LandaVik
Imports App.State
Imports App.Data
Imports App.Highlight
Imports BpGridLayout
Imports CalibrationGrid

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' e indexes both ApplicationState.Calibrations and CalibrationEditors, and m indexes that
    ''' calibration's OGGETTI_ARRAY. When o is True, the memo matrix reset and toolbar state update
    ''' at the end are skipped.
    ''' </summary>
    Public Sub BuildCalibrationGrid(ByVal e As Integer, ByVal m As Integer, Optional ByVal o As Boolean = False)


        Dim indice_ciclo%
        Dim valore_intero As ULong
        Dim valore_intero_asse As ULong
        Dim s$
        Dim oOggXas_selez As OggettoDescrittoreClassFromDatabase
        Dim OoggXas_varSorgY As OggettoDescrittoreClassFromDatabase
        Dim valore_float#
        Dim colonna_prec%
        Dim bloccata As Boolean
        Dim blocco_set_colori As Boolean

        ' This flag is passed to every ReadValueFromBytes call below.
        blocco_set_colori = True

        ' ProtonicReversal is True only when the application is on page index 1.
        ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = (ApplicationState.PageIndex = 1)

        HideGridFilter(e)

        SetBp3dLabel(e, False, "", "")

        ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles.Item(0).Height = 25 * ApplicationState.ScaleY
        ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()

        ' The object's shared axis is loaded only if reading the selected object itself succeeds
        ' and it has a shared axis index of 0 or more.
        oOggXas_selez = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m) 'asse selezionato

        If ReadCalibrationObject(e, m) Then
            If oOggXas_selez.Bp1SharedAxes_Index > -1 Then
                ReadCalibrationObject(e, oOggXas_selez.Bp1SharedAxes_Index)
            End If
        End If

        ' The rest of the method reads the breakpoints from this object, not from the selected
        ' one.
        OoggXas_varSorgY = ApplicationState.Calibrations(e).OGGETTI_ARRAY(oOggXas_selez.Bp1SharedAxes_Index)

        With oOggXas_selez
            UpdateBpsCount(e, 1, .Bp1Count, .riga(2).Format)

            'INIZIALIZZAZIONE VETTORI     *********************************************************************************************************************************

            ResetFilterHeaderHeight(e)
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)
            ' Column 0 of each row is a header cell holding the trimmed variable name padded with
            ' one space on each side. Row 0 uses riga(3), the axis, and row 1 uses riga(2), the
            ' values.
            s = " " & Trim(.riga(3).VarName) & " "
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, s, "")

            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(1, 0, LandaVik.LorneNex.COLORE_VALORI)
            s = " " & Trim(.riga(2).VarName) & " "
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(1, 0, s, "")

            'IMPOSTAZIONE DEL VETTORE DEFAULT  *******************************************************************************************************

            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, ApplicationState.Calibrations(e).GridTotRows, ApplicationState.Calibrations(e).GridTotCols)

            ' The cells are cleared before either loop writes into them, so values from a
            ' previously shown object do not remain.
            ResetCellValues(e)

            ColorGridHeaders(e, m)

            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

            ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False

            colonna_prec = 0

            ' This loop runs to the axis object's own Bp1Count, while the value loop and colouring
            ' loops below use the selected object's Bp1Count. For example, with QByte 40 and 4
            ' bytes per variable, element 2 is read at 48 and lands in column 3.
            For indice_ciclo = 0 To OoggXas_varSorgY.Bp1Count - 1

                If Not ReadValueFromBytes(e, OoggXas_varSorgY, OoggXas_varSorgY.byte_inizio.QByte + (indice_ciclo * OoggXas_varSorgY.BytesSingolaVar), _
                                                      ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, _
                                                      ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), valore_intero_asse, blocco_set_colori) Then
                    ' A failed read shows as 0 instead of a stale value from the previous
                    ' iteration.
                    valore_intero_asse = 0
                End If

                valore_float = ScaleRawValue(valore_intero_asse, OoggXas_varSorgY.riga(3), OoggXas_varSorgY.BytesSingolaVar, OoggXas_varSorgY.Signed)

                ' The raw integer, not the scaled float, goes into both the displayed and the
                ' default arrays, so they start equal. Column indices are shifted by one because
                ' column 0 is the header.
                StartupModule.ContentArray.Vettore_visualizzato(e, 0, indice_ciclo + 1) = CInt(valore_intero_asse)
                StartupModule.ContentArray.Vettore_default(e, 0, indice_ciclo + 1) = CInt(valore_intero_asse)

                WriteCellValue(e, 0, indice_ciclo + 1, valore_float, m, 3)

            Next indice_ciclo

            colonna_prec = 0

            For indice_ciclo = 0 To .Bp1Count - 1

                ' colonna_prec is 0 here, so each value is BytesSingolaVar bytes after the previous
                ' one. With 2 bytes per element, element 4 is at QByte + 8.
                If Not ReadValueFromBytes(e, oOggXas_selez, .byte_inizio.QByte + ((indice_ciclo + colonna_prec) * .BytesSingolaVar), _
                                                      ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, _
                                                      ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), valore_intero, blocco_set_colori) Then
                    valore_intero = 0
                End If
                valore_float = ScaleRawValue(valore_intero, .riga(2), .BytesSingolaVar, .Signed)
                StartupModule.ContentArray.Vettore_visualizzato(e, 1, CInt(indice_ciclo + 1)) = CInt(valore_intero) 'memoria del vettore visualizzato
                StartupModule.ContentArray.Vettore_default(e, 1, CInt(indice_ciclo + 1)) = CInt(valore_intero)
                WriteCellValue(e, 1, (indice_ciclo + 1), valore_float, m, 2)

            Next indice_ciclo
            ' Row 0 breakpoint cells take the header colour and row 1 cells take the values
            ' colour, across columns 1 to Bp1Count.
            For indice_ciclo = 1 To .Bp1Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, indice_ciclo, LandaVik.LorneNex.COLORE_INTESTAZIONI)
            Next
            For indice_ciclo = 1 To .Bp1Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(1, indice_ciclo, LandaVik.LorneNex.COLORE_VALORI)
            Next
            ' The object is marked as already read.
            .GiaLetto = True
        End With

        SetBpsInEditPhase(e, False)

        If Not IsVectorFlagSet(e) Then
            SetArrayCalibrationView(e, True)

        End If
        UpdateObjectLabel(e, m)
        ' The shared-axis label shows the axis variable name, "=", and the axis object's
        ' identifier for the current language, which sits at LanguageIndex + 1.
        ApplicationState.CalibrationEditors(e).InfoAssiCondivisi.Text = Trim(oOggXas_selez.riga(3).VarName) & "=" & OoggXas_varSorgY.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

        ' Scrolling starts at column 1, so the header column is not the first breakpoint shown.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(1)
        GridCalibration.RefreshBreakpointVisibility(e, m, True, False)
        ' The grid is freshly loaded, so the modified-object memo is cleared.
        ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarButtons(e, m)

        '-----------------------------------------
        '   GESTIONE COMANDI
        'comando apri tabella
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), True)
        'comando chiudi tabella
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), False)
        'comando add col and row
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), False)
        'comando delete col and row
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), False)
        'comando export NON PRESENTE PER LE VARIABILI DISCRETE
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)
        'comando save
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        ' Save is visible unless the calibration is read-only, but it starts disabled because
        ' nothing has been edited yet.
        ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)
        ' Row 0 and column 0 of Grid_layout are collapsed to zero size.
        ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0
        ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles.Item(0).Width = 0

        'comando valoresta
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON26"), False)
        'comando Combo  VAR
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

        Dim s_app$
        ' The reference channel name comes from the axis object's row 3, and is then resolved
        ' against the selected object's row 3.
        s_app = OoggXas_varSorgY.riga(3).ReferenceChannelStatTabOFactoryName
        s_app = ResolveReferenceChannelName(oOggXas_selez, 3, s_app)

        ' VB's Or and And do not short-circuit, so StoElfNameValidoRigido is evaluated even when
        ' TabelType is 0. Animation is enabled for TabelType 0, or for TabelType 1 when that name
        ' check passes.
        If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Or (ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 And ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), s_app)) Then
            ' On success, the selected object's row 3 descriptor is replaced by the axis object's
            ' row 3 descriptor.
            oOggXas_selez.riga(3) = OoggXas_varSorgY.riga(3)

            ' Both branches run the same four calls in the same order, differing only in the True
            ' or False they pass.
            ApplicationState.Calibrations(e).extern_animation_referenceOK = True

            UpdateTableRowHeight(e)

            SetAnimationActive(e, True)

            SetAnimationAvailable(e, True)

            CalibrationCommands.RefreshButtonVisibility(e)
        Else
            ApplicationState.Calibrations(e).extern_animation_referenceOK = False

            UpdateTableRowHeight(e)

            SetAnimationActive(e, False)

            SetAnimationAvailable(e, False)

            CalibrationCommands.RefreshButtonVisibility(e)
        End If

        ' The chart layout is updated here and again after the three animation channel sources are
        ' initialized.
        UpdateChartLayout(e, m)

        ' The last-found breakpoint positions restart at 0 for the new grid.
        ApplicationState.Calibrations(e).LastBp2_trovato = 0
        ApplicationState.Calibrations(e).LastBp1_trovato = 0


        ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        UpdateChartLayout(e, m)
        ' bloccata is never assigned in this method, so it carries its default False into this
        ' call.
        ColorizeComparison(e, True, bloccata, False)

        ' The cached grid X values are cleared.
        ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""

        '------------------------------------------------------------------------
        '                           inseriti per colorare la tabella
        StartupModule.ContentArray.Vettore_colori(e, 0, 0) = LandaVik.LorneNex.COLORE_VALORI

        If Not o Then
            ResetMemoMatrix(e)
            UpdateToolbarState(e, m)
        End If
        ' The error display is updated whether or not o is set.
        UpdateErrorDisplay(e, m, False)


    End Sub



End Module
End Namespace
