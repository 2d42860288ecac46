' Fills a two-dimensional calibration map editor. It loads the selected object and its two
' shared-axis objects, reads raw values from the calibration bytes, and writes scaled values into
' the grid, while keeping unscaled copies in ContentArray's displayed and default arrays. The
' first axis fills row 0 across, the second axis fills column 0 down, and the map cells fill rows
' 1..Bp2Count and columns 1..Bp1Count. It then colours and labels the grid and sets toolbar items.
' Last, it uses the axes' reference channel names, resolved through ResolveReferenceChannelName,
' to decide whether animation is offered.
Imports GallaNor
Imports App.State
Imports App.Data
Imports App.Highlight
Imports CalibrationGrid
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
#Region "Visualizza Calibrazione"

    ''' <summary>
    ''' e indexes both ApplicationState.Calibrations and CalibrationEditors, and m indexes the map
    ''' object inside that calibration's OGGETTI_ARRAY. Passing o as True leaves out the memo reset
    ''' and the toolbar state update at the end.
    ''' </summary>
    Public Sub LoadCalibrationGrid2(ByVal e As Integer, ByVal m As Integer, Optional ByVal o As Boolean = False)

        Dim Riga0String As String = ""
        Dim x As ULong
        Dim ivValore As Double
        Dim COUNT As Integer
        Dim TargetByteIndex As Integer
        Dim AssumeUserSelection As Boolean = True
        Dim i As Integer
        ' This assigns a comparison result, not a value. The grid's axis order is reversed only
        ' when MaxIterations equals 1, and that choice later sets the order of the names in the
        ' corner cell.
        ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = ApplicationState.MaxIterations = 1

        HideGridFilter(e)
        SetBp3dLabel(e, False, "", "")

        ' The header row is 25 units tall, multiplied by the vertical scale factor, so at ScaleY
        ' 1.5 it is 37.5.
        ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 25.0F * ApplicationState.ScaleY

        ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()

        ' Legge la dimensione degli assi condivisi
        Dim MyObj As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)

        ' The reads are nested, so each read happens only if the one before it succeeded. The
        ' second-axis object is never read if the map or the first axis fails, or if the first
        ' axis index is -1.
        If ReadCalibrationObject(e, m) Then
            If MyObj.Bp1SharedAxes_Index > -1 Then
                If ReadCalibrationObject(e, MyObj.Bp1SharedAxes_Index) Then
                    If MyObj.Bp2SharedAxes_Index > -1 Then
                        ReadCalibrationObject(e, MyObj.Bp2SharedAxes_Index)
                    End If
                End If
            End If
        End If

        Dim ObjAxis1 As OggettoDescrittoreClassFromDatabase
        Dim ObjAxis2 As OggettoDescrittoreClassFromDatabase
        ' The axis descriptors are looked up by the stored shared-axis indexes. The loops below
        ' read bytes through these objects, so those objects must have been loaded by the reads
        ' above.
        ObjAxis1 = ApplicationState.Calibrations(e).OGGETTI_ARRAY(MyObj.Bp1SharedAxes_Index)
        ObjAxis2 = ApplicationState.Calibrations(e).OGGETTI_ARRAY(MyObj.Bp2SharedAxes_Index)

        Dim XaxisReference As String
        Dim YaxisReference As String
        Dim ComparisonFlag As Boolean

        ' pulisce il vettore e ne determina la dimensione

        UpdateBpsCount(e, MyObj.Bp2Count, MyObj.Bp1Count, MyObj.riga(2).Format)

        ResetFilterHeaderHeight(e)

        With StartupModule.ContentArray
            ' This sizes the display arrays to Bp2Count data rows by Bp1Count data columns,
            ' together with the calibration's total grid rows and columns.
            .Dimensioni_vettore_visualizzato(MyObj.Bp2Count, MyObj.Bp1Count, ApplicationState.Calibrations(e).GridTotRows, ApplicationState.Calibrations(e).GridTotCols)
        End With

        ResetCellValues(e)

        ColorGridHeaders(e, m)

        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
        HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

        ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False

        ' Disegna valori Bp1 

        COUNT = 0
        ' Each first-axis breakpoint is read at its own start byte plus i times its element size.
        ' A failed read shows as zero, and the value goes into row 0 at column i+1.
        For i = 0 To ObjAxis1.Bp1Count - 1
            Dim AxisValue As ULong
            If Not ReadValueFromBytes(e, ObjAxis1, ObjAxis1.byte_inizio.QByte + i * ObjAxis1.BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), AxisValue, AssumeUserSelection) Then
                AxisValue = 0
            End If

            ' Axis values are scaled with the axis object's row 3 format, while the map cells use
            ' the map's row 2 format.
            ivValore = ScaleRawValue(AxisValue, ObjAxis1.riga(3), ObjAxis1.BytesSingolaVar, ObjAxis1.Signed)

            ' Memorizza valore in ContentArray.Vettore_visualizzato
            StartupModule.ContentArray.Vettore_visualizzato(e, 0, i + 1) = RawToInt32(AxisValue)
            ' Memorizza valore in ContentArray.Vettore_default
            StartupModule.ContentArray.Vettore_default(e, 0, i + 1) = RawToInt32(AxisValue)

            ' The stored arrays keep the raw value, and only the grid cell receives the scaled
            ' value. The last argument, 3, marks the cell as a first-axis cell; 4 and 2 are used
            ' for the second axis and the data cells.
            WriteCellValue(e, 0, i + 1, ivValore, m, 3)

        Next

        ' Resetta il contatore delle cifre visualizzate
        COUNT = 0

        ' Disegna valori Bp2
        For i = 0 To ObjAxis2.Bp1Count - 1
            ' The second axis uses its own Bp1Count as its length and fills column 0 from row 1.
            ' For example, a 6-point axis fills rows 1 to 6.
            Dim AxisValue As ULong
            If Not ReadValueFromBytes(e, ObjAxis2, ObjAxis2.byte_inizio.QByte + i * ObjAxis2.BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), AxisValue, AssumeUserSelection) Then
                AxisValue = 0
            End If

            ivValore = ScaleRawValue(AxisValue, ObjAxis2.riga(3), ObjAxis2.BytesSingolaVar, ObjAxis2.Signed)

            ' Memorizza valore in ContentArray.Vettore_visualizzato
            StartupModule.ContentArray.Vettore_visualizzato(e, i + 1, 0) = RawToInt32(AxisValue)
            ' Memorizza valore in ContentArray.Vettore_default
            StartupModule.ContentArray.Vettore_default(e, i + 1, 0) = RawToInt32(AxisValue)

            WriteCellValue(e, i + 1, 0, ivValore, m, 4)

        Next

        ' Disegna valori della tabella
        COUNT = 0
        Dim Bp2Row As Integer
        Dim Bp1Col As Integer
        ' In this loop COUNT is still 0, so the address depends only on the row, the column and
        ' the element size.
        For Bp2Row = 1 To MyObj.Bp2Count

            For Bp1Col = 1 To MyObj.Bp1Count

                ' BytesSingolaVar array slots per cell, row-major by Bp2 then Bp1, from byte_inizio.
                ' For example, with QByte=100, Bp1Count=8 and 2-byte cells, row 2 column 3 gives
                ' 100 + (1*8 + 2)*2 = 120.
                TargetByteIndex = (MyObj.byte_inizio.QByte + COUNT) + ((Bp2Row - 1) * MyObj.Bp1Count + (Bp1Col - 1)) * MyObj.BytesSingolaVar

                ' A failed read is shown as the scaled value of zero, and an exception is logged
                ' first, so the rest of the grid still loads.
                Try
                    ' The Try also catches exceptions from the address and device lookups, not
                    ' only from the byte read.
                    If Not ReadValueFromBytes(e, MyObj, TargetByteIndex, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), x, AssumeUserSelection) Then
                        x = 0
                    End If

                Catch ex As Exception

                    CommonModuleAC.SuperDebugPrint(ex.Message)

                    x = 0

                End Try

                ivValore = ScaleRawValue(x, MyObj.riga(2), MyObj.BytesSingolaVar, MyObj.Signed)

                ' A raw ULong above Integer.MaxValue keeps its bit pattern. The displayed and
                ' default copies start out identical.
                StartupModule.ContentArray.Vettore_visualizzato(e, Bp2Row, Bp1Col) = RawToInt32(x)
                StartupModule.ContentArray.Vettore_default(e, Bp2Row, Bp1Col) = RawToInt32(x)

                WriteCellValue(e, Bp2Row, Bp1Col, ivValore, m, 2)

            Next
        Next

        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)

        ' The corner label reads "row3 \ row4" when reversed and "row4 \ row3" otherwise. Trim
        ' removes padding from the stored variable names.
        If ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal Then
            Riga0String = " " + Trim(MyObj.riga(3).VarName) + " \ " + Trim(MyObj.riga(4).VarName) + " "
        Else
            Riga0String = " " + Trim(MyObj.riga(4).VarName) + " \ " + Trim(MyObj.riga(3).VarName) + " "
        End If
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, Riga0String, "")

        ' Colora l'intestazione delle colonne e delle righe
        For c2 As Integer = 1 To MyObj.Bp1Count
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, c2, LandaVik.LorneNex.COLORE_INTESTAZIONI)
        Next
        For c2 As Integer = 1 To MyObj.Bp2Count
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(c2, 0, LandaVik.LorneNex.COLORE_INTESTAZIONI)
        Next

        ' Colora i valori Dati
        For bp2 As Integer = 1 To MyObj.Bp2Count
            For bp1 As Integer = 1 To MyObj.Bp1Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(bp2, bp1, LandaVik.LorneNex.COLORE_VALORI)
            Next
        Next

        ' Marking the object as read happens after the grid is filled, so it does not depend on
        ' whether the cell reads succeeded.
        MyObj.GiaLetto = True

        SetBpsInEditPhase(e, False)

        If Not IsVectorFlagSet(e) Then
            SetArrayCalibrationView(e, True)
        End If

        UpdateObjectLabel(e, m)

        ' Each axis is shown as the map's row name followed by the axis object's identifier. The
        ' language index is offset by one when it indexes DisplayIdentifierOggetto.
        ApplicationState.CalibrationEditors(e).InfoAssiCondivisi.Text = Trim(MyObj.riga(3).VarName) + "=" + ObjAxis1.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) + " ; " + Trim(MyObj.riga(4).VarName) + "=" + ObjAxis2.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

        ' This scrolls the grid back to the first data row, and the next call refreshes which
        ' breakpoint rows and columns are visible.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(1)

        ' make appear Bp2 e Bp1 values
        GridCalibration.RefreshBreakpointVisibility(e, m, True, False)

        ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarButtons(e, m)

        ' Toolbar
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)
        ' Setting the first row and column of Grid_layout to zero size collapses them for this
        ' view.
        ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height = 0.0F
        ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0.0F
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON26"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

        ' Each name starts from the axis object's row 3 reference channel. If that is empty, it
        ' can fall back to the map's own row 3 (X) or row 4 (Y) name.
        XaxisReference = ObjAxis1.riga(3).ReferenceChannelStatTabOFactoryName
        XaxisReference = ResolveReferenceChannelName(MyObj, 3, XaxisReference)
        YaxisReference = ObjAxis2.riga(3).ReferenceChannelStatTabOFactoryName
        YaxisReference = ResolveReferenceChannelName(MyObj, 4, YaxisReference)

        ' VB's And and Or do not short-circuit, so both StoElfNameValidoRigido checks run even
        ' when TabelType is 0. Animation is enabled for type 0, or for type 1 only when both
        ' reference names pass the check.
        If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 _
            Or (ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1) And (
                ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), XaxisReference) _
                And ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), YaxisReference)
                ) Then
            ' This happens only on the enabled branch: the map's axis rows are overwritten with
            ' the axis objects' row 3 descriptors, after the corner and info labels have already
            ' been built from the old rows.
            MyObj.riga(3) = ObjAxis1.riga(3)
            MyObj.riga(4) = ObjAxis2.riga(3)

            ' Both branches follow the same order. The reference flag is set first, then the row
            ' height is updated, then the animation state is set, and the button visibility is
            ' refreshed last, so the refresh sees the new state.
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

        ' The chart layout is updated both before and after the three animation channel sources
        ' are re-initialised.
        UpdateChartLayout(e, m)

        ApplicationState.Calibrations(e).LastBp2_trovato = 0
        ApplicationState.Calibrations(e).LastBp1_trovato = 0

        ' Serve per ripristinare i valori di default
        ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        UpdateChartLayout(e, m)

        ColorizeComparison(e, True, ComparisonFlag, False)

        ' Clearing the last X values for grids 1 and 2, like the zeroed last-found breakpoints
        ' above, means the next lookup does not reuse results from a previously shown object.
        ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""

        StartupModule.ContentArray.Vettore_colori(e, 0, 0) = LandaVik.LorneNex.COLORE_VALORI

        ' When o is True, the memo matrix and toolbar state from before stay in place.
        If Not o Then
            ResetMemoMatrix(e)
            UpdateToolbarState(e, m)
        End If

        ' The error display is refreshed last, after every cell has been written.
        UpdateErrorDisplay(e, m, False)

    End Sub

    ''' <summary>
    ''' Funzione che ritorna il nome del canale di riferimento.
    ''' </summary>
    Private Function ResolveReferenceChannelName(ByVal e As OggettoDescrittoreClassFromDatabase, ByVal m As Integer, ByVal o As String) As String

        ' nuovo codice per la gestione degli asse condivisi
        If EvneZa.ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then

            ' A name is replaced only when the feature check passes, the incoming name is empty,
            ' and the object's row m has a non-empty name. In every other case the input comes
            ' back unchanged.
            If o = "" Then
                If e.riga(m).ReferenceChannelStatTabOFactoryName <> "" Then
                    o = e.riga(m).ReferenceChannelStatTabOFactoryName
                End If
            End If

        End If

        ' The result can still be an empty string, and then the validity checks in
        ' LoadCalibrationGrid2 receive it as it is.
        Return o

    End Function

#End Region

End Module
End Namespace
