' Loads a one-dimensional calibration vector into a device's filter grid. The selected object
' supplies the values and the object at its Bp1SharedAxes_Index supplies the breakpoint axis. Each
' raw value read from the device bytes is scaled for display and also kept as a 32-bit pattern in
' both the displayed and default content arrays. The grid is filled first. Toolbar buttons,
' layout, labels, animation availability and the last-found breakpoint state are reset afterwards,
' and the memo matrix and toolbar state are reset only when the caller does not pass
' noFindOggDaElenco.
Imports System.Math
Imports Nevron.Chart
Imports TalvaLor
Imports ECTCalibratioManager
Imports Remotable32AgentInterface
Imports RemotableChartValueGetSetInterface
Imports ECTDbClassLibrary
Imports ECTCommClassLibrary
Imports ECTTree
Imports ECTChartWithFreeFloatingGrids
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports App.State
Imports App.Data
Imports App.Highlight
Imports BpGridLayout
Imports CalibrationGrid

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
#Region "find obj"
    ''' <summary>
    ''' MemoPannelloSelezionato indexes Calibrations(device).OGGETTI_ARRAY, and that object's
    ''' Bp1SharedAxes_Index selects the object whose breakpoints fill row 0. Passing
    ''' noFindOggDaElenco as True keeps the memo matrix and skips the UpdateToolbarState call at the
    ''' end.
    ''' </summary>
    Public Sub LoadCalibrationGrid(ByVal device As Integer, MemoPannelloSelezionato As Integer, Optional noFindOggDaElenco As Boolean = False)

        Dim riga1 As String
        Dim k As Integer
        Dim ValVarD As Double
        Dim LL2idrif_of As Integer
        Dim vero As Boolean = True
        Dim item1, item2 As OggettoDescrittoreClassFromDatabase

        ' ProtonicReversal is True only when PageIndex is 1 and False on every other page.
        CalibrationEditors(device).Grid_Filter.ProtonicReversal = (PageIndex = 1)
        HideGridFilter(device)
        SetBp3dLabel(device, False, "", "")
        CalibrationEditors(device).LayOutVettore.RowStyles(0).Height = 25.0F * ScaleY
        CalibrationEditors(device).LayOutVettore.Refresh()

        item1 = Calibrations(device).OGGETTI_ARRAY(MemoPannelloSelezionato)
        ' The shared-axis object is read only when the selected object itself was read
        ' successfully and its shared index is not -1.
        If ReadCalibrationObject(device, MemoPannelloSelezionato) Then
            If item1.Bp1SharedAxes_Index > -1 Then ReadCalibrationObject(device, item1.Bp1SharedAxes_Index)
        End If
        item2 = Calibrations(device).OGGETTI_ARRAY(item1.Bp1SharedAxes_Index)

        Dim txtvar As String
        Dim varexists As Boolean

        With item1
            UpdateBpsCount(device, 1, .Bp1Count, .riga(2).Format)
            ResetFilterHeaderHeight(device)

            CalibrationEditors(device).Grid_Filter.SetFilteredCellBackColor(0, 0, LorneNex.COLORE_VALORI)
            ' Column 0 of each row holds a header padded with one space on each side: row 0 shows
            ' the axis name from riga(3) and row 1 shows the value name from riga(2).
            riga1 = " " & Trim(.riga(3).VarName) & " "
            CalibrationEditors(device).Grid_Filter.SetCelltext(0, 0, riga1, "")
            CalibrationEditors(device).Grid_Filter.SetFilteredCellBackColor(1, 0, LorneNex.COLORE_VALORI)
            riga1 = " " & Trim(.riga(2).VarName) & " "
            CalibrationEditors(device).Grid_Filter.SetCelltext(1, 0, riga1, "")

            ' The displayed vector is sized to Bp1Count before any cell is written below.
            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, Calibrations(device).GridTotRows, Calibrations(device).GridTotCols)

            ResetCellValues(device)
            ColorGridHeaders(device, MemoPannelloSelezionato)

            CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON04"), False)
            HighlightHelper.ClearHighlight(CalibrationEditors(device).ToolStripVettore.Items("BUTTON04"))
            Calibrations(device).BPModificabileNelVettoreCorrente = False

            SetBp3dLabel(device, False, "", "")
            CalibrationEditors(device).LayOutVettore.RowStyles(0).Height = 25.0F * ScaleY
            CalibrationEditors(device).LayOutVettore.Refresh()

            CalibrationEditors(device).Grid_Filter.Top = FormAndControlModule.TwipsToPixelsY(CalibrationEditors(device), Calibrations(device).GPaneltop)

            Dim rawValue As ULong
            ' Row 0 reads the k-th breakpoint at byte_inizio.QByte + k * BytesSingolaVar of the
            ' shared-axis object. For example, a start of 100 with 2-byte variables puts k = 3 at
            ' 106. A failed read stores 0, and grid columns are 1-based, hence k + 1.
            For k = 0 To item2.Bp1Count - 1
                If Not ReadValueFromBytes(device, item2, item2.byte_inizio.QByte + k * item2.BytesSingolaVar, Calibrations(device).BasicCalibrationInfo.Devicename, Calibrations(device).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), rawValue, vero) Then
                    rawValue = 0
                End If
                ValVarD = ScaleRawValue(rawValue, item2.riga(3), item2.BytesSingolaVar, item2.Signed)
                ' The ULong raw value is stored as its low 32-bit pattern in an Integer.
                StartupModule.ContentArray.Vettore_visualizzato(device, 0, k + 1) = RawToInt32(rawValue)
                StartupModule.ContentArray.Vettore_default(device, 0, k + 1) = RawToInt32(rawValue)
                WriteCellValue(device, 0, k + 1, ValVarD, MemoPannelloSelezionato, 3)
            Next

            LL2idrif_of = 0
            ' Row 1 (values) reads one value every BytesSingolaVar bytes from the main object's
            ' own start offset, with LL2idrif_of fixed at 0.
            For k = 0 To .Bp1Count - 1
                ' The Try keeps an exception on one column from aborting the loop; that column
                ' gets 0 and the next one is read.
                Try
                    If Not ReadValueFromBytes(device, item1, .byte_inizio.QByte + k * .BytesSingolaVar + LL2idrif_of, Calibrations(device).BasicCalibrationInfo.Devicename, Calibrations(device).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), rawValue, vero) Then rawValue = 0
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    rawValue = 0
                End Try
                ValVarD = ScaleRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed)
                StartupModule.ContentArray.Vettore_visualizzato(device, 1, k + 1) = RawToInt32(rawValue)
                StartupModule.ContentArray.Vettore_default(device, 1, k + 1) = RawToInt32(rawValue)
                WriteCellValue(device, 1, k + 1, ValVarD, MemoPannelloSelezionato, 2)
            Next

            ' Column 0 holds the headers, so the coloring covers columns 1 to Bp1Count: the header
            ' color for the breakpoint row and the values color for the value row.
            For k = 1 To .Bp1Count
                CalibrationEditors(device).Grid_Filter.SetFilteredCellBackColor(0, k, LorneNex.COLORE_INTESTAZIONI)
            Next
            For k = 1 To .Bp1Count
                CalibrationEditors(device).Grid_Filter.SetFilteredCellBackColor(1, k, LorneNex.COLORE_VALORI)
            Next

            ' GiaLetto is set only after both rows have been filled.
            .GiaLetto = True
        End With

        SetBpsInEditPhase(device, False)
        ' The array view is switched on only when the device's vector flag is not already set.
        If Not IsVectorFlagSet(device) Then SetArrayCalibrationView(device, True)
        UpdateChartLayout(device, MemoPannelloSelezionato)
        UpdateObjectLabel(device, MemoPannelloSelezionato)

        ' The shared-axes label reads "axis name=identifier", taking the shared-axis object's
        ' identifier at LanguageIndex + 1.
        CalibrationEditors(device).InfoAssiCondivisi.Text = Trim(item1.riga(3).VarName) & "=" & item2.DisplayIdentifierOggetto(LanguageIndex + 1)
        CalibrationEditors(device).Grid_Filter.SetFirstDisplayedBp1(1)
        GridCalibration.RefreshBreakpointVisibility(device, MemoPannelloSelezionato, True, False)
        Calibrations(device).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarButtons(device, MemoPannelloSelezionato)

        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON11"), False)
        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON12"), False)
        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON13"), False)
        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON14"), False)
        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON21"), False)
        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON03"), Not Calibrations(device).BasicCalibrationInfo.ReadOnlyFlag)
        CalibrationEditors(device).SetToolbarItemEnable(CalibrationEditors(device).ToolStripVettore.Items("BUTTON03"), False)

        ' Setting the first row height and first column width of Grid_layout to zero collapses
        ' that row and column for the vector view.
        CalibrationEditors(device).Grid_layout.RowStyles(0).Height = 0.0F
        CalibrationEditors(device).Grid_layout.ColumnStyles(0).Width = 0.0F

        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON26"), False)
        CalibrationEditors(device).SetToolbarItemVisibility(CalibrationEditors(device).ToolStripVettore.Items("BUTTON40"), False)

        txtvar = item2.riga(3).ReferenceChannelStatTabOFactoryName
        ' txtvar starts as the shared-axis object's reference channel name and is then passed
        ' through ResolveReferenceChannelName with the selected object and row 3.
        txtvar = ResolveReferenceChannelName(item1, 3, txtvar)

        ' And binds tighter than Or here. Table type 0 always enables animation, table type 1
        ' enables it only when StoElfNameValidoRigido accepts txtvar, and every other type takes
        ' the Else branch.
        If Calibrations(device).BasicCalibrationInfo.TabelType = 0 Or Calibrations(device).BasicCalibrationInfo.TabelType = 1 And Calibrations(device).ECTCommObj.StoElfNameValidoRigido(Calibrations(device).CanaliAnimazioni(1).DbMisBasePuro_get(), txtvar) Then
            ' The selected object's row 3 is replaced by the shared-axis object's row 3, so
            ' animation uses the axis object's reference data.
            item1.riga(3) = item2.riga(3)
            Calibrations(device).extern_animation_referenceOK = True
            UpdateTableRowHeight(device)
            SetAnimationActive(device, True)
            SetAnimationAvailable(device, True)
            CalibrationCommands.RefreshButtonVisibility(device)
        Else
            Calibrations(device).extern_animation_referenceOK = False
            UpdateTableRowHeight(device)
            SetAnimationActive(device, False)
            SetAnimationAvailable(device, False)
            CalibrationCommands.RefreshButtonVisibility(device)
        End If

        ' The last-found breakpoints and the sources of animation channels 0 to 2 are cleared, so
        ' no lookup from a previously loaded object carries over.
        Calibrations(device).LastBp2_trovato = 0
        Calibrations(device).LastBp1_trovato = 0
        Calibrations(device).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        Calibrations(device).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        Calibrations(device).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        UpdateChartLayout(device, MemoPannelloSelezionato)
        ColorizeComparison(device, True, varexists, False)

        ' The stored last X values are cleared, and cell (0,0) of the color array is reset to the
        ' values color.
        Calibrations(device).LastDatoX_Grid(1) = ""
        Calibrations(device).LastDatoX_Grid(2) = ""
        StartupModule.ContentArray.Vettore_colori(device, 0, 0) = LorneNex.COLORE_VALORI

        If Not noFindOggDaElenco Then
            ResetMemoMatrix(device)
            UpdateToolbarState(device, MemoPannelloSelezionato)
        End If

        UpdateErrorDisplay(device, MemoPannelloSelezionato, False)

    End Sub

    ''' <summary>
    ''' Keeps only the low 32 bits of the raw value and reinterprets them as a signed Integer. Any
    ''' higher bits are dropped, so &amp;H100000005 becomes 5.
    ''' </summary>
    Private Function RawToInt32(ByVal value As ULong) As Integer
        Dim low As UInteger = CUInt(value And &HFFFFFFFFUL)
        ' Patterns above Integer.MaxValue wrap to negative values by subtracting 2^32. For
        ' example, &HFFFFFFFF is 4294967295, which becomes -1, and &H80000000 becomes -2147483648.
        If low > CUInt(Integer.MaxValue) Then Return CInt(CLng(low) - 4294967296L)
        Return CInt(low)
    End Function

#End Region

End Module

End Namespace
