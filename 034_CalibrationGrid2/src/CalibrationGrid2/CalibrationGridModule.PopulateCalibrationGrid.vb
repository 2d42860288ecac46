' Fills the vector grid for one calibration object. It first resets the filter, header and layout.
' It then reads the object and writes two rows: row 0 gets breakpoint positions and row 1 gets
' scaled values decoded from the calibration bytes. Each raw number is also stored in the
' displayed and default content arrays. Afterwards it colours the cells and resets the toolbar,
' chart, animation and comparison state. ReadCalibrationObject and ReadValueFromBytes gate the
' work: a False result ends the sub at once, and cells already written keep their contents.
Imports App.State
Imports App.Data

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    '''-------------------------------------------------------------------------------
    ''' <summary>
    ''' Fills the vector grid of the selected calibration object with its breakpoints and values.
    ''' </summary>
    ''' <param name="e">Index of the calibration.</param>
    ''' <param name="m">Index of the selected object.</param>
    ''' <param name="o">When True the memo matrix and the toolbar state are left as they are.</param>
    '''-------------------------------------------------------------------------------
    Public Sub PopulateCalibrationGrid(ByVal e As Int32, _
                                       ByVal m As Int32, _
                                       Optional ByVal o As Boolean = False)
        Dim BufferRecord As System.UInt64
        Dim OggettoSingolo As GallaNor.OggettoDescrittoreClassFromDatabase
        Dim a As Int32
        Dim BufferReturned As System.UInt64
        Dim StartOffset As Int32
        Dim cTemp As String
        Dim cSx As Double
        Dim _bool As System.Boolean
        Dim _CodeOperation As System.Boolean = True
        ' ProtonicReversal becomes True only when PageIndex is 1 and False for any other page.
        ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = CType((ApplicationState.PageIndex = 1), Boolean)

        HideGridFilter(e)
        SetBp3dLabel(e, False, "", "")

        ' The header row height follows the vertical scale factor, so a ScaleY of 1.5 gives 37.5
        ' instead of 25.
        ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 25.0F * ApplicationState.ScaleY
        ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()

        ' If the object cannot be read, the sub stops here, after only the filter, label and
        ' header height have been reset.
        If ReadCalibrationObject(e, m) = False Then
            Exit Sub
        End If

        ' OggettoSingolo and objDescriptor take the same array element; objDescriptor is cleared
        ' further down, so the later steps read the object through OggettoSingolo.
        OggettoSingolo = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)

        Dim refChannel As String
        Dim objDescriptor As GallaNor.OggettoDescrittoreClassFromDatabase
        objDescriptor = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)

        ' Axis 1 receives the breakpoint count together with the display format taken from
        ' riga(2).
        UpdateBpsCount(e, 1, CType(objDescriptor, GallaNor.OggettoDescrittoreClass).Bp1Count, CType(objDescriptor.riga(2), GallaNor.RigaClass).Format)

        ResetFilterHeaderHeight(e)

        ' Column 0 of both rows is a header: row 0 shows "#" and row 1 shows the trimmed variable
        ' name of riga(2) padded with spaces.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)
        cTemp = " #"
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, cTemp, "")
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(1, 0, LandaVik.LorneNex.COLORE_VALORI)
        cTemp = " " & Trim(CType(objDescriptor.riga(2), GallaNor.RigaClass).VarName) & " "
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(1, 0, cTemp, "")

        ' inserimento dati all' interno del vettore valori
        StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1,
                                                                   CType(objDescriptor, GallaNor.OggettoDescrittoreClass).Bp1Count,
                                                                   ApplicationState.Calibrations(e).GridTotRows,
                                                                   ApplicationState.Calibrations(e).GridTotCols)

        ' Clears the cell values before the two fill loops below write fresh ones.
        ResetCellValues(e)

        ColorGridHeaders(e, m)

        ' BUTTON04 is hidden with its highlight removed, and breakpoints of this vector are marked
        ' as not editable.
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
        App.Highlight.HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))
        ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False

        StartOffset = 0
        ' Row 0 holds the breakpoint positions offset by ZoomLevel; with ZoomLevel 0 and three
        ' breakpoints, columns 1 to 3 get 0, 1 and 2, because column 0 is the header.
        For a = 0 To (CType(OggettoSingolo, GallaNor.OggettoDescrittoreClass).Bp1Count - 1)
            BufferRecord = a + (ApplicationState.ZoomLevel)
            cSx = CDbl(BufferRecord)
            StartupModule.ContentArray.Vettore_visualizzato(e, 0, a + 1) = CType(BufferRecord, Int32)
            StartupModule.ContentArray.Vettore_default(e, 0, a + 1) = CType(BufferRecord, Int32)
            WriteCellValue(e, 0, a + 1, cSx, m, 3)
        Next


        StartOffset = 0
        For a = 0 To (CType(objDescriptor, GallaNor.OggettoDescrittoreClass).Bp1Count - 1)

            ' Each element is two bytes from the previous one since StartOffset stays 0; with a
            ' start byte of 100, element 3 is read at byte 106.
            If ReadValueFromBytes(e, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), CType(objDescriptor, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + (a + StartOffset) * 2, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), BufferReturned, _CodeOperation) = False Then
                Exit Sub
            End If

            ' Scaling uses riga(2) for the format, plus the element byte size and signedness,
            ' while the arrays keep the unscaled raw number; CType to Int32 throws
            ' OverflowException if that number exceeds Int32.MaxValue.
            cSx = ScaleRawValue(BufferReturned, objDescriptor.riga(2), CType(objDescriptor, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, CType(objDescriptor, GallaNor.OggettoDescrittoreClass).Signed)

            StartupModule.ContentArray.Vettore_visualizzato(e, 1, a + 1) = CType(BufferReturned, Int32)
            StartupModule.ContentArray.Vettore_default(e, 1, a + 1) = CType(BufferReturned, Int32)
            WriteCellValue(e, 1, a + 1, cSx, m, 2)
        Next

        ' colorazione dello sfondo riga

        Dim Count1 As Int32 = CType(objDescriptor, GallaNor.OggettoDescrittoreClass).Bp1Count
        ' Colours run from column 1 to the count inclusive, matching the a + 1 indexing of the
        ' fill loops and leaving the header column as set above.
        For a = 1 To Count1
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, a, LandaVik.LorneNex.COLORE_INTESTAZIONI)
        Next


        Dim Count2 As Int32 = CType(objDescriptor, GallaNor.OggettoDescrittoreClass).Bp1Count
        For a = 1 To Count2
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(1, a, LandaVik.LorneNex.COLORE_VALORI)
        Next

        ' Flags the descriptor as already read before the local reference is dropped.
        CType(objDescriptor, GallaNor.OggettoDescrittoreClass).GiaLetto = True

        objDescriptor = Nothing

        SetBpsInEditPhase(e, False)
        ' The array calibration view is switched on only when IsVectorFlagSet returns False.
        If IsVectorFlagSet(e) = False Then
            SetArrayCalibrationView(e, True)
        End If

        UpdateObjectLabel(e, m)

        ' The shared-axis label pairs the variable name of riga(3) with the object identifier in
        ' the current language; LanguageIndex is shifted by one for this lookup.
        ApplicationState.CalibrationEditors(e).InfoAssiCondivisi.Text = Trim(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(3), GallaNor.RigaClass).VarName) & "=" & CType(OggettoSingolo, GallaNor.OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

        ' Scrolls the grid back so breakpoint 1 is the first one displayed.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(1)


        CalibrationGrid.GridCalibration.RefreshBreakpointVisibility(e, m, True, False)

        ' Setting the memo index to 0 means no object is recorded as modified for this
        ' calibration.
        ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0


        UpdateToolbarButtons(e, m)


        ' BUTTON11 is always shown, and BUTTON03 is visible only for writable calibrations yet
        ' always starts disabled.
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), False)

        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)

        ' Collapses the first row and column of Grid_layout to zero size.
        ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0
        ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles.Item(0).Width = 0


        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON26"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

        refChannel = CType(OggettoSingolo.riga(3), GallaNor.RigaClass).ReferenceChannelStatTabOFactoryName

        ' The animation reference is marked as not valid, and animation is set both inactive and
        ' unavailable before the button visibility is refreshed.
        ApplicationState.Calibrations(e).extern_animation_referenceOK = False
        UpdateTableRowHeight(e)
        SetAnimationActive(e, False)

        SetAnimationAvailable(e, False)

        BpGridLayout.CalibrationCommands.RefreshButtonVisibility(e)


        ' The chart layout is updated twice: once with the previous LastBp values and again after
        ' both are reset to 0.
        UpdateChartLayout(e, m)
        ApplicationState.Calibrations(e).LastBp2_trovato = 0
        ApplicationState.Calibrations(e).LastBp1_trovato = 0

        UpdateChartLayout(e, m)
        ColorizeComparison(e, True, _bool, False)

        ' The last X data strings at indices 1 and 2 are cleared.
        ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""

        ' The top-left colour of the colour array matches the value colour used on the header
        ' cells.
        StartupModule.ContentArray.Vettore_colori(e, 0, 0) = LandaVik.LorneNex.COLORE_VALORI
        ' The memo matrix and toolbar state are reset only for the default call; passing True
        ' keeps them.
        If o = False Then
            ResetMemoMatrix(e)
            UpdateToolbarState(e, m)
        End If

        ' Error display is refreshed last, after all grid and toolbar changes above.
        UpdateErrorDisplay(e, m, False)

    End Sub

End Module
End Namespace
