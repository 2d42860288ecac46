' Handles the 3D surface chart, its toolbar and its grid for a calibration array display. Mouse
' clicks on the chart are hit-tested, snapped to the nearest grid vertex and turned into a cell
' selection, and Ctrl+click toggles a breakpoint pair in the multi-selection. Arrow keys and the
' mouse wheel are forwarded to cell selection and toolbar commands. The toolbar shows live axis
' readouts only while animation is available and active. The control also scales its position and
' size by `_sizeRatio`, and it forwards mouse-downs from several child controls through a single
' event.
Imports System.Text

Imports LandaVik.StringModule
Imports ECTSCLibrary.CommonModule

Imports LandaVik

Imports Nevron.Chart
Imports Nevron.GraphicsCore

Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.CommonModuleAC


Namespace MelriZa
Partial Class Controllo_tipo_CalibrationArray
    Inherits UserControl
    Implements IDisplayControl

#Region "Region delle dichiarazioni"

    ''' <summary>
    ''' One surface sample: X and z locate the grid node, and y holds the value at that node.
    ''' </summary>
    Public Structure Point3d
        Public X As Double
        Public z As Double
        Public y As Double
    End Structure

    ''' <summary>
    ''' Integer grid indices of a surface vertex. The corner list in GetNearest3dVertext uses it to
    ''' address series values.
    ''' </summary>
    Public Structure PointXZ
        Public x As Integer
        Public z As Integer
    End Structure

    ''' <summary>
    ''' A grid of 3D points together with the minimum and maximum of each coordinate over that grid.
    ''' </summary>
    Public Structure TypeDati3d
        Public matrix3d(,) As Point3d

        Public x_min As Double
        Public y_min As Double
        Public z_min As Double

        Public x_max As Double
        Public y_max As Double
        Public z_max As Double

    End Structure

    ''' <summary>
    ''' Its signature matches MouseEventHandler, so the chart and menu MouseDown handlers below can
    ''' raise events of this shape with their own arguments.
    ''' </summary>
    Public Delegate Sub CalibrationArray_MouseDown_SWFMEAEventHandler(ByVal sender As Object, e As MouseEventArgs)
    Public Delegate Sub KeyDownPreEventHandler(ByVal sender As Object, e As KeyEventArgs)

#End Region

    ''' <summary>
    ''' Builds a 30x30 ARGB cross icon. A white cross one pixel wider is filled first, then the
    ''' coloured cross is painted over it, which leaves a one-pixel white outline. The caller owns
    ''' and must dispose the returned bitmap.
    ''' </summary>
    Private Function CreateCrossIcon(fillColor As Color, halfWidth As Integer) As Bitmap
        Dim i As Integer = 30
        Dim c As New Bitmap(i, i, Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(c)
        Dim p As Brush = New SolidBrush(Color.FromArgb(255, 255, 255, 255))
        ' The rectangle is i-1 wide so that the right and bottom arm tips land on pixel 29 inside
        ' the 30-pixel bitmap rather than on its edge.
        g.FillPolygon(p, GetCrossPolygon(New RectangleF(0, 0, i - 1, i - 1), halfWidth + 1))
        p.Dispose()
        p = New SolidBrush(fillColor)
        g.FillPolygon(p, GetCrossPolygon(New RectangleF(0, 0, i - 1, i - 1), halfWidth))
        p.Dispose()
        g.Dispose()
        Return c
    End Function

    ''' <summary>
    ''' Returns the 12 vertices of a plus sign whose arms span the whole bounds and are 2*halfWidth
    ''' thick, centred in the bounds. The outline starts at the top of the vertical bar and runs
    ''' clockwise. For bounds 0,0,29,29 with halfWidth 3: the centre is 14.5, so leftX and topY are
    ''' 11.5, rightX and bottomY are 17.5, and the first point is (11.5, 0).
    ''' </summary>
    Private Function GetCrossPolygon(bounds As RectangleF, halfWidth As Integer) As PointF()
        Dim leftX = bounds.X + (bounds.Width / 2) - halfWidth
        Dim rightX = bounds.X + (bounds.Width / 2) + halfWidth
        Dim topY = bounds.Y + (bounds.Height / 2) - halfWidth
        Dim bottomY = bounds.Y + (bounds.Height / 2) + halfWidth
        Dim p(11) As PointF
        p(0) = New PointF(leftX, bounds.Y)
        p(1) = New PointF(rightX, bounds.Y)
        p(2) = New PointF(rightX, topY)
        p(3) = New PointF(bounds.Right, topY)
        p(4) = New PointF(bounds.Right, bottomY)
        p(5) = New PointF(rightX, bottomY)
        p(6) = New PointF(rightX, bounds.Bottom)
        p(7) = New PointF(leftX, bounds.Bottom)
        p(8) = New PointF(leftX, bottomY)
        p(9) = New PointF(bounds.X, bottomY)
        p(10) = New PointF(bounds.X, topY)
        p(11) = New PointF(leftX, topY)
        Return p
    End Function

    Public Sub On3dChartPreviewkeyDown(ByVal sender As System.Object, e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ProcessChartPreviewkeyDownEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Arrow keys move the selection by one cell from the current position: Left and Right change
    ''' the column, Up and Down change the row. Any other key is ignored. Whether an out-of-range
    ''' target is accepted is up to SelectCell.
    ''' </summary>
    Public Sub ProcessChartPreviewkeyDownEvent(sender As System.Object, e As System.Windows.Forms.PreviewKeyDownEventArgs)
        Dim rowIndex, columnIndex As Integer
        Select Case e.KeyCode
            Case Keys.Left
                GetCurrentCellPosition(rowIndex, columnIndex)

                SelectCell(rowIndex, columnIndex - 1)
                Return
            Case Keys.Right
                GetCurrentCellPosition(rowIndex, columnIndex)

                SelectCell(rowIndex, columnIndex + 1)
            Case Keys.Up
                GetCurrentCellPosition(rowIndex, columnIndex)

                SelectCell(rowIndex - 1, columnIndex)
                Return
            Case Keys.Down
                GetCurrentCellPosition(rowIndex, columnIndex)

                SelectCell(rowIndex + 1, columnIndex)
                Return
        End Select

    End Sub

    ''' <summary>
    ''' The cast requires the event to arrive as HandledMouseEventArgs, which WinForms supplies for
    ''' MouseWheel. Setting Handled stops the wheel from also scrolling a parent container.
    ''' </summary>
    Public Sub On3dChartMouseWheel(sender As Object, e As MouseEventArgs)
        ProcessMouseWheelEvent(sender, e)
        DirectCast(e, HandledMouseEventArgs).Handled = True
    End Sub

    ''' <summary>
    ''' A positive wheel delta runs BUTTON01 and a negative one runs BUTTON02. A delta of zero does
    ''' nothing.
    ''' </summary>
    Public Sub ProcessMouseWheelEvent(sender As Object, e As MouseEventArgs)
        If e.Delta > 0 Then
            HandleToolbarCommand("BUTTON01")
        ElseIf e.Delta < 0 Then
            HandleToolbarCommand("BUTTON02")
        End If

    End Sub

    Public Sub On3dChartMouseDown(sender As Object, e As MouseEventArgs)
        ProcessMouseDownEventIn3dChart(sender, e)
    End Sub

    ''' <summary>
    ''' processa evebnto mouse down all' interno del controllo di tipo SurfaceChart (Nevron.Chart.NSurfaceChart)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessMouseDownEventIn3dChart(sender As Object, e As MouseEventArgs)
        ' Holds the list of all selected breakpoint pairs during a Ctrl+click: the clicked pair is
        ' removed if already present, otherwise appended.
        Dim numer_bp As New StringBuilder()
        Dim bp_jx_index, bp_jz_index As Integer
        Dim local_current_x_index, local_current_z_index As Integer


        ' All watermarks are hidden while the hit test and selection run, then restored at the end
        ' of this method.
        For ix = 0 To Chart3d.Watermarks.Count() - 1
            Chart3d.Watermarks(ix).Visible = False
        Next


        ' Only the side effect is used here. On a surface hit, DescribeHitTest calls
        ' GetNearest3dVertext, which stores the nearest vertex in extern_current_x_index and
        ' extern_current_z_index, and those fields are read below.
        Dim TIPOCELLA = DescribeHitTest(e.X, e.Y, Chart3d.HitTest(e.X, e.Y))

        ' The target cell adds the vertex indices to the offsets from ColumnLimit and RowLimit.
        ' For example, ColumnLimit 2 with extern_current_z_index 3 gives column 5.
        bp_jx_index = ColumnLimit()
        bp_jz_index = RowLimit()

        GetCurrentCellPosition(local_current_x_index, local_current_z_index)

        ' Selection only changes when the clicked vertex maps to a cell other than the current
        ' one, so a click on the already-selected cell does nothing.
        If (bp_jx_index + extern_current_z_index <> local_current_x_index) Or (bp_jz_index + extern_current_x_index <> local_current_z_index) Then

            If (My.Computer.Keyboard.CtrlKeyDown) Then
                Dim myBPLIst As List(Of GridBPsIndexes)
                myBPLIst = New List(Of GridBPsIndexes)
                GetSelectedBreakpoints(myBPLIst) '-------> copio tutto il bekup della lista delle coppie bp1,bp2 aggiunte con mouse e CTRL (VB)
                Dim IsRemoved As Boolean = False

                For Each ItemVar In myBPLIst
                    If ((ItemVar.Bp2Index_Base1 = bp_jx_index + extern_current_z_index) And (ItemVar.Bp1Index_Base1 = bp_jz_index + extern_current_x_index)) Then
                        IsRemoved = True
                        ' Exit For right after Remove is required: continuing a For Each over a
                        ' List after changing it throws InvalidOperationException.
                        myBPLIst.Remove(ItemVar)
                        Exit For
                    End If
                Next

                If (IsRemoved = False) Then
                    Dim tmp1 As GridBPsIndexes = New GridBPsIndexes
                    tmp1.Bp2Index_Base1 = bp_jx_index + extern_current_z_index
                    tmp1.Bp1Index_Base1 = bp_jz_index + extern_current_x_index
                    myBPLIst.Add(tmp1)
                End If

                ' The clicked cell becomes the current cell, then the whole toggled list is
                ' applied as the breakpoint selection.
                SelectCell(bp_jx_index + extern_current_z_index, bp_jz_index + extern_current_x_index)
                SelectBreakpointCells(myBPLIst)
            Else
                ' se non c'è premuto il CTRL , faccio il blink della sola cella selezionata
                SelectCell(bp_jx_index + extern_current_z_index, bp_jz_index + extern_current_x_index)
            End If
        End If

        ' Restores the edit watermark. The working-point watermark is shown only while
        ' ChartVar_ValidAnimationPoint is True. Every watermark from index 2 upward is then made
        ' visible whatever its earlier state.
        Chart3d.Watermarks(Index_Of_3d_Edit_watermark).Visible = True

        If ChartVar_ValidAnimationPoint = True Then
            Chart3d.Watermarks(Index_Of_3d_WorkingPoint_watermark).Visible = True
        End If

        For ix = 2 To Chart3d.Watermarks.Count() - 1
            Chart3d.Watermarks(ix).Visible = True
        Next


    End Sub

    ''' <summary>
    ''' Acts only when a surface data point was hit. In that case it returns text naming the hit
    ''' cell, updates the nearest-vertex fields and refreshes the chart. Any other chart element
    ''' returns an empty string and changes nothing.
    ''' </summary>
    Private Function DescribeHitTest(VarMouse_x As Integer, VarMouse_y As Integer, part_of_chart_hitten As NHitTestResult) As String
        Dim TIPOCELLACHARTH = Fix(part_of_chart_hitten.ChartElement)

        Dim Stringa_da_restituire As String = ""
        Dim vertexX, vertexZ As Integer

        Select Case part_of_chart_hitten.ChartElement
            Case ChartElement.SurfaceDataPoint

                Stringa_da_restituire = "Surface data point [" & part_of_chart_hitten.SurfaceDataPointX.ToString() & ", " & part_of_chart_hitten.SurfaceDataPointZ.ToString()

                GetNearest3dVertext(VarMouse_x, VarMouse_y, part_of_chart_hitten.SurfaceDataPointX, part_of_chart_hitten.SurfaceDataPointZ, vertexX, vertexZ)

                Chart3d.Refresh()
        End Select


        Return Stringa_da_restituire
    End Function

    ''' <summary>
    ''' Finds which of the four corners of the hit surface cell lies closest on screen to the mouse.
    ''' That corner is written to extern_current_x_index and extern_current_z_index; vxX and vxZ are
    ''' not assigned. With no watermarks the method returns early, because the edit watermark is
    ''' needed for the coordinate conversion.
    ''' </summary>
    Public Sub GetNearest3dVertext(mouse_x As Integer, mouse_y As Integer, SurfaceDataPointX As Integer, SurfaceDataPointZ As Integer, ByRef vxX As Integer, ByRef vxZ As Integer)
        If (Chart3d.Watermarks.Count = 0) Then
            Exit Sub
        End If

        Dim wm = Chart3d.Watermarks.Item(Index_Of_3d_Edit_watermark)
        Dim chart As Nevron.Chart.NChart
        chart = Chart3d.Charts(0)

        Dim serie As NGridSurfaceSeries
        serie = DirectCast(chart.Series(0), NGridSurfaceSeries)

        Dim gridSizeX As Integer
        Dim gridSizeZ As Integer

        gridSizeX = serie.Data.GridSizeX
        gridSizeZ = serie.Data.GridSizeZ

        Dim modelToView As New NModel3DToViewTransformation(Chart3d.View.Context, chart.Projection)

        Dim point2d As New NPointF()
        Dim modelPoint As New NVector3DF()
        Dim point3dTransformed As New NVector3DF()

        ' Corners are listed around the cell: (x,z), (x+1,z), (x+1,z+1), (x,z+1).
        Dim aPoints(3) As PointXZ

        aPoints(0).z = SurfaceDataPointZ
        aPoints(0).x = SurfaceDataPointX

        aPoints(1).z = SurfaceDataPointZ
        aPoints(1).x = SurfaceDataPointX + 1

        aPoints(2).z = SurfaceDataPointZ + 1
        aPoints(2).x = SurfaceDataPointX + 1

        aPoints(3).z = SurfaceDataPointZ + 1
        aPoints(3).x = SurfaceDataPointX

        ' Starting at Int32.MaxValue guarantees the first corner is taken. Because the later test
        ' uses a strict less-than, a tie keeps the earlier corner.
        Dim distance As Double = Int32.MaxValue

        For i = 0 To 3
            ' The corner's X and Z come from the series grid values and its Y from the surface
            ' value at that node. All three are then mapped through their axis scales into model
            ' space before projection.
            modelPoint.X = CType(serie.XValues(aPoints(i).x), Single)
            modelPoint.Z = CType(serie.ZValues(aPoints(i).z), Single)

            modelPoint.Y = CType(serie.Data.GetDoubleValue(aPoints(i).x, aPoints(i).z), Single)

            point3dTransformed.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, CDbl(modelPoint.X))
            point3dTransformed.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, CDbl(modelPoint.Y))
            point3dTransformed.Z = chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, CDbl(modelPoint.Z))

            ' Projects the model point to view coordinates, then converts it into the watermark's
            ' parent space so it can be measured against the mouse pixel position.
            modelToView.Transform(point3dTransformed, point2d)
            wm.TransformViewPointToParent(point2d)

            Dim distanceNow As Double
            ' Euclidean pixel distance, e.g. a projected point at (110, 200) with the mouse at
            ' (113, 204) gives 5.
            distanceNow = Math.Sqrt((Math.Pow(CType(point2d.X - mouse_x, Double), 2) + Math.Pow(CType(point2d.Y - mouse_y, Double), 2)))

            If distanceNow < distance Then
                distance = distanceNow

                extern_current_x_index = aPoints(i).x
                extern_current_z_index = aPoints(i).z

            End If

        Next i

    End Sub

    ''' <summary>
    ''' Removing each handler before adding it keeps exactly one subscription per event however
    ''' often this runs. RemoveHandler of a handler that is not attached is a no-op, and adding
    ''' twice would make each event fire its handler twice.
    ''' </summary>
    Public Sub ResetEventiStripGrafico()           '-------> serve per resettare gli eventi sullo strip  base. slegandolo e poi ripristinandoLO

        Try
            RemoveHandler StripGrafico.MouseDoubleClick, AddressOf OnNoOpEvent
            RemoveHandler StripGrafico.Enter, AddressOf UpdateMenuButtonSelection
            RemoveHandler StripGrafico.Leave, AddressOf OnSpareEvent
            RemoveHandler StripGrafico.MouseMove, AddressOf ResetLastGraphValue
            RemoveHandler StripGrafico.MouseDown, AddressOf OnStripGraphMouseDown
            RemoveHandler StripGrafico.MouseUp, AddressOf HandleGraphMouseButton
            RemoveHandler StripGrafico.Resize, AddressOf OnRefreshProportions
            RemoveHandler StripGrafico.KeyDown, AddressOf OnStripKeyDown
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try


        AddHandler StripGrafico.MouseDoubleClick, AddressOf OnNoOpEvent
        AddHandler StripGrafico.Enter, AddressOf UpdateMenuButtonSelection
        AddHandler StripGrafico.Leave, AddressOf OnSpareEvent
        AddHandler StripGrafico.MouseMove, AddressOf ResetLastGraphValue
        AddHandler StripGrafico.MouseDown, AddressOf OnStripGraphMouseDown
        AddHandler StripGrafico.MouseUp, AddressOf HandleGraphMouseButton
        AddHandler StripGrafico.Resize, AddressOf OnRefreshProportions
        AddHandler StripGrafico.KeyDown, AddressOf OnStripKeyDown
    End Sub

    ''' <summary>
    ''' Ignores keys until the editor form for this ArrayIndex is flagged as fully loaded. After
    ''' that it forwards the key code together with a Shift flag.
    ''' </summary>
    Private Sub OnStripKeyDown(sender As Object, e As KeyEventArgs)
        Dim j As Integer = CInt((e.KeyCode))
        ' In VB, True converts to -1, so -(True) is 1 and ClosingKey is 1 with Shift held. Without
        ' Shift it is 0.
        Dim ClosingKey As Integer = System.Math.Abs(-(e.Shift = True))
        Dim localindex = ArrayIndex
        If (AppState.DisplayState.FormStates(localindex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then
            Return
        End If
        Form_Editor_KeyDown(e, j, ClosingKey)
    End Sub

    ''' <summary>
    ''' Only raises a flag in the shared form state whenever the grid's visibility changes. The
    ''' refresh itself happens wherever that flag is consumed.
    ''' </summary>
    Private Sub RequestGridRefresh(sender As Object, e As EventArgs) Handles Grid_New.VisibleChanged
        AppState.DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True
    End Sub

    ''' <summary>
    ''' Fills Panel2 below the 3D menu. For example, a 400x300 panel with a 25-pixel menu puts the
    ''' chart at (0,25) with size 400x275.
    ''' </summary>
    Private Sub LayoutChart3dToPanel(sender As Object, e As EventArgs) Handles SplitGridE3d.Resize
        Chart3d.Left = 0
        Chart3d.Top = Menu3d.Height
        Chart3d.Width = SplitGridE3d.Panel2.Width
        Chart3d.Height = SplitGridE3d.Panel2.Height - Menu3d.Height
    End Sub

    ''' <summary>
    ''' Toggles TickCount between 0 and 1, and any non-zero value goes back to 0. BUTTON201 is
    ''' highlighted exactly when the new value is 1.
    ''' </summary>
    Public Sub AlternaFollowsWorkingPoint()

        If (AppState.DisplayState.TickCount = 0) Then
            AppState.DisplayState.TickCount = 1
        Else
            AppState.DisplayState.TickCount = 0
        End If

        If (AppState.DisplayState.TickCount = 0) Then
            Dim item1 = ToolStripOnLine.Items("BUTTON201")
            ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(item1)
        Else
            Dim item1 = ToolStripOnLine.Items("BUTTON201")
            ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(item1)
        End If

    End Sub

    ''' <summary>
    ''' Applies the same highlight rule as AlternaFollowsWorkingPoint without toggling, so the
    ''' button matches the stored TickCount at load time.
    ''' </summary>
    Public Sub SettaWorkingPointAlCaricamento()

        If (AppState.DisplayState.TickCount = 0) Then
            Dim item1 = ToolStripOnLine.Items("BUTTON201")
            ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(item1)
        Else
            Dim item1 = ToolStripOnLine.Items("BUTTON201")
            ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(item1)
        End If
    End Sub

    ''' <summary>
    ''' The scale between logical units and pixels. The four position and size properties multiply
    ''' by it on set and divide by it on get, so it must be non-zero for their getters to return
    ''' finite values.
    ''' </summary>
    Public Property SizeRatio As Single Implements IDisplayControl.SizeRatio
        Get
            Return _sizeRatio
        End Get
        Set(value As Single)
            _sizeRatio = value
        End Set
    End Property

    ''' <summary>
    ''' The setter caches the scaled value and moves the control only when the rounded pixel value
    ''' differs, which avoids redundant layout. For example, value 100 with ratio 1.5 gives Left =
    ''' 150. The getter passes the cached value and the actual Left to SelectSecond and unscales the
    ''' result.
    ''' </summary>
    Public Property ControlLeft As Single Implements IDisplayControl.ControlLeft
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(_lastMinimum, Me.Left) / _sizeRatio
        End Get
        Set(value As Single)
            _lastMinimum = value * _sizeRatio
            If Me.Left <> CInt(value * _sizeRatio) Then
                Me.Left = CInt(value * _sizeRatio)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same scheme as ControlLeft, using _lastMaximum as the cache for Top.
    ''' </summary>
    Public Property ControlTop As Single Implements IDisplayControl.ControlTop
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(_lastMaximum, Me.Top) / _sizeRatio
        End Get
        Set(value As Single)
            _lastMaximum = value * _sizeRatio
            If Me.Top <> CInt(value * _sizeRatio) Then
                Me.Top = CInt(value * _sizeRatio)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same scheme as ControlLeft, using _lastStep as the cache for Width.
    ''' </summary>
    Public Property ControlWidth As Single Implements IDisplayControl.ControlWidth
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(_lastStep, Me.Width) / _sizeRatio
        End Get
        Set(value As Single)
            _lastStep = value * _sizeRatio
            If Me.Width <> CInt(value * _sizeRatio) Then
                Me.Width = CInt(value * _sizeRatio)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same scheme as ControlLeft, using _lastOffset as the cache for Height.
    ''' </summary>
    Public Property ControlHeight As Single Implements IDisplayControl.ControlHeight
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(_lastOffset, Me.Height) / _sizeRatio
        End Get
        Set(value As Single)
            _lastOffset = value * _sizeRatio
            If Me.Height <> CInt(value * _sizeRatio) Then
                Me.Height = CInt(value * _sizeRatio)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The chart and the three menus forward their mouse-downs unconditionally, so a click on any
    ''' of them reaches handlers of CalibrationArray_MouseDown_SWFMEA.
    ''' </summary>
    Private Sub ForwardChartMouseDown(sender As Object, e As MouseEventArgs) Handles Chart3d.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub
    Private Sub ForwardSplitGridMouseDown(sender As Object, e As MouseEventArgs) Handles MenuStrip2d.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub
    Private Sub ForwardStripMouseDown(sender As Object, e As MouseEventArgs) Handles Menu3d.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub
    Private Sub ForwardMenuMouseDown(sender As Object, e As MouseEventArgs) Handles ToolStripVettore.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub
    ''' <summary>
    ''' Draws the top-left header cell's text at x=5 and vertically centred in the header row. For
    ''' example, a 24-pixel header with a 14-pixel font gives y = 1 + 12 - 7 = 6. Any exception is
    ''' swallowed so that painting never throws.
    ''' </summary>
    Private Sub PaintTopLeftHeader(sender As Object, e As PaintEventArgs) Handles Grid_New.Paint

        Dim d = DirectCast(sender, DataGridViewX)
        Dim x As Single = 5
        Dim y As Single = CSng(1 + (d.ColumnHeadersHeight / 2 - d.ColumnHeadersDefaultCellStyle.Font.Height / 2))
        Try
            Dim s As String = CStr(d.TopLeftHeaderCell.Value)
            e.Graphics.DrawString(s, d.ColumnHeadersDefaultCellStyle.Font, System.Drawing.Brushes.Black, x, y)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The panel, E2D panel and vettore2 only forward their mouse-downs while SplitGridE2D is
    ''' hidden.
    ''' </summary>
    Private Sub ForwardPanelMouseDown(sender As Object, e As MouseEventArgs) Handles LayOutVettore.MouseDown
        If (Me.SplitGridE2D.Visible = False) Then
            RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
        End If
    End Sub
    Private Sub ForwardE2dMouseDown(sender As Object, e As MouseEventArgs) Handles Panel1.MouseDown
        If (Me.SplitGridE2D.Visible = False) Then
            RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
        End If
    End Sub
    Private Sub ForwardGridMouseDown(sender As Object, e As MouseEventArgs) Handles vettore2.MouseDown
        If (Me.SplitGridE2D.Visible = False) Then
            RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' The working-point button and the horizontal readout appear only when animation is both
    ''' available and active and a Descriptor is set. The vertical readout also needs Bp2Count &gt;
    ''' 1, and the related-channel readout needs a non-blank factory name. In every other case all
    ''' of these items are hidden.
    ''' </summary>
    Public Sub SetVisibilityOfAnimationRelatedCommandAndValues()
        Dim HORI_AXIS_NAME, VERTI_AXIS_NAME As String
        Dim hasRelatedChannel, hasVerticalAxis As Boolean

        If (animation_is_available = True And animation_is_active = True) And Descriptor IsNot Nothing Then
            SetToolbarItemVisibility(ToolStripOnLine.Items("BUTTON201"), True)
            HORI_AXIS_NAME = Descriptor.Bp1_ReferenceChannel_DisplayIdentifier.Trim()
            VERTI_AXIS_NAME = Descriptor.Bp2_ReferenceChannel_DisplayIdentifier.Trim()

            Dim item1 = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValueSeparator")
            item1.Visible = True
            item1 = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValueLabel")
            item1.Visible = True

            Dim item = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValueLabel")
            item.Text = HORI_AXIS_NAME

            item = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue")

            ' Starting the width at 70 matters because FitItemWidthToText only ever widens an item
            ' with a positive width.
            item.Width = 70
            item = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue")
            item.Visible = True


            hasVerticalAxis = (Descriptor.Bp2Count > 1)

            item1 = GetTooStripItemFromName(ToolStripOnLine, "VerticalValueSeparator")
            item1.Visible = hasVerticalAxis
            item1 = GetTooStripItemFromName(ToolStripOnLine, "VerticalValueLabel")
            item1.Visible = hasVerticalAxis

            item = GetTooStripItemFromName(ToolStripOnLine, "VerticalValueLabel")
            item.Text = VERTI_AXIS_NAME

            item = GetTooStripItemFromName(ToolStripOnLine, "VerticalValue")

            item.Width = 70
            item = GetTooStripItemFromName(ToolStripOnLine, "VerticalValue")
            item.Visible = hasVerticalAxis

            hasRelatedChannel = (Descriptor.Var_ReferenceChannelStatTabOFactoryName.Trim() <> "")

            item1 = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelSeparator")
            item1.Visible = hasRelatedChannel
            item1 = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelLabel")
            item1.Visible = hasRelatedChannel

            Dim MORE_HORI_AXIS_NAME As String

            MORE_HORI_AXIS_NAME = Descriptor.Var_ReferenceChannel_DisplayIdentifier.Trim()
            item = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelLabel")

            item.Text = Descriptor.Var_ReferenceChannel_DisplayIdentifier.Trim()

            item = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue")

            item.Width = 70
            item = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue")
            item.Visible = hasRelatedChannel
        Else
            Dim item1 = ToolStripOnLine.Items("BUTTON201")
            SetToolbarItemVisibility(item1, False)

            item1 = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValueSeparator")
            item1.Visible = False
            item1 = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValueLabel")
            item1.Visible = False
            item1 = GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue")
            item1.Visible = False

            item1 = GetTooStripItemFromName(ToolStripOnLine, "VerticalValueSeparator")
            item1.Visible = False
            item1 = GetTooStripItemFromName(ToolStripOnLine, "VerticalValueLabel")
            item1.Visible = False
            item1 = GetTooStripItemFromName(ToolStripOnLine, "VerticalValue")
            item1.Visible = False

            item1 = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelSeparator")
            item1.Visible = False
            item1 = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelLabel")
            item1.Visible = False
            item1 = GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue")
            item1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Curve variant: updates the related-channel and horizontal readouts, each formatted with 3
    ''' significant decimals and "." as separator. Each item is widened before its text is assigned.
    ''' </summary>
    Public Sub RefreshCurveAxisValue(value As Double, datoValueReferenceChannel As Double)
        Dim referenceText As String
        Dim valueText As String

        referenceText = NUM_to_STRINGA_decimali_significativi(datoValueReferenceChannel, 3, ".")

        FitItemWidthToText(referenceText, GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue"))


        GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue").Text = referenceText

        valueText = NUM_to_STRINGA_decimali_significativi(value, 3, ".")

        FitItemWidthToText(valueText, GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue"))
        GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue").Text = valueText

    End Sub

    ''' <summary>
    ''' Map variant: as RefreshCurveAxisValue, but it also fills the vertical readout from value2.
    ''' </summary>
    Public Sub RefreshMapAxisValue(value1 As Double, value2 As Double, datoValueReferenceChannel As Double)
        Dim referenceText As String
        Dim horizontalText As String, verticalText As String

        referenceText = NUM_to_STRINGA_decimali_significativi(datoValueReferenceChannel, 3, ".")

        FitItemWidthToText(referenceText, GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue"))
        GetTooStripItemFromName(ToolStripOnLine, "RelatedChannelValue").Text = referenceText

        horizontalText = NUM_to_STRINGA_decimali_significativi(value1, 3, ".")
        verticalText = NUM_to_STRINGA_decimali_significativi(value2, 3, ".")
        FitItemWidthToText(horizontalText, GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue"))
        GetTooStripItemFromName(ToolStripOnLine, "HorizontalValue").Text = horizontalText

        FitItemWidthToText(verticalText, GetTooStripItemFromName(ToolStripOnLine, "VerticalValue"))
        GetTooStripItemFromName(ToolStripOnLine, "VerticalValue").Text = verticalText
    End Sub

    ''' <summary>
    ''' Measures the text with AnimationGraphics and the item's font. Widths only grow, never
    ''' shrink. For example, an item 70 wide showing text that measures 85.3 becomes 85. Items with
    ''' zero width are left untouched.
    ''' </summary>
    Private Sub FitItemWidthToText(input_stringa As String, toolstripItem As ToolStripItem)
        Dim dim_stringa As SizeF = DimensionestringaGenerico(AnimationGraphics, input_stringa, toolstripItem.Font)

        If (toolstripItem.Width > 0) Then
            If (toolstripItem.Width < dim_stringa.Width) Then
                toolstripItem.Width = CInt(dim_stringa.Width)
            End If
        End If
    End Sub

    Private Sub UnregisterGridStyle(sender As Object, e As EventArgs)
        StyleManager.Unregister(Me.Grid_New)
    End Sub

    Private Sub OnControlAdded(sender As Object, e As ControlEventArgs)

    End Sub


    Private Sub OnControlRemoved(sender As Object, e As ControlEventArgs)

    End Sub


    ''' <summary>
    ''' Nevron calls OnAfterPaint after each panel paint. This callback draws the breakpoint values
    ''' and lines over the chart and then recalculates the chart layout.
    ''' </summary>
    Private Class ChartValuesPaintCallback
        Inherits NPaintCallback

        Private _owner As Controllo_tipo_CalibrationArray

        Public Sub New(ByVal PaintCallback_owner As Controllo_tipo_CalibrationArray)
            MyBase.New()
            _owner = PaintCallback_owner
        End Sub

        Public Overrides Sub OnAfterPaint(panel As Nevron.Chart.NPanel, e As NPanelPaintEventArgs)
            _owner.Chart3D_MostraValoriDeiBP()

            _owner.Chart3D_MostraLineeDeiBP_Controllo()

            _owner.Chart3d.RecalcLayout()
        End Sub

    End Class
    ''' <summary>
    ''' A callback that draws nothing over the chart; OnAfterPaint and DoNothing are both empty.
    ''' </summary>
    Private Class EmptyPaintCallback
        Inherits NPaintCallback

        Public Sub New()
            MyBase.New()

        End Sub

        Public Overrides Sub OnAfterPaint(panel As Nevron.Chart.NPanel, e As NPanelPaintEventArgs)

        End Sub

        Public Sub DoNothing()

        End Sub

    End Class

End Class

End Namespace
