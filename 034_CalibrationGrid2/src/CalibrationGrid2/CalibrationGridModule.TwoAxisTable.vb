' Loads a two-axis calibration table into the filter grid of one calibration editor, chosen by
' editor index e and object index m. The main object is read first, then its two shared-axis
' objects. The first axis fills header row 0, the second fills header column 0, and the table body
' fills rows 1..Bp2Count by columns 1..Bp1Count. Each cell keeps its raw integer in both the
' displayed and default arrays of StartupModule.ContentArray, and its scaled value goes into the
' grid. Afterwards the labels, colours, toolbar, shared-axis text, animation availability and
' chart layout are refreshed.
Imports LandaVik.LorneNex
Imports GallaNor
Imports GallaNor.MID_Function_GNR
Imports GallaNor.CommonModuleAC
Imports IxneLor.FormAndControlModule
Imports ECTBaseClassLibrary.ECTAnimationClass
Imports ECTBaseClassLibrary.ElementCommon
Imports Nevron.Presentation.RichText
Imports ECTDbClassLibrary.MID_DB
Imports App.State
Imports App.Data
Imports App.Highlight
Imports BpGridLayout
Imports CalibrationGrid


Namespace CalibrationGrid2
Partial Module CalibrationGridModule


    ''' <summary>
    ''' e indexes both ApplicationState.CalibrationEditors and ApplicationState.Calibrations, and m
    ''' indexes that calibration's OGGETTI_ARRAY. Refresh_Filter defaults to False, and only then
    ''' are the memo matrix and toolbar state reset at the end.
    ''' </summary>
    Public Sub LoadTwoAxisTable(ByVal e As Integer, ByVal m As Integer, Optional ByVal Refresh_Filter As Boolean = False)

        ' Passed unchanged to every ReadValueFromBytes call below, including the reads of the
        ' two-dimensional body.
        Dim Vettore_Monodimensionale As Boolean = True
        ' Stores a Boolean comparison: True only when MaxIterations is exactly 1. It later decides
        ' the order of the two axis names in the corner cell.
        ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = ApplicationState.MaxIterations = 1
        HideGridFilter(e)
        SetBp3dLabel(e, False, "", "")
        ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 25.0F * ApplicationState.ScaleY
        ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()
        Dim oggetto_descrittore As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)
        ' The reads are chained. The first axis object is read only if the main object read
        ' succeeds, and the second axis only if the first axis read also succeeds. An index of -1
        ' means there is no shared axis.
        If ReadCalibrationObject(e, m) Then
            If CType(oggetto_descrittore, OggettoDescrittoreClass).Bp1SharedAxes_Index > -1 Then
                If ReadCalibrationObject(e, CType(oggetto_descrittore, OggettoDescrittoreClass).Bp1SharedAxes_Index) Then
                    If CType(oggetto_descrittore, OggettoDescrittoreClass).Bp2SharedAxes_Index > -1 Then
                        ReadCalibrationObject(e, CType(oggetto_descrittore, OggettoDescrittoreClass).Bp2SharedAxes_Index)
                    End If
                End If
            End If
        End If

        Dim descrittore_riga_bp1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(CType(oggetto_descrittore, OggettoDescrittoreClass).Bp1SharedAxes_Index)
        Dim descrittore_riga_bp2 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(CType(oggetto_descrittore, OggettoDescrittoreClass).Bp2SharedAxes_Index)

        Dim bpReference As String
        Dim bp2Reference As String
        Dim lOCK_CONTROL As Boolean

        With oggetto_descrittore

            ' Bp2Count is passed before Bp1Count, matching the grid layout of Bp2Count rows by
            ' Bp1Count columns.
            UpdateBpsCount(e, .Bp2Count, .Bp1Count, .riga(2).Format)
            ResetFilterHeaderHeight(e)
            ' Sizes the displayed arrays before any cell below is written into them.
            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, ApplicationState.Calibrations(e).GridTotRows, ApplicationState.Calibrations(e).GridTotCols)
            ResetCellValues(e)

            ColorGridHeaders(e, m)

            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

            Dim i As Integer
            Dim nome As String
            Dim campo1_byte As ULong
            Dim scale_factor As Double
            Dim byte_da_prelevare, vettore_index As Integer


            ' Breakpoints start out as not editable for this table.
            ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False
            SetBp3dLabel(e, False, "", "")

            ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 25.0F * ApplicationState.ScaleY
            ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()


            ' GPaneltop is held in twips and is converted to pixels here for the grid's top
            ' position.
            ApplicationState.CalibrationEditors(e).Grid_Filter.Top = TwipsToPixelsY(ApplicationState.CalibrationEditors(e), ApplicationState.Calibrations(e).GPaneltop)


            ' byte_da_prelevare is set to 0 before each loop, but only the body loop adds it into
            ' an offset.
            byte_da_prelevare = 0
            ' Bp1 axis: each value sits at the axis object's own start byte plus i times that
            ' object's entry size. For example, with 2-byte entries, i = 3 reads at start + 6.
            For i = 0 To CType(descrittore_riga_bp1, OggettoDescrittoreClass).Bp1Count - 1

                If Not ReadValueFromBytes(e, descrittore_riga_bp1, CType(descrittore_riga_bp1, OggettoDescrittoreClass).byte_inizio.QByte + i * CType(descrittore_riga_bp1, OggettoDescrittoreClass).BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), campo1_byte, Vettore_Monodimensionale) Then
                    ' A failed read leaves the cell as 0 instead of stopping the load.
                    campo1_byte = 0

                End If

                ' Scaling uses the main object's riga(3) row, entry size and sign flag, not those
                ' of the axis object.
                scale_factor = ScaleRawValue(campo1_byte, .riga(3), .BytesSingolaVar, .Signed)
                ' Displayed and default values start equal, so the default keeps the as-loaded raw
                ' value for later comparison.
                StartupModule.ContentArray.Vettore_visualizzato(e, 0, i + 1) = RawToInt32(campo1_byte)
                StartupModule.ContentArray.Vettore_default(e, 0, i + 1) = RawToInt32(campo1_byte)
                WriteCellValue(e, 0, i + 1, scale_factor, m, 3)

            Next i

            byte_da_prelevare = 0
            ' The Bp2 axis is stored as a one-dimensional vector, so its length is the axis
            ' object's own Bp1Count.
            For i = 0 To CType(descrittore_riga_bp2, OggettoDescrittoreClass).Bp1Count - 1

                If Not ReadValueFromBytes(e, descrittore_riga_bp2, CType(descrittore_riga_bp2, OggettoDescrittoreClass).byte_inizio.QByte + i * CType(descrittore_riga_bp2, OggettoDescrittoreClass).BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), campo1_byte, Vettore_Monodimensionale) Then
                    campo1_byte = 0

                End If

                ' Bp2 axis values scale with riga(4) and fill column 0, rows 1 onward.
                scale_factor = ScaleRawValue(campo1_byte, .riga(4), .BytesSingolaVar, .Signed)
                StartupModule.ContentArray.Vettore_visualizzato(e, i + 1, 0) = RawToInt32(campo1_byte)
                StartupModule.ContentArray.Vettore_default(e, i + 1, 0) = RawToInt32(campo1_byte)
                WriteCellValue(e, i + 1, 0, scale_factor, m, 4)

            Next i
            byte_da_prelevare = 0
            For i = 1 To .Bp2Count
                For k = 1 To .Bp1Count
                    ' byte_da_prelevare is still 0 here. Entries are row-major with Bp1Count per
                    ' row, BytesSingolaVar bytes each, so with Bp1Count = 8 and 2-byte entries, row
                    ' 3 and column 2 give start + (16 + 1) * 2 = start + 34.
                    vettore_index = .byte_inizio.QByte + byte_da_prelevare
                    vettore_index += (i - 1) * .Bp1Count * .BytesSingolaVar
                    vettore_index += (k - 1) * .BytesSingolaVar
                    Try
                        ' Any exception from the read is logged through SuperDebugPrint and
                        ' handled like a failed read, with the cell value set to 0.
                        If Not ReadValueFromBytes(e, oggetto_descrittore, vettore_index, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), campo1_byte, Vettore_Monodimensionale) Then campo1_byte = 0
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        campo1_byte = 0
                    End Try
                    ' Body cells scale with riga(2), the same row whose Format was passed to
                    ' UpdateBpsCount.
                    scale_factor = ScaleRawValue(campo1_byte, .riga(2), .BytesSingolaVar, .Signed)

                    StartupModule.ContentArray.Vettore_visualizzato(e, i, k) = RawToInt32(campo1_byte)

                    StartupModule.ContentArray.Vettore_default(e, i, k) = RawToInt32(campo1_byte)
                    WriteCellValue(e, i, k, scale_factor, m, 2)
                Next
            Next
            ' Cell (0,0) is the corner cell, and it is coloured like a value cell, not a header.
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)

            ' riga(3) holds the Bp1 axis name and riga(4) holds the Bp2 name. With
            ' ProtonicReversal set, the corner reads " bp1 \ bp2 ", otherwise " bp2 \ bp1 ".
            If ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal Then
                nome = " " & Trim(.riga(3).VarName) & " \ " & Trim(.riga(4).VarName) & " "
            Else
                nome = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
            End If

            ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, nome, "")


            ' Header row 0 covers columns 1..Bp1Count, and header column 0 covers rows
            ' 1..Bp2Count.
            For i = 1 To .Bp1Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, i, COLORE_INTESTAZIONI)
            Next
            For i = 1 To .Bp2Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(i, 0, COLORE_INTESTAZIONI)
            Next


            For k = 1 To .Bp2Count
                For j = 1 To .Bp1Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(k, j, COLORE_VALORI)
                Next
            Next

            ' Marks the main object as already read.
            .GiaLetto = True
        End With

        SetBpsInEditPhase(e, False)
        ' The array view is switched on only when the vector flag is not set.
        If Not IsVectorFlagSet(e) Then
            SetArrayCalibrationView(e, True)
        End If
        UpdateObjectLabel(e, m)
        ' Builds the text "bp1Var=axis1Id ; bp2Var=axis2Id". The LanguageIndex + 1 offset selects
        ' the identifier for the current language.
        ApplicationState.CalibrationEditors(e).InfoAssiCondivisi.Text = Trim(oggetto_descrittore.riga(3).VarName) & "=" & CType(descrittore_riga_bp1, OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) & " ; " & Trim(oggetto_descrittore.riga(4).VarName) & "=" & CType(descrittore_riga_bp2, OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(1)
        GridCalibration.RefreshBreakpointVisibility(e, m, True, False)
        ' Clears the index of the last modified object for this calibration.
        ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarButtons(e, m)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is shown only for writable calibrations, but it always starts disabled.
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)
        ' A zero height for row 0 and a zero width for column 0 collapse that row and column of
        ' Grid_layout.
        ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height = 0
        ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON26"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

        ' Each axis takes its reference channel name from the axis object's riga(3). The name is
        ' then passed through ResolveReferenceChannelName with the main object and its row (3 or
        ' 4).
        bpReference = descrittore_riga_bp1.riga(3).ReferenceChannelStatTabOFactoryName
        bpReference = ResolveReferenceChannelName(oggetto_descrittore, 3, bpReference)
        bp2Reference = descrittore_riga_bp2.riga(3).ReferenceChannelStatTabOFactoryName
        bp2Reference = ResolveReferenceChannelName(oggetto_descrittore, 4, bp2Reference)


        'Verifico il secondo asse bp2
        If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 And ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), bpReference) And ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), bp2Reference) Then
            ' This branch runs when TabelType is 0, or when TabelType is 1 and both reference
            ' names pass StoElfNameValidoRigido, because And binds tighter than Or. Since these
            ' are non-short-circuit operators, both validity checks run even when TabelType is 0.
            ' The main object's axis rows are then replaced by each axis object's riga(3), so
            ' later reads of riga(3) and riga(4) on it see those rows.
            oggetto_descrittore.riga(3) = descrittore_riga_bp1.riga(3)
            oggetto_descrittore.riga(4) = descrittore_riga_bp2.riga(3)
            ApplicationState.Calibrations(e).extern_animation_referenceOK = True
            UpdateTableRowHeight(e)
            SetAnimationActive(e, True)
            SetAnimationAvailable(e, True)
            CalibrationCommands.RefreshButtonVisibility(e)
        Else
            ' Without valid references, external animation is marked as unavailable and turned
            ' off.
            ApplicationState.Calibrations(e).extern_animation_referenceOK = False
            UpdateTableRowHeight(e)
            SetAnimationActive(e, False)
            SetAnimationAvailable(e, False)
            CalibrationCommands.RefreshButtonVisibility(e)
        End If


        ' The chart layout is updated once before and once after the three animation channel
        ' sources are re-initialized.
        UpdateChartLayout(e, m)
        ' The last found breakpoint positions on both axes restart at 0.
        ApplicationState.Calibrations(e).LastBp2_trovato = 0
        ApplicationState.Calibrations(e).LastBp1_trovato = 0

        ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
        UpdateChartLayout(e, m)

        ' lOCK_CONTROL is never assigned above, so it still holds the Boolean default of False
        ' when it is passed here.
        ColorizeComparison(e, True, lOCK_CONTROL, False)

        ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""

        ' Records the corner cell's colour in the colour array, matching the grid colour set
        ' earlier.
        StartupModule.ContentArray.Vettore_colori(e, 0, 0) = COLORE_VALORI

        ' A filter refresh keeps the existing memo matrix and toolbar state.
        If Not Refresh_Filter Then
            ResetMemoMatrix(e)
            UpdateToolbarState(e, m)
        End If

        UpdateErrorDisplay(e, m, False)

    End Sub
End Module
End Namespace
