' Keeps the calibration array editor's grid toolbar, header colours and cell selection in step
' with its 3D surface chart. Toolbar state follows whether the array still matches its stored
' values, and the corner header colour changes to show it. Grid helpers convert between 1-based
' breakpoint numbers and the grid's 0-based row and column indexes. Chart routines place small
' marker watermarks for the selected cells, the edit point and an animated working point, and
' write label text with the current breakpoint values. All chart routines read shared state in
' Dati3d.matrix3d, DisplayState.FormStates(ArrayIndex) and the ChartVar_ fields, and they exit
' early when the 3D view is off or matrix3d's first upper bound is 0.
Imports App.Devices
Imports AppState
Imports Dialogs
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.GraphicsCore

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl
    Implements IDisplayControl


    ''' <summary>
    ''' The two edit buttons are shown only when the form is neither read only nor frozen and
    ''' MinWidth is 1. Whether they are enabled, and the corner header colour, depend on
    ''' Vettore_immutato. The header is repainted only when that colour actually changed.
    ''' </summary>
    Private Sub UpdateToolbarState2()

        ' Set only when Vettore_colori(0, 0, 0) is given a new value, so the closing
        ' SetGridHeaderColor call runs at most once and is skipped when the colour is already
        ' right.
        Dim flag_repaint As Boolean = False

        '------barra toolbar vettore------
        Call SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON08"), Not DisplayState.FormStates(ArrayIndex).Base.ReadOnlyFlag And Not DisplayState.FormStates(ArrayIndex).Frozen And DisplayState.MinWidth = 1)
        Call SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON09"), Not DisplayState.FormStates(ArrayIndex).Base.ReadOnlyFlag And Not DisplayState.FormStates(ArrayIndex).Frozen And DisplayState.MinWidth = 1)

        ' Unchanged array: the corner gets COLORE_VALORI and both buttons are disabled. Changed
        ' array: the corner gets COLORE_MODIFICHE_G and the buttons are enabled only when MinWidth
        ' is 1.
        If Vettore_immutato() Then
            If ArrayContent.Vettore_colori(0, 0, 0) <> LorneNex.COLORE_VALORI Then
                ArrayContent.Vettore_colori(0, 0, 0) = LorneNex.COLORE_VALORI
                flag_repaint = True
            End If
            Call SetToolbarItemEnable(ToolStripVettore.Items("BUTTON08"), False)
            Call SetToolbarItemEnable(ToolStripVettore.Items("BUTTON09"), False)

        Else
            If ArrayContent.Vettore_colori(0, 0, 0) <> LorneNex.COLORE_MODIFICHE_G Then
                ArrayContent.Vettore_colori(0, 0, 0) = LorneNex.COLORE_MODIFICHE_G
                flag_repaint = True
            End If
            Call SetToolbarItemEnable(ToolStripVettore.Items("BUTTON08"), DisplayState.MinWidth = 1)
            Call SetToolbarItemEnable(ToolStripVettore.Items("BUTTON09"), DisplayState.MinWidth = 1)
        End If
        ' BUTTON24's visibility must be set before the separator line below reads it back.
        Call SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON24"), HasSavedState And DisplayState.MinWidth = 1)
        ' The separator is shown when at least one of the four items is visible. BUTTON23 is read
        ' from ToolStripOnLine, while the other three come from ToolStripVettore.
        ToolStripVettore.Items("SEPARATOREMODIFICHE").Visible = GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON08")) Or GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON09")) Or GetToolbarItemVisibility(ToolStripOnLine.Items("BUTTON23")) Or GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON24"))
        Call SetToolbarItemEnable(ToolStripVettore.Items("BUTTON24"), HasSavedState And DisplayState.MinWidth = 1)


        If flag_repaint Then Call SetGridHeaderColor(Grid_New, 0, 0, ArrayContent.Vettore_colori(0, 0, 0))

    End Sub
    ''' <summary>
    ''' Restores the header cell at Lastr_trovato and Lastc_trovato to a black fore colour
    ''' (QBColor(0)) and to its stored back colour from Vettore_colori. Nothing happens when the
    ''' grid is hidden.
    ''' </summary>
    Public Sub Ripristina_colore_ex_breakpoint_attivo_in_Grid()

        If IsGridVisible() Then
            ' Both positions are 1-based. A value of 0, or one past the row or column count, skips
            ' the restore. For example, Lastr_trovato = 0 leaves every header unchanged.
            If DisplayState.FormStates(ArrayIndex).Lastr_trovato > 0 And DisplayState.FormStates(ArrayIndex).Lastr_trovato <= GetRowCount() And (DisplayState.FormStates(ArrayIndex).Lastc_trovato > 0 And DisplayState.FormStates(ArrayIndex).Lastc_trovato <= GetColumnCount()) Then
                Call SetHeaderForeColor(Grid_New, DisplayState.FormStates(ArrayIndex).Lastr_trovato, DisplayState.FormStates(ArrayIndex).Lastc_trovato, FormAndControlModule.GetNETColorFromInt(QBColor(0)))
                Call SetGridHeaderColor(Grid_New, DisplayState.FormStates(ArrayIndex).Lastr_trovato, DisplayState.FormStates(ArrayIndex).Lastc_trovato, ArrayContent.Vettore_colori(0, DisplayState.FormStates(ArrayIndex).Lastr_trovato, DisplayState.FormStates(ArrayIndex).Lastc_trovato))
            End If
        End If

    End Sub
    ''' <summary>
    ''' riga is 1-based and must lie between 1 and the row count, because Rows(riga - 1) is read
    ''' before the count check. The result is True only when the row is displayed and not clipped.
    ''' </summary>
    Public Function GetGridRowIsDisplayed(ByVal riga As Integer) As Boolean
        Dim displayed As Boolean = Grid_New.Rows(riga - 1).Displayed
        If displayed = False Then
            Return False
        Else
            If Not Grid_New.RowCount < riga Then
                ' With cutOverflow True the rectangle covers only the visible part of the cell,
                ' and with False it covers the whole cell. The two are equal only when the cell in
                ' the first scrolled-in column is not cut off by the grid edge.
                Dim partiallyVisibleCellBounds As Rectangle = Grid_New.GetCellDisplayRectangle(Grid_New.FirstDisplayedScrollingColumnIndex, riga - 1, True)
                Dim fullyVisibleCellBounds As Rectangle = Grid_New.GetCellDisplayRectangle(Grid_New.FirstDisplayedScrollingColumnIndex, riga - 1, False)
                Return partiallyVisibleCellBounds = fullyVisibleCellBounds
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Same test as GetGridRowIsDisplayed, applied to a 1-based column. It measures the cell in the
    ''' first displayed scrolling row.
    ''' </summary>
    Public Function GetGridColumnIsDisplayed(ByVal colonna As Integer) As Boolean
        Dim displayed As Boolean = Grid_New.Columns(colonna - 1).Displayed
        If displayed = False Then
            Return False
        Else
            If Not Grid_New.ColumnCount < colonna Then
                Dim partiallyVisibleCellBounds As Rectangle = Grid_New.GetCellDisplayRectangle(colonna - 1, Grid_New.FirstDisplayedScrollingRowIndex, True)
                Dim fullyVisibleCellBounds As Rectangle = Grid_New.GetCellDisplayRectangle(colonna - 1, Grid_New.FirstDisplayedScrollingRowIndex, False)
                Return partiallyVisibleCellBounds = fullyVisibleCellBounds
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the row's Visible property, which is independent of scrolling. b is a 1-based row
    ''' number.
    ''' </summary>
    Private Function IsRowVisible(ByVal b As Integer) As Boolean
        Return Grid_New.Rows(b - 1).Visible
    End Function
    ''' <summary>
    ''' Reads the column's Visible property, which is independent of scrolling. b is a 1-based
    ''' column number.
    ''' </summary>
    Private Function IsColumnVisible(ByVal b As Integer) As Boolean
        Return Grid_New.Columns(b - 1).Visible
    End Function
    ''' <summary>
    ''' Returns a 1-based column number. If reading the grid property throws, the error is logged
    ''' and 0 is returned.
    ''' </summary>
    Private Function GetFirstDisplayedColumnNumber() As Integer
        '?che colonna della griglia è prima visibile da sinistra?
        Dim h As Integer
        Try
            h = Grid_New.FirstDisplayedScrollingColumnIndex + 1 '0-based

        Catch ex As Exception
            Call CommonModuleAC.SuperDebugPrint(ex.Message)
            h = 0
        End Try
        Return h
    End Function
    ''' <summary>
    ''' b is a 1-based column number. Any negative value, including the default -1, scrolls to the
    ''' current cell's column instead. Errors are logged and swallowed, so a failed scroll leaves
    ''' the view as it was.
    ''' </summary>
    Private Sub ScrollToColumn(Optional ByVal b As Integer = -1)

        If Not b < 0 Then

            Try
                ' Mono's grid takes an index past the last column, which .NET refuses: refused here too.
                If b > Grid_New.ColumnCount Then Throw New ArgumentOutOfRangeException(NameOf(b))
                ' b = 0 gives index -1, which the grid rejects; the catch block only logs it.
                Grid_New.FirstDisplayedScrollingColumnIndex = b - 1
            Catch ex As Exception
                Call CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        Else

            Try
                ' When there is no current cell, this line throws and the exception is logged in
                ' the same way.
                Grid_New.FirstDisplayedScrollingColumnIndex = Grid_New.CurrentCell.ColumnIndex
            Catch ex As Exception
                Call CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Always redraws with True, whatever value b has.
    ''' </summary>
    Private Sub RebuildChartForced(ByVal b As Integer)
        Call Threadsafe_redraw_Grid(True)
    End Sub
    Public Sub Chart3D_MostraValoriDeiBP()

        If Not GetVisualizzazione3d() Then Exit Sub
        Chart3D_MostraValoriDeiBP_Controllo()
    End Sub
    ''' <summary>
    ''' forceRefresh lets the redraw run even when the 3D view is off. The redraw is passed False,
    ''' unlike in RebuildChartForced.
    ''' </summary>
    Public Sub Chart3D_aggiorna_grafico3d(Optional ByVal forceRefresh As Boolean = False)

        If Not GetVisualizzazione3d() And Not forceRefresh Then Exit Sub
        Call Threadsafe_redraw_Grid(False)

    End Sub
    ''' <summary>
    ''' Redraws only when the current cell's key differs from LastBreakpointKey. The key packs the
    ''' cell's data-area row and column into one integer, offset by the data area size.
    ''' </summary>
    Private Sub RefreshChartIfBreakpointMoved()

        If Not GetVisualizzazione3d() Then Exit Sub
        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        ' Data area size. With 10 columns, RowLimit 2, 8 rows and ColumnLimit 1, this is (10 - 2)
        ' * (8 - 1) = 56.
        Dim grid_size As Integer = (GetColumnCount() - RowLimit()) * (GetRowCount() - ColumnLimit()) ' conterrà gli estremi delle dimensioni
        Dim bp2, bp1 As Integer
        ' The first output is the row and the second is the column. Both then become offsets into
        ' the data area.
        Call GetCurrentCellPosition(bp2, bp1)
        bp2 = bp2 - ColumnLimit()
        bp1 = bp1 - RowLimit()

        ' Continuing the example, a current cell at row 4, column 5 gives offsets 3 and 3. Then g1
        ' = 3 + 3 * 7 = 24, and g12 = 56 + 24 = 80.
        Dim g1 As Integer = bp2 + (bp1 * (GetRowCount() - ColumnLimit()))
        Dim g12 As Integer = grid_size + g1 'valore unico

        If Me.LastBreakpointKey = g12 Then Exit Sub

        Call Threadsafe_redraw_Grid(False)
    End Sub
    ''' <summary>
    ''' Updates the label text first, then the marker positions.
    ''' </summary>
    Private Sub UpdateChartOverlays()

        If Not GetVisualizzazione3d() Then Exit Sub
        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        Chart3D_MostraValoriDeiBP_Controllo()
        Chart3D_MostraLineeDeiBP_Controllo()

    End Sub
    ' The marker image of the last call, disposed once its overlay panels are removed.
    Private bpWatermarkImage As Bitmap

    ''' <summary>
    ''' Clears the old breakpoint markers and draws new ones. One marker goes on each selected data
    ''' cell, then the edit watermark and the working-point watermark are moved to their points on
    ''' the surface.
    ''' </summary>
    Public Sub Chart3D_MostraLineeDeiBP_Controllo()

        If Chart3d Is Nothing Then Exit Sub

        If Not GetVisualizzazione3d() Then Exit Sub
        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        Dim FirstGridColumnIndex1 As Integer = RowLimit() 'colonna 
        Dim FirstGridRowIndex1 As Integer = ColumnLimit() 'riga 
        Dim bp_watermark_image As Bitmap
        Dim g As Graphics

        Dim colorBg As Color = Color.White
        Dim colorBp_bmp As Pen
        Dim brushBp_bmp As Brush

        With Chart3d
            ' Remove all overlap panels
            While .Watermarks.Count > 2
                ' Only the first two watermarks survive. Every marker added by an earlier call
                ' lies beyond them.
                .Watermarks.RemoveAt(.Watermarks.Count - 1)
            End While
            ' The previous bitmap is disposed only after the panels that used it are gone. The new
            ' bitmap is kept in the field, not disposed here, because the new panels' fill style
            ' still draws it after this method returns.
            If bpWatermarkImage IsNot Nothing Then bpWatermarkImage.Dispose()
            bpWatermarkImage = Nothing

            Dim chart As NChart
            Dim p2 As NPointF
            Dim p1 As New NVector3DF
            Dim p As New NVector3DF
            ' Get the active chart of the control
            chart = .Charts(0)

            ' Get the first grid series in the chart
            Dim gridSeries As NGridSurfaceSeries = CType(chart.Series(0), NGridSurfaceSeries)

            ' The series must match the grid's data area. For example, 10 columns with RowLimit 2
            ' need GridSizeX = 9. On a mismatch the old markers are already cleared and no new
            ' ones are drawn.
            If gridSeries.Data.GridSizeX <> (GetColumnCount() - FirstGridColumnIndex1 + 1) Or gridSeries.Data.GridSizeZ <> (GetRowCount() - FirstGridRowIndex1 + 1) Then Exit Sub

            ' Create a model to view transformation object 
            Dim modelToViewTransformation As NModel3DToViewTransformation = New NModel3DToViewTransformation(.View.Context, chart.Projection)

            ' The circle is drawn in a (size - 1) square so that the one-pixel outline fits inside
            ' the 5 by 5 bitmap.
            Dim bp_bmp_sizeI As Integer = 5
            bp_watermark_image = New Bitmap(bp_bmp_sizeI, bp_bmp_sizeI, Imaging.PixelFormat.Format32bppArgb)
            bpWatermarkImage = bp_watermark_image
            g = Graphics.FromImage(bp_watermark_image)
            colorBp_bmp = New Drawing.Pen(System.Drawing.Color.Blue)
            brushBp_bmp = New SolidBrush(colorBg)
            g.FillEllipse(brushBp_bmp, New Rectangle(0, 0, bp_bmp_sizeI - 1, bp_bmp_sizeI - 1))
            g.DrawEllipse(colorBp_bmp, New Rectangle(0, 0, bp_bmp_sizeI - 1, bp_bmp_sizeI - 1))

            Dim overlayPanel As NWatermark
            Dim lista As List(Of EvneZa.GridBPsIndexes)
            Dim i As Integer
            Dim j As Integer
            lista = New List(Of EvneZa.GridBPsIndexes)
            ' The list created above is replaced, because GetSelectedBreakpoints takes it ByRef
            ' and assigns a new list.
            Call GetSelectedBreakpoints(lista)

            For Each bps As EvneZa.GridBPsIndexes In lista
                'N.B. conversione da indice base 1 a indice base 0
                i = bps.Bp1Index_Base1 - FirstGridColumnIndex1
                j = bps.Bp2Index_Base1 - FirstGridRowIndex1

                ' Selected cells in the header area, before the limits, give negative offsets and
                ' get no marker.
                If j >= 0 And j < gridSeries.Data.GridSizeZ And i >= 0 And i < gridSeries.Data.GridSizeX Then

                    ' Create an overlay panel for the current data point and set its image to the breakpoint image
                    overlayPanel = New NWatermark() With {.FillStyle = New NImageFillStyle(bp_watermark_image)}

                    ' Remove the watermark border
                    overlayPanel.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)

                    ' Center the image in the watermark
                    overlayPanel.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter

                    ' Get the 3D point of the current data point
                    p.X = CType(gridSeries.XValues.GetDoubleValue(i), Single)
                    p.Y = CType(gridSeries.Data.GetDoubleValue(i, j), Single)
                    p.Z = CType(gridSeries.ZValues.GetDoubleValue(j), Single)

                    ' Axis scale values must first become model coordinates before
                    ' NModel3DToViewTransformation can turn them into view coordinates.
                    p1.X = CType(chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, p.X), Single)
                    p1.Y = CType(chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, p.Y), Single)
                    p1.Z = CType(chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, p.Z), Single)

                    ' Transform the 3D point to view coordinates
                    modelToViewTransformation.Transform(p1, p2)

                    ' Transform the view coordinates of the point to panel's parent coordinates
                    overlayPanel.TransformViewPointToParent(p2)

                    ' Set the location of the overlay panel to the transformed point
                    overlayPanel.Location = New NPointL(New NLength(p2.X, NGraphicsUnit.Pixel), New NLength(p2.Y, NGraphicsUnit.Pixel))

                    ' Make the overlay panel visible
                    overlayPanel.Visible = True

                    ' Add the overlay panel to the control
                    Chart3d.Panels.Add(overlayPanel)

                End If

            Next

            Dim rr As Integer = ColumnLimit()
            Dim cc As Integer = RowLimit()
            Dim overlayBp As NWatermark = Chart3d.Watermarks(Me.Index_Of_3d_Edit_watermark)
            Dim overlayAnimated As NWatermark = Chart3d.Watermarks(Me.Index_Of_3d_WorkingPoint_watermark)
            ' These are used directly as 0-based series indexes, with no limit subtracted, and
            ' only their upper bounds are checked.
            Dim i1 As Integer = Me.extern_current_x_index
            Dim j1 As Integer = Me.extern_current_z_index

            If gridSeries.Data.GridSizeX > i1 And gridSeries.Data.GridSizeZ > j1 Then

                ' Get the 3D point of the current data point
                p.X = CType(gridSeries.XValues.GetDoubleValue(i1), Single)
                p.Y = CType(gridSeries.Data.GetDoubleValue(i1, j1), Single)
                p.Z = CType(gridSeries.ZValues.GetDoubleValue(j1), Single)

                p1.X = CType(chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, p.X), Single)
                p1.Y = CType(chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, p.Y), Single)
                p1.Z = CType(chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, p.Z), Single)

                ' Transform the 3D point to view coordinates
                modelToViewTransformation.Transform(p1, p2)

                ' Transform the view coordinates of the point to panel's parent coordinates
                overlayBp.TransformViewPointToParent(p2)

                ' Set the location of the overlay panel to the transformed point
                overlayBp.Location = New NPointL(New NLength(p2.X, NGraphicsUnit.Pixel), New NLength(p2.Y, NGraphicsUnit.Pixel))

                ' Make the overlay panel visible
                overlayBp.Visible = True

            End If

            If ChartVar_ValidAnimationPoint Then

                ' Grid numbers become series indexes. For example, ChartVar_animated_C_BP = 12
                ' with cc = 2 gives i1 = 10, which is then clamped to 8 when GridSizeX is 9.
                i1 = ChartVar_animated_C_BP - cc
                j1 = ChartVar_animated_R_BP - rr

                ' An index at or above the grid size goes to the last index and a negative one goes to
                ' 0. The size check below still guards the index before it is used.
                If i1 >= gridSeries.Data.GridSizeX Then
                    i1 = gridSeries.Data.GridSizeX - 1
                ElseIf i1 < 0 Then
                    i1 = 0
                End If
                If j1 >= gridSeries.Data.GridSizeZ Then
                    j1 = gridSeries.Data.GridSizeZ - 1
                ElseIf j1 < 0 Then
                    j1 = 0
                End If

                If gridSeries.Data.GridSizeX > i1 And gridSeries.Data.GridSizeZ > j1 Then

                    p.X = CType(gridSeries.XValues.GetDoubleValue(i1), Single)
                    p.Y = CType(gridSeries.Data.GetDoubleValue(i1, j1), Single)
                    p.Z = CType(gridSeries.ZValues.GetDoubleValue(j1), Single)

                    p1.X = CType(chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, p.X), Single)
                    p1.Y = CType(chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, p.Y), Single)
                    p1.Z = CType(chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, p.Z), Single)

                    ' Transform the 3D point to view coordinates
                    modelToViewTransformation.Transform(p1, p2)

                    ' Transform the view coordinates of the point to panel's parent coordinates
                    overlayAnimated.TransformViewPointToParent(p2)

                    ' Set the location of the overlay panel to the transformed point
                    overlayAnimated.Location = New NPointL(New NLength(p2.X, NGraphicsUnit.Pixel), New NLength(p2.Y, NGraphicsUnit.Pixel))

                    ' Make the overlay panel visible
                    overlayAnimated.Visible = True

                End If

            Else

                ' With no valid animation point, the working-point marker is hidden rather than
                ' left at its old position.
                overlayAnimated.Visible = False

            End If

            ' The pen, brush and Graphics are released once all markers have been drawn.
            colorBp_bmp.Dispose()
            brushBp_bmp.Dispose()
            g.Dispose()

        End With

    End Sub


    ''' <summary>
    ''' Shows the current cell's breakpoint values and its surface value in label 0, and the working
    ''' point in label 1. The chart needs at least two labels for this. The current cell is also
    ''' stored in ChartVar_bp_C_corrente and ChartVar_bp_R_corrente.
    ''' </summary>
    Public Sub Chart3D_MostraValoriDeiBP_Controllo()

        If Chart3d Is Nothing Then Exit Sub
        If Not GetVisualizzazione3d() Then Exit Sub
        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub
        If Chart3d.Labels.Count < 2 Then Exit Sub

        Dim FirstGridRowIndex1 As Integer
        Dim FirstGridColumnIndex1 As Integer
        Call GetCurrentCellPosition(FirstGridRowIndex1, FirstGridColumnIndex1)

        ChartVar_bp_C_corrente = FirstGridColumnIndex1
        ChartVar_bp_R_corrente = FirstGridRowIndex1

        With Chart3d
            Dim etich_C_corrente As String = ""
            Dim etich_R_corrente As String = ""
            Dim etich_Var As String = ""
            ' The axis names come from the breakpoint data rows, read from the column named by
            ' each prefix followed by "Label".
            etich_C_corrente = CStr(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1Prefix & "Label"))
            etich_R_corrente = CStr(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2Prefix & "Label"))
            etich_Var = CStr(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow("Var_Label"))

            Dim myx, valy As Double
            Dim aaMS As ULong
            Dim ccMS As ULong
            Dim thirdbps_value As Double

            ' Row 0 holds the column breakpoints, so its cell in the current column gives the
            ' value written to myx.
            Call GetCellBounds(0, ChartVar_bp_C_corrente, myx, valy, aaMS, ccMS)

            Dim bp_C_value As Double = myx
            ' The x range grows to take in this breakpoint value and never shrinks here. The z
            ' range below is handled the same way.
            If bp_C_value > Dati3d.x_max Then
                Dati3d.x_max = bp_C_value
            End If
            If bp_C_value < Dati3d.x_min Then
                Dati3d.x_min = bp_C_value
            End If

            ' Column 0 holds the row breakpoints, so its cell in the current row gives the value
            ' written to myx.
            Call GetCellBounds(ChartVar_bp_R_corrente, 0, myx, valy, aaMS, ccMS)

            Dim bp_R_value As Double = myx
            If bp_R_value > Dati3d.z_max Then
                Dati3d.z_max = bp_R_value
            End If
            If bp_R_value < Dati3d.z_min Then
                Dati3d.z_min = bp_R_value
            End If

            Dim ArrayColumn As Integer = RowLimit()
            Dim ArrayRow As Integer = ColumnLimit()

            thirdbps_value = 0#

            ' The offsets must fall inside matrix3d's bounds. Otherwise the third value stays 0.
            ' For example, a current column of 1 with ArrayColumn 2 gives offset -1 and shows 0.
            If ChartVar_bp_C_corrente - ArrayColumn >= 0 And ChartVar_bp_C_corrente - ArrayColumn <= UBound(Dati3d.matrix3d, 1) And ChartVar_bp_R_corrente - ArrayRow >= 0 And ChartVar_bp_R_corrente - ArrayRow <= UBound(Dati3d.matrix3d, 2) Then
                Dim point As Point3d = Dati3d.matrix3d(ChartVar_bp_C_corrente - ArrayColumn, ChartVar_bp_R_corrente - ArrayRow)
                thirdbps_value = point.y
            End If
            .Labels(0).Visible = True

            ' The label reads the EDITPOINT text followed by three "name = value" pairs separated
            ' by " ; ". Each value goes through NUM_to_STRINGA_decimali_significativi with 3 and
            ' ".".
            .Labels(0).Text = MdiController.GetLocalizedText("CalibrationArrayControl", "EDITPOINT", Nothing) & " " & etich_C_corrente & " = " & StringModule.NUM_to_STRINGA_decimali_significativi(bp_C_value, 3, ".") & " ; " & etich_R_corrente & " = " & StringModule.NUM_to_STRINGA_decimali_significativi(bp_R_value, 3, ".") & " ; " & etich_Var & " = " & StringModule.NUM_to_STRINGA_decimali_significativi(thirdbps_value, 3, ".")

            'valuta disegno puntino animato
            If ChartVar_ValidAnimationPoint Then

                thirdbps_value = 0#
                If ChartVar_animated_C_BP - ArrayColumn >= 0 And ChartVar_animated_C_BP - ArrayColumn <= UBound(Dati3d.matrix3d, 1) And ChartVar_animated_R_BP - ArrayRow >= 0 And ChartVar_animated_R_BP - ArrayRow <= UBound(Dati3d.matrix3d, 2) Then
                    Dim point As Point3d = Dati3d.matrix3d(ChartVar_animated_C_BP - ArrayColumn, ChartVar_animated_R_BP - ArrayRow)
                    thirdbps_value = point.y
                End If
                .Labels(1).Visible = True
                ' The breakpoint values here are ChartVar_animated_C_Val and
                ' ChartVar_animated_R_Val as stored. Only the surface value is looked up in
                ' matrix3d, using the same bounds rule as above.
                .Labels(1).Text = MdiController.GetLocalizedText("CalibrationArrayControl", "WORKINGPOINT", Nothing) & " " & etich_C_corrente & " = " & StringModule.NUM_to_STRINGA_decimali_significativi(ChartVar_animated_C_Val, 3, ".") & " ; " & etich_R_corrente & " = " & StringModule.NUM_to_STRINGA_decimali_significativi(ChartVar_animated_R_Val, 3, ".") & " ; " & etich_Var & " = " & StringModule.NUM_to_STRINGA_decimali_significativi(thirdbps_value, 3, ".")
            Else
                ' Only the text is cleared; the label's Visible setting is left as it was.
                .Labels(1).Text = ""

            End If
            .Refresh()

        End With

    End Sub
    ''' <summary>
    ''' Fills b with one entry per selected cell, turning the 0-based row and column into 1-based
    ''' Bp2 and Bp1 numbers. Entries follow the order of the grid's SelectedCells.
    ''' </summary>
    Private Sub GetSelectedBreakpoints(ByRef b As List(Of EvneZa.GridBPsIndexes))
        b = New List(Of EvneZa.GridBPsIndexes)
        Dim h As EvneZa.GridBPsIndexes
        'aggiorno la lista
        For Each cel As System.Windows.Forms.DataGridViewCell In Grid_New.SelectedCells

            h.Bp2Index_Base1 = cel.RowIndex + 1
            h.Bp1Index_Base1 = cel.ColumnIndex + 1

            b.Add(h)
        Next
    End Sub
    ''' <summary>
    ''' Replaces the grid selection with exactly the cells in b, then refreshes the toolbar. Each
    ''' entry must hold 1-based numbers inside the grid. IsGridUpdating stays True while the
    ''' selection changes.
    ''' </summary>
    Private Sub SelectBreakpointCells(ByVal b As List(Of EvneZa.GridBPsIndexes))
        IsGridUpdating = True
        For Each cel As System.Windows.Forms.DataGridViewCell In Grid_New.SelectedCells
            cel.Selected = False
        Next
        For Each item As EvneZa.GridBPsIndexes In b
            Grid_New.Rows(item.Bp2Index_Base1 - 1).Cells(item.Bp1Index_Base1 - 1).Selected = True 'colonna
        Next
        IsGridUpdating = False

        Call UpdateToolbarState()

    End Sub
    ''' <summary>
    ''' Column headers from RowLimit and row headers from ColumnLimit up to the counts take their
    ''' back colours from Vettore_colori. Loop numbers are 1-based. The corner colour (0, 0, 0) is
    ''' handled in UpdateToolbarState2.
    ''' </summary>
    Private Sub SetHeaderColors()

        Dim c1 As Integer
        Dim i As Integer

        For c1 = RowLimit() To GetColumnCount()
            Grid_New.Columns(c1 - 1).HeaderCell.Style.BackColor = ArrayContent.Vettore_colori(0, 0, c1)
        Next

        For i = ColumnLimit() To GetRowCount()
            Grid_New.Rows(i - 1).HeaderCell.Style.BackColor = ArrayContent.Vettore_colori(0, i, 0)
        Next

    End Sub
    ''' <summary>
    ''' Picks the word routine when GetTypeByteLength returns 2 and the byte routine for any other
    ''' length. Valuerd is passed through to receive the result.
    ''' </summary>
    Private Sub ComputeScaledValue(ByVal ve_red As DataRow, ByVal Convertitore_unita As GallaNor.ScaleConverter, ByRef Index As Integer, ByRef Valuerd As Double)
        Select Case CommonHelpers.GetTypeByteLength(ve_red)
            Case 2
                Call ComputeWordDeviationPercent(ve_red, Convertitore_unita, Index, Valuerd)
            Case Else
                ' CByte throws OverflowException for an Index outside 0 to 255. It also passes a
                ' converted value, so only the word path can pass changes back through Index.
                Call ComputeByteDeviationPercent(ve_red, Convertitore_unita, CByte(Index), Valuerd)
        End Select

    End Sub


End Class
End Namespace
