' Loads one calibration object (a table) into its calibration's editor grid. It reads the object,
' sizes the shared display arrays from its two breakpoint counts, and writes index headers into
' row 0 and column 0. It then fills the body from the calibration's flat zero-based array,
' starting at the object's start address and scaling each raw value for display. The same raw
' values go into both Vettore_visualizzato and Vettore_default, so the grid starts with no
' differences. Afterwards it colors the filter grid, resets animation, comparison and label state,
' and sets which toolbar buttons show.
Imports System.Windows.Forms
Imports BRISATIXBaseClassLibrary.BRISATIXGridView
Imports GallaNor
Imports LandaVik.LorneNex
Imports LandaVik.CommonModule
Imports BRISATIXCommLibrary.CommFunc
Imports BRISATIXBaseClassLibrary.CommonModule
Imports BRISATIXBaseClassLibrary.ChartClasses
Imports BRISATIXBaseClassLibrary
Imports App.State
Imports App.Data
Imports App.Highlight
Imports CalibrationGrid
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' indice selects both the calibration and its editor, and indice_oggetto selects the entry in
    ''' OGGETTI_ARRAY. Passing inizializzaGriglia as True skips only ResetMemoMatrix and
    ''' UpdateToolbarState at the end.
    ''' </summary>
    Public Sub LoadObjectIntoGrid3(ByVal indice As Integer, ByVal indice_oggetto As Integer, Optional ByVal inizializzaGriglia As Boolean = False)
        Dim RealText As String = ""
        Dim rr As Integer
        Dim ValoreHEX As UInt64
        Dim ValoreINTDEC As Double
        Dim i As Integer
        Dim totCol_temp As Integer
        Dim totRow_temp As Integer
        Dim Lettura_pronta As Boolean = True

        ' True exactly when MaxIterations equals 1.
        ApplicationState.CalibrationEditors(indice).Grid_Filter.ProtonicReversal = (ApplicationState.MaxIterations = 1)

        HideGridFilter(indice)
        SetBp3dLabel(indice, False, "", "")
        ' The vector header row scales with ScaleY; for example, ScaleY 1.5 gives a height of
        ' 37.5.
        ApplicationState.CalibrationEditors(indice).LayOutVettore.RowStyles(0).Height = 25.0F * ApplicationState.ScaleY
        ApplicationState.CalibrationEditors(indice).LayOutVettore.Refresh()

        ' The object is read before its fields are used below. The returned value does not change
        ' what follows: the grid is filled either way.
        If ReadCalibrationObject(indice, indice_oggetto) Then
        End If

        Dim comparisonChanged As Boolean
        With ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto)
            UpdateBpsCount(indice, .Bp2Count, .Bp1Count, .riga(2).Format)
            ResetFilterHeaderHeight(indice)

            ' The display arrays must be sized to the breakpoint counts before any cell is written
            ' into them.
            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, ApplicationState.Calibrations(indice).GridTotRows, ApplicationState.Calibrations(indice).GridTotCols)

            ResetCellValues(indice)
            ColorGridHeaders(indice, indice_oggetto)

            ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON04"), False)

            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON04"))

            ApplicationState.Calibrations(indice).BPModificabileNelVettoreCorrente = False
            Dim modificabileNelVettoreCorrente As Integer = 0
            ' Bp1 headers go in slot (0, rr+1) and hold rr plus ZoomLevel; with ZoomLevel 1, the
            ' first header is 1. CULng raises OverflowException if that sum is negative.
            For rr = 0 To .Bp1Count - 1

                ValoreHEX = CULng(rr + ApplicationState.ZoomLevel)

                ValoreINTDEC = ValoreHEX

                StartupModule.ContentArray.Vettore_visualizzato(indice, 0, rr + 1) = CInt(ValoreHEX)
                StartupModule.ContentArray.Vettore_default(indice, 0, rr + 1) = CInt(ValoreHEX)

                WriteCellValue(indice, 0, rr + 1, ValoreINTDEC, indice_oggetto, 3)

            Next rr

            ' This variable stays 0 throughout, so it adds nothing to the addresses computed
            ' below.
            modificabileNelVettoreCorrente = 0
            ' Bp2 headers mirror the Bp1 loop but go in slot (i+1, 0).
            For i = 0 To .Bp2Count - 1
                ValoreHEX = CULng(i + ApplicationState.ZoomLevel)
                ValoreINTDEC = ValoreHEX

                StartupModule.ContentArray.Vettore_visualizzato(indice, i + 1, 0) = CInt(ValoreHEX)
                StartupModule.ContentArray.Vettore_default(indice, i + 1, 0) = CInt(ValoreHEX)

                WriteCellValue(indice, i + 1, 0, ValoreINTDEC, indice_oggetto, 4)
            Next i

            modificabileNelVettoreCorrente = 0
            For totCol_temp = 1 To .Bp2Count
                For totRow_temp = 1 To .Bp1Count
                    ' The body is stored Bp2 column by column, with Bp1Count entries per column.
                    ' For example, QByte 100, Bp1Count 4, column 2 and row 3 give 100 + 4 + 2 =
                    ' 106.
                    Dim addressInCalibrazioni As Integer = .byte_inizio.QByte + modificabileNelVettoreCorrente
                    addressInCalibrazioni = addressInCalibrazioni + (totCol_temp - 1) * .Bp1Count
                    addressInCalibrazioni = addressInCalibrazioni + (totRow_temp - 1)

                    ' Any failure, such as an address past the end of the array, is logged and
                    ' read as 0, so the remaining cells still fill.
                    Try
                        ValoreHEX = ApplicationState.Calibrations(indice).Calibration_0based_Array(addressInCalibrazioni)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        ValoreHEX = 0
                    End Try

                    ' The display value depends on the format row riga(2), the element size and
                    ' the signedness. The content arrays keep the raw value, and CInt raises
                    ' OverflowException above Int32.MaxValue.
                    ValoreINTDEC = ScaleRawValue(ValoreHEX, .riga(2), .BytesSingolaVar, .Signed)

                    StartupModule.ContentArray.Vettore_visualizzato(indice, totCol_temp, totRow_temp) = CInt(ValoreHEX)
                    StartupModule.ContentArray.Vettore_default(indice, totCol_temp, totRow_temp) = CInt(ValoreHEX)

                    WriteCellValue(indice, totCol_temp, totRow_temp, ValoreINTDEC, indice_oggetto, 2)
                Next totRow_temp
            Next totCol_temp

            ' The corner cell gets the value color and fixed text instead of a header color.
            ApplicationState.CalibrationEditors(indice).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)
            RealText = " #\# "
            ApplicationState.CalibrationEditors(indice).Grid_Filter.SetCelltext(0, 0, RealText, "")

            ' The first coordinate follows the Bp2 axis and the second the Bp1 axis, matching the
            ' content arrays.
            For rr = 1 To .Bp1Count
                ApplicationState.CalibrationEditors(indice).Grid_Filter.SetFilteredCellBackColor(0, rr, COLORE_INTESTAZIONI)
            Next rr
            For rr = 1 To .Bp2Count
                ApplicationState.CalibrationEditors(indice).Grid_Filter.SetFilteredCellBackColor(rr, 0, COLORE_INTESTAZIONI)
            Next rr
            For totCol_temp = 1 To .Bp2Count
                For totRow_temp = 1 To .Bp1Count
                    ApplicationState.CalibrationEditors(indice).Grid_Filter.SetFilteredCellBackColor(totCol_temp, totRow_temp, COLORE_VALORI)
                Next totRow_temp
            Next totCol_temp
            ' Marks the object as loaded.
            .GiaLetto = True

        End With
        SetBpsInEditPhase(indice, False)
        ' The array view is switched on only when the vector flag is not set.
        If Not IsVectorFlagSet(indice) Then
            SetArrayCalibrationView(indice, True)
        End If

        UpdateObjectLabel(indice, indice_oggetto)

        ' Scrolls the grid back to the first Bp2 column.
        ApplicationState.CalibrationEditors(indice).Grid_Filter.SetFirstDisplayedBp2(1)

        GridCalibration.RefreshBreakpointVisibility(indice, indice_oggetto, True, False)
        ' Clears the record of which object was modified, since this one was just loaded.
        ApplicationState.Calibrations(indice).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarButtons(indice, indice_oggetto)

        ' These fixed settings come after UpdateToolbarButtons, so they override anything it set
        ' for these items.
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON11"), False)
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON12"), True)
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON13"), True)
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON14"), True)
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is shown unless the calibration is read-only, but it always starts disabled.
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(indice).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(indice).SetToolbarItemEnable(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON03"), False)
        ' Zeroing the first row and column collapses that part of Grid_layout.
        ApplicationState.CalibrationEditors(indice).Grid_layout.RowStyles(0).Height = 0
        ApplicationState.CalibrationEditors(indice).Grid_layout.ColumnStyles(0).Width = 0
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON26"), False)
        ApplicationState.CalibrationEditors(indice).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice).ToolStripVettore.Items("BUTTON40"), False)
        ' Animation is turned off and marked unavailable until a reference is set up again.
        ApplicationState.Calibrations(indice).extern_animation_referenceOK = False

        UpdateTableRowHeight(indice)
        SetAnimationActive(indice, False)
        SetAnimationAvailable(indice, False)
        CalibrationCommands.RefreshButtonVisibility(indice)
        UpdateChartLayout(indice, indice_oggetto)

        ' Clears the last found breakpoint positions and the variable sources of animation
        ' channels 0 to 2. These would otherwise still point at the previous object.
        ApplicationState.Calibrations(indice).LastBp2_trovato = 0
        ApplicationState.Calibrations(indice).LastBp1_trovato = 0
        ApplicationState.Calibrations(indice).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(indice).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(indice).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        ' The chart layout is refreshed a second time, after the animation channels have been
        ' reset.
        UpdateChartLayout(indice, indice_oggetto)
        ColorizeComparison(indice, True, comparisonChanged, False)

        ' Clears the stored X data for slots 1 and 2 and resets the corner cell's color entry.
        ApplicationState.Calibrations(indice).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(indice).LastDatoX_Grid(2) = ""
        StartupModule.ContentArray.Vettore_colori(indice, 0, 0) = COLORE_VALORI

        ' During grid initialization, the memo matrix and toolbar state are left as they are.
        If Not inizializzaGriglia Then
            ResetMemoMatrix(indice)
            UpdateToolbarState(indice, indice_oggetto)
        End If

        ' The error display is refreshed last, once every cell and control is in place.
        UpdateErrorDisplay(indice, indice_oggetto, False)

    End Sub


End Module
End Namespace
