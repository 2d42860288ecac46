' Routes keyboard and mouse input on the calibration editor control to grid navigation,
' calibration commands and chart upkeep. Key presses from child controls go through
' HandleGridKeyDown to CalibrationCommands.HandleCalibrationKey. Arrow keys and clicks on the 3D
' surface chart, and clicks on the 2D strip chart, become a new current cell in Grid_Filter by
' adding the chart's point index to the first visible breakpoint index. myWindowIndex picks this
' window's entry in ApplicationState.Calibrations. GetNearest3dVertext passes the clicked vertex
' back to the mouse-down handler through extern_current_x_index and extern_current_z_index.
' Several handlers do nothing until the editor's fully-loaded flag is set.
Option Explicit On

Imports LandaVik.KeyEventArgs
Imports IxneLor.OwnerDrawnControl
Imports System.Drawing
Imports DevComponents.AdvTree
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports GallaNor.OggettoDescrittoreClass
Imports IxneLor
Imports System.Windows.Forms.Form
Imports LandaVik.ECTListView
Imports LandaVik.FormAppearance
Imports IxneLor.FormAndControlModule
Imports System.Windows.Forms
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports Nevron.GraphicsCore
Imports App.Data
Imports App.State
Imports BpGridLayout
Imports Calibration.Conversion
Imports CalibrationGrid2
Imports Chart3dEditor

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Attaches HandleGridKeyDown to the KeyDown event of every control ControlsCollection gathers
    ''' from this control, then to four input controls by name. AddHandler adds a new subscription
    ''' each time, so calling this again makes each key press run the handler once more. Each
    ''' AddHandler has its own Try, so one failure is logged and the rest still get attached.
    ''' </summary>
    Public Sub CreaEventiPerKeyPreview()

        Dim FrmControlsCollection As ControlsCollection

        'imposto eventi per keyboard
        FrmControlsCollection = New ControlsCollection(Me)
        For Each ControlToInitialize As Control In FrmControlsCollection.Controls
            Try
                AddHandler ControlToInitialize.KeyDown, AddressOf HandleGridKeyDown
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Next ControlToInitialize

        Try
            AddHandler Valore_input_diretto.KeyDown, AddressOf HandleGridKeyDown
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            AddHandler correzione_assoluta_valore.KeyDown, AddressOf HandleGridKeyDown
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            AddHandler correzione_percentuale_valore.KeyDown, AddressOf HandleGridKeyDown
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            AddHandler correzione_1step_metodo_combo.KeyDown, AddressOf HandleGridKeyDown
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        ' Only the collection is released; the handlers stay attached to the controls.
        FrmControlsCollection = Nothing 'elimino la collection
    End Sub

    ''' <summary>
    ''' Passes a key press to CalibrationCommands.HandleCalibrationKey, with a shift flag of 0 or 1,
    ''' when an object is selected and the editor has fully loaded.
    ''' </summary>
    Private Sub HandleEditorKeyDown(ByVal e As Object, ByVal m As KeyEventArgs)
        Dim FinestraAttivaIndex As Integer
        Dim oggetto_richiesto As Integer
        Dim ActualKey As Int32
        Dim ShiftPressed As Integer

        ActualKey = m.KeyCode
        ' CInt(True) is -1 in Visual Basic, so Abs turns a held Shift into 1 and no Shift into 0.
        ShiftPressed = System.Math.Abs(CInt(m.Shift))
        FinestraAttivaIndex = myWindowIndex
        oggetto_richiesto = ApplicationState.Calibrations(FinestraAttivaIndex).indice_oggetto
        ' An object index of 0 is treated as nothing to act on, so the key is dropped.
        If oggetto_richiesto = 0 Then Exit Sub
        If ApplicationState.Calibrations(FinestraAttivaIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        'chiamo la routine che gestisce le pressioni ai tasti
        CalibrationCommands.HandleCalibrationKey(FinestraAttivaIndex, oggetto_richiesto, CType(ActualKey, Keys), ShiftPressed)
    End Sub

    ''' <summary>
    ''' Shared KeyDown handler for the editor's controls. It drops keys from the control named PARTI
    ''' and keys that arrive before loading finishes, and forwards the rest to HandleCalibrationKey.
    ''' </summary>
    Private Sub HandleGridKeyDown(ByVal e As Object, ByVal m As KeyEventArgs)
        Dim FinestraAttivaIndex As Integer
        Dim oggetto_richiesto As Integer
        Dim ActualKey As Int32
        Dim ShiftPressed As Integer

        ActualKey = m.KeyCode
        ' KeyData holds the modifier flags above the key code (Shift &H10000, Control &H20000, Alt
        ' &H40000), so this division yields a modifier mask rather than a plain shift flag.
        ' Ctrl+Shift+A is &H30041, which gives 3.
        ShiftPressed = m.KeyData \ &H10000
        FinestraAttivaIndex = myWindowIndex
        oggetto_richiesto = ApplicationState.Calibrations(FinestraAttivaIndex).indice_oggetto
        ' A ToolStripTextBox is a ToolStripItem, not a Control, so the cast in the name check
        ' would throw. The check is skipped for it.
        If TypeOf e Is ToolStripTextBox Then
        Else
            Try
                Select Case CType(e, Control).Name.ToUpper
                    ' The name test ignores case, so a control named Parti or parti is excluded
                    ' too.
                    Case "PARTI" : Exit Sub
                End Select
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
        ' Unlike HandleEditorKeyDown, an object index of 0 is still passed on here.
        If ApplicationState.Calibrations(FinestraAttivaIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        'chiamo la routine che gestisce le pressioni ai tasti
        CalibrationCommands.HandleCalibrationKey(FinestraAttivaIndex, oggetto_richiesto, m.KeyCode, ShiftPressed)
    End Sub

    ''' <summary>
    ''' Character key presses on the 3D chart are ignored here. Navigation keys reach
    ''' ChartkeyDownEvent through PreviewKeyDown.
    ''' </summary>
    Private Sub HandleKeyPress(ByVal e As Object, ByVal m As KeyPressEventArgs) Handles Chart3d.KeyPress
        Exit Sub
    End Sub

    ''' <summary>
    ''' Redraws the 3D surface when the chart is resized. It does nothing while the window is
    ''' unassigned, still loading, rebuilding its table list or preparing a value edit or array
    ''' load, or when no object is selected.
    ''' </summary>
    Private Sub UpdateWindowTables(ByVal e As Object, ByVal m As EventArgs) Handles Chart3d.Resize
        Dim sourceform As Integer
        Dim indice As Integer

        If myWindowIndex < 0 Then Exit Sub
        sourceform = myWindowIndex
        If ApplicationState.Calibrations(sourceform).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        If ApplicationState.Calibrations(sourceform).aggiornamento_lista_tabelle_in_corso Then Exit Sub
        If Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso Then Exit Sub
        indice = ApplicationState.Calibrations(sourceform).indice_oggetto
        If indice = 0 Then Exit Sub
        Surface3dEditor.RefreshChart(sourceform)
    End Sub

#Region "azioni del 3d chart"

    ' events of the 3d chart
    Public Sub On3dChartPreviewkeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles Chart3d.PreviewKeyDown
        Me.ProcessChartPreviewkeyDownEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Keeps only the key code, so modifier keys have no effect on chart navigation.
    ''' </summary>
    Public Sub ProcessChartPreviewkeyDownEvent(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        Me.ChartkeyDownEvent(e.KeyCode)
    End Sub

    ''' <summary>
    ''' Moves the grid's current cell one step with the arrow keys and ignores every other key. It
    ''' does no range check of its own.
    ''' </summary>
    Public Sub ChartkeyDownEvent(ByVal eKeyCode As Int32)
        Dim FinestraAttivaIndex As Integer
        Dim oggetto_richiesto As Integer
        Dim fromGridRowIndex As Integer
        Dim fromGridColumnIndex As Integer

        FinestraAttivaIndex = myWindowIndex
        oggetto_richiesto = ApplicationState.Calibrations(FinestraAttivaIndex).indice_oggetto
        If ApplicationState.Calibrations(FinestraAttivaIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        ' Left and Right change the second index, Up and Down the first. A current cell of (5, 2)
        ' becomes (5, 1) on Left and (6, 2) on Down.
        Select Case eKeyCode
            Case System.Windows.Forms.Keys.Left
                Grid_Filter.GetCurrentCellBPsIndexes(fromGridRowIndex, fromGridColumnIndex)
                Grid_Filter.SetCurrentCellCoordinates(oggetto_richiesto, fromGridRowIndex, fromGridColumnIndex - 1)

            Case System.Windows.Forms.Keys.Right
                Grid_Filter.GetCurrentCellBPsIndexes(fromGridRowIndex, fromGridColumnIndex)
                Grid_Filter.SetCurrentCellCoordinates(oggetto_richiesto, fromGridRowIndex, fromGridColumnIndex + 1)

            Case System.Windows.Forms.Keys.Up
                Grid_Filter.GetCurrentCellBPsIndexes(fromGridRowIndex, fromGridColumnIndex)
                Grid_Filter.SetCurrentCellCoordinates(oggetto_richiesto, fromGridRowIndex - 1, fromGridColumnIndex)

            Case System.Windows.Forms.Keys.Down
                Grid_Filter.GetCurrentCellBPsIndexes(fromGridRowIndex, fromGridColumnIndex)
                Grid_Filter.SetCurrentCellCoordinates(oggetto_richiesto, fromGridRowIndex + 1, fromGridColumnIndex)
        End Select
    End Sub

    Public Sub On3dChartMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart3d.MouseWheel
        Me.ProcessMouseWheelEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Maps the wheel to the zoom toolbar buttons: a positive Delta sends BUTTON01, a negative one
    ''' BUTTON02, and zero sends nothing.
    ''' </summary>
    Public Sub ProcessMouseWheelEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim FinestraAttivaIndex As Integer

        If myWindowIndex < 0 Then Exit Sub
        FinestraAttivaIndex = myWindowIndex
        If e.Delta > 0 Then
            ' zoom in
            CalibrationCommands.HandleToolbarButton(FinestraAttivaIndex, "BUTTON01")
        ElseIf e.Delta < 0 Then
            ' zoom out
            CalibrationCommands.HandleToolbarButton(FinestraAttivaIndex, "BUTTON02")
        End If
    End Sub

    Public Sub On3dChartMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart3d.MouseDown
        Me.ProcessMouseDownEventIn3dChartNevron(sender, e)
    End Sub

    ''' <summary>
    ''' Turns a click on the 3D surface into a grid cell. The chart's vertex indexes are offset by
    ''' the first visible breakpoints, and with Ctrl held the cell is also toggled in the
    ''' multi-selection.
    ''' </summary>
    Public Sub ProcessMouseDownEventIn3dChartNevron(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim sourceform As Integer
        Dim indice As Integer
        Dim detresult_label As String
        Dim detresult As New System.Text.StringBuilder
        Dim grid_x_index_local As Integer
        Dim grid_z_index_local As Integer

        Dim current_x_index As Integer
        Dim current_z_index As Integer

        If myWindowIndex < 0 Then Exit Sub
        sourceform = myWindowIndex
        indice = ApplicationState.Calibrations(sourceform).indice_oggetto
        Dim nCount As Int32
        ' Every watermark is hidden, so the hit test below runs with no watermark drawn.
        For nCount = 0 To Me.Chart3d.Watermarks.Count - 1
            ' hide all the watermarks
            Me.Chart3d.Watermarks(nCount).Visible = False
        Next nCount
        ' This call also sets extern_current_x_index and extern_current_z_index to the nearest
        ' vertex of the clicked quad. A click that is not on a surface data point gets no text and
        ' moves no cell (the fields still hold an earlier click's vertex).
        detresult_label = BuildSurfaceHitText(e.X, e.Y, Me.Chart3d.HitTest(e.X, e.Y))

        ' Chart vertex indexes start at the first visible breakpoint. The chart's X axis runs
        ' along Bp1 and its Z axis along Bp2, so the two offsets are added crosswise below.
        grid_x_index_local = CalibrationGridModule.GetFirstVisibleBp2Index(sourceform, indice)
        grid_z_index_local = CalibrationGridModule.GetFirstVisibleBp1Index(sourceform, indice)
        Grid_Filter.GetCurrentCellBPsIndexes(current_x_index, current_z_index)

        ' With first visible Bp2 3, first visible Bp1 1 and a clicked vertex X 2, Z 5, the target
        ' is (3+5, 1+2) = (8, 3). If (8, 3) is already current, or nothing was hit, the grid is
        ' left alone.
        If detresult_label <> "" And (grid_x_index_local + extern_current_z_index <> current_x_index Or grid_z_index_local + extern_current_x_index <> current_z_index) Then
            If My.Computer.Keyboard.CtrlKeyDown Then
                Dim curr_sel_cellList As System.Collections.Generic.List(Of GridBPsIndexes)
                curr_sel_cellList = New System.Collections.Generic.List(Of GridBPsIndexes)
                ApplicationState.CalibrationEditors(sourceform).Grid_Filter.GetSelectedCells(curr_sel_cellList)
                Dim removed As Boolean = False
                For Each temp_bpsindexes As GridBPsIndexes In curr_sel_cellList
                    ' A cell already in the selection is removed. Exit For follows at once because
                    ' the list is changed while it is being enumerated.
                    If temp_bpsindexes.Bp2Index_Base1 = grid_x_index_local + extern_current_z_index And temp_bpsindexes.Bp1Index_Base1 = grid_z_index_local + extern_current_x_index Then
                        removed = True
                        curr_sel_cellList.Remove(temp_bpsindexes)
                        Exit For
                    End If
                Next
                ' A cell that was not selected is added, so Ctrl+click toggles the cell.
                If Not removed Then
                    Dim temp_bspindexes As New GridBPsIndexes
                    temp_bspindexes.Bp2Index_Base1 = (grid_x_index_local + extern_current_z_index)
                    temp_bspindexes.Bp1Index_Base1 = (grid_z_index_local + extern_current_x_index)
                    curr_sel_cellList.Add(temp_bspindexes)
                End If
                ' The clicked cell becomes current before the edited selection list is written
                ' back.
                Grid_Filter.SetCurrentCellCoordinates(indice, CInt(grid_x_index_local + extern_current_z_index), CInt(grid_z_index_local + extern_current_x_index))
                ApplicationState.CalibrationEditors(sourceform).Grid_Filter.SetSelectedCells(indice, curr_sel_cellList)
            Else
                Grid_Filter.SetCurrentCellCoordinates(indice, CInt(grid_x_index_local + extern_current_z_index), CInt(grid_z_index_local + extern_current_x_index))
            End If
        End If

        ' The edit watermark is shown again, and the working-point watermark only when the
        ' calibration has a valid animation point.
        Me.Chart3d.Watermarks(Me.Index_Of_3d_Edit_watermark).Visible = True
        If ApplicationState.Calibrations(sourceform).ChartVar_ValidAnimationPoint Then
            Me.Chart3d.Watermarks(Me.Index_Of_3d_WorkingPoint_watermark).Visible = True
        End If
        ' The loop starts at 2, so positions 0 and 1 stay hidden unless one of them is the edit or
        ' working-point watermark shown just above.
        For nCount = 2 To Me.Chart3d.Watermarks.Count - 1
            'restore the watermarks to visible
            Me.Chart3d.Watermarks(nCount).Visible = True
        Next nCount
    End Sub

    ''' <summary>
    ''' Returns a non-empty text only when the hit is a surface data point; the caller reads an
    ''' empty string as no hit. For a hit, it finds the nearest vertex and refreshes the chart.
    ''' </summary>
    Private Function BuildSurfaceHitText(ByVal MouseX As Integer, ByVal MouseY As Integer, ByVal hitTestResult As NHitTestResult) As String
        Dim elementCode As Integer
        Dim Message As String
        Dim surfaceDataPointX As Integer
        Dim surfaceDataPointZ As Integer

        ' get the element that lies under the mouse cursor
        elementCode = Fix(CInt(hitTestResult.ChartElement))

        Message = ""

        Select Case hitTestResult.ChartElement
            Case ChartElement.SurfaceDataPoint
                Message += "Surface data point [" + hitTestResult.SurfaceDataPointX.ToString + ", " + hitTestResult.SurfaceDataPointZ.ToString
                ' The clicked cell's nearest corner reaches the caller through
                ' extern_current_x_index and extern_current_z_index.
                GetNearest3dVertext(MouseX, MouseY, hitTestResult.SurfaceDataPointX, hitTestResult.SurfaceDataPointZ, surfaceDataPointX, surfaceDataPointZ)
                Chart3d.Refresh()
            Case Else

        End Select

        Return Message

    End Function

    ''' <summary>
    ''' Treats the hit data point (X, Z) as one corner of a quad and projects all four corners to
    ''' screen space. The corner nearest the mouse goes into extern_current_x_index and
    ''' extern_current_z_index. It returns without changing them when the chart has no watermarks.
    ''' </summary>
    Public Sub GetNearest3dVertext(ByVal mouse_x As Integer, ByVal mouse_y As Integer, ByVal SurfaceDataPointX As Integer, ByVal SurfaceDataPointZ As Integer, ByRef vxX As Integer, ByRef vxZ As Integer)
        ' Find the Highlight Cursor watermark
        If Me.Chart3d.Watermarks.Count = 0 Then
            Return
        End If

        ' The edit watermark is used only as the reference for turning view coordinates into
        ' parent coordinates, so they can be compared with the mouse position.
        Dim p As NWatermark = Me.Chart3d.Watermarks(Index_Of_3d_Edit_watermark)

        ' get the chart and surface series
        Dim chart As NChart = Me.Chart3d.Charts(0)
        Dim Surface As NGridSurfaceSeries = CType(chart.Series(0), NGridSurfaceSeries)

        ' get model dimension
        Dim ModelDimensionX As Integer = Surface.Data.GridSizeX
        Dim ModelDimensionZ As Integer = Surface.Data.GridSizeZ

        Dim modelToView As New NModel3DToViewTransformation(Chart3d.View.Context, chart.Projection)

        Dim viewpoint As New NPointF
        Dim modelPoint As New NVector3DF
        Dim worldPoint As New NVector3DF

        ' define an array of the four points in the quad
        Dim points As GridCellIndex() = New GridCellIndex(4 - 1) {}

        ' The four corners are (X, Z), (X+1, Z), (X+1, Z+1) and (X, Z+1), in that order.
        points(0).Second = SurfaceDataPointZ
        points(0).First = SurfaceDataPointX

        points(1).Second = SurfaceDataPointZ
        points(1).First = SurfaceDataPointX + 1

        points(2).Second = SurfaceDataPointZ + 1
        points(2).First = SurfaceDataPointX + 1

        points(3).Second = SurfaceDataPointZ + 1
        points(3).First = SurfaceDataPointX

        Dim minDistance As Integer = Integer.MaxValue
        Dim index As Integer = 0

        ' find the nearest point
        Do
            ' compute the model point
            modelPoint.X = CSng(CDbl(Surface.XValues(points(index).First)))
            modelPoint.Z = CSng(CDbl(Surface.ZValues(points(index).Second)))
            ' The vertex height is the grid value at that corner, so a corner's screen position
            ' depends on its value as well as its X and Z.
            modelPoint.Y = CType(Surface.Data.GetDoubleValue(points(index).First, points(index).Second), Single)

            ' compute the world point
            worldPoint.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, modelPoint.X)
            ' Each model coordinate is scaled through its own axis before the projection turns it
            ' into a view point.
            worldPoint.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, modelPoint.Y)
            worldPoint.Z = chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, modelPoint.Z)

            ' convert the 3D world point to 2D view point
            modelToView.Transform(worldPoint, viewpoint)

            ' get the view point relative to the chart origin
            p.TransformViewPointToParent(viewpoint)

            ' measure the distance to the nearest data point
            Dim distance As Double = Math.Sqrt(Math.Pow(viewpoint.X - mouse_x, 2.0) + Math.Pow(viewpoint.Y - mouse_y, 2.0))
            ' The comparison is strict, so on a tie the earlier corner wins. With distances 12.4,
            ' 7.6, 9.0 and 20, minDistance goes to 12, then 8, and corner 1 (X+1, Z) is kept.
            If (distance < minDistance) Then
                minDistance = CInt(distance)
                extern_current_x_index = points(index).First
                extern_current_z_index = points(index).Second

            End If
            index += 1
        Loop While index < 4

    End Sub


    ''' <summary>
    ''' Turns a click on the 2D strip chart into a grid cell. The current-value marker is drawn
    ''' invisible during the hit test and then restored from GraphSettings.
    ''' </summary>
    Public Sub ProcessMouseDownEventIn2dChart(ByVal e As MouseEventArgs)
        Dim detresult_label As String
        Dim detresult As New System.Text.StringBuilder
        Dim fake_index As Integer

        If myWindowIndex < 0 Then Exit Sub
        'rimuovo il current value
        fake_index = 0
        CType(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(fake_index), NAxisMarker).StrokeStyle.Color = Color.Transparent
        CType(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(fake_index), NAxisMarker).StrokeStyle.Width = New NLength(0)
        StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(fake_index).FillStyle = New NColorFillStyle(Color.Transparent)
        detresult_label = GetMessage2D(e, StripGrafico.HitTest(e.X, e.Y))

        ' The marker is restored with the configured colour, a 3-pixel stroke and a fill of the
        ' same colour at alpha 125.
        CType(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(fake_index), NAxisMarker).StrokeStyle.Color = GetNETColorFromInt(StartupModule.GraphSettings.currentvalue_color)
        CType(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(fake_index), NAxisMarker).StrokeStyle.Width = New NLength(3.0F)
        StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(fake_index).FillStyle = New NColorFillStyle(New NArgbColor(CByte(125), GetNETColorFromInt(StartupModule.GraphSettings.currentvalue_color)))
    End Sub


    ''' <summary>
    ''' Maps a click on the strip's line series to a grid cell, keeping the cell's other coordinate.
    ''' The cell moves only when the hit is a data point.
    ''' </summary>
    Private Function GetMessage2D(ByVal e As MouseEventArgs, ByVal hitTestResult As NHitTestResult) As String
        Dim sourceform As Integer
        Dim indice As Integer

        Dim current_x_index As Integer
        Dim current_z_index As Integer
        Dim SurfaceDataPointX As Integer

        Dim elementCode As Integer
        Dim Message As String

        If myWindowIndex < 0 Then Return ""
        sourceform = myWindowIndex
        indice = ApplicationState.Calibrations(sourceform).indice_oggetto

        ' The current cell is read before the click so the coordinate the strip does not cover can
        ' be kept.
        Grid_Filter.GetCurrentCellBPsIndexes(current_x_index, current_z_index)

        ' get the element that lies under the mouse cursor
        elementCode = Fix(CInt(hitTestResult.ChartElement))

        Message = ""

        Select Case hitTestResult.ChartElement

            ' Only a hit on the series moves the cell: it carries the data point index the
            ' nearest-point lookup starts from. The background and other elements carry none
            ' (-1) and change nothing.
            Case ChartElement.DataPoint
                ' when the user clicks on the series we compute the nearest data point
                Me.GetNearest2dVertext(e, hitTestResult, SurfaceDataPointX)
                ' The X value of the nearer point is taken, then the series is scanned for the
                ' first point whose X lies within 0.01 of it. newJ can therefore be lower than the
                ' nearer point's own index when an earlier point has almost the same X.
                Dim current_x_value As Double = CType(CType(StripGrafico.Charts(0).Series(0), NLineSeries).XValues(SurfaceDataPointX), Double)
                Dim grid_x_index As Integer = CalibrationGridModule.GetFirstVisibleBp2Index(sourceform, indice)
                Dim grid_z_index As Integer = CalibrationGridModule.GetFirstVisibleBp1Index(sourceform, indice)
                For newJ As Integer = 0 To CType(StripGrafico.Charts(0).Series(0), NLineSeries).GetDataPointCount() - 1
                    If Math.Abs(CType(CType(StripGrafico.Charts(0).Series(0), NLineSeries).XValues(newJ), Double) - current_x_value) < 0.01 Then
                        ' found the data point
                        Select Case CType(ApplicationState.Calibrations(sourceform).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).StripRC
                            ' StripRC on the object descriptor chooses the direction: 1 and 3 move
                            ' along the first coordinate from the first visible Bp2, and 2 along
                            ' the second from the first visible Bp1. Any other value leaves the
                            ' cell as it is.
                            Case 1
                                Grid_Filter.SetCurrentCellCoordinates(indice, grid_x_index + newJ, current_z_index)
                            Case 3
                                Grid_Filter.SetCurrentCellCoordinates(indice, grid_x_index + newJ, current_z_index)
                            ' With first visible Bp1 4 and newJ 3, the cell becomes (current first
                            ' index, 7).
                            Case 2
                                Grid_Filter.SetCurrentCellCoordinates(indice, current_x_index, grid_z_index + newJ)
                        End Select
                        Exit For
                    End If
                Next newJ

                StripGrafico.Refresh()
        End Select

        Return Message
    End Function


    ''' <summary>
    ''' Chooses between the hit data point and the next one on the line series and writes the nearer
    ''' index to vxX. The hit index is kept when the hit is the last point or when neither point can
    ''' be projected.
    ''' </summary>
    Public Sub GetNearest2dVertext(ByVal e As MouseEventArgs, ByVal hitTestResult As NHitTestResult, ByRef vxX As Integer)
        ' get the chart and line series
        Dim chart As NChart = StripGrafico.Charts(0)
        Dim line As NLineSeries = CType(chart.Series(0), NLineSeries)

        ' get number of data points
        Dim dataPointCount As Integer = line.GetDataPointCount()

        Dim viewpoint As New Nevron.GraphicsCore.NPointF
        Dim modelPoint As New Nevron.GraphicsCore.NVector3DF
        Dim worldPoint As New Nevron.GraphicsCore.NVector3DF
        Dim clientPoint As New Nevron.GraphicsCore.NVector3DF

        ' Set first so the hit index is the result on every early exit.
        vxX = hitTestResult.DataPointIndex

        ' define an array of the two points around the hit
        Dim points As Nevron.GraphicsCore.NPointF() = New Nevron.GraphicsCore.NPointF(2 - 1) {}

        points(0).X = CType(CType(chart.Series(0), NLineSeries).XValues(hitTestResult.DataPointIndex), Single)
        ' For the last point there is no following point to compare with, so the hit index stands.
        If (hitTestResult.DataPointIndex < dataPointCount - 1) Then
            points(1).X = CType(CType(chart.Series(0), NLineSeries).XValues(hitTestResult.DataPointIndex + 1), Single)
        Else
            Exit Sub
        End If

        Dim minDistance As Double = Double.MaxValue
        Dim index As Integer = 0

        ' find the nearest point
        Do
            ' compute the model point
            modelPoint.X = points(index).X
            ' Both candidates are projected with Y and Z at 0, so they differ only in X and the
            ' one horizontally nearer the mouse wins.
            modelPoint.Y = 0
            modelPoint.Z = 0

            ' compute the world point
            worldPoint.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, modelPoint.X)
            worldPoint.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, modelPoint.Y)
            worldPoint.Y = 0

            ' convert the 3D world point to 2D client point
            If chart.TransformModelToClient(StripGrafico.View.Context, worldPoint, clientPoint) Then
                ' measure the distance to the nearest data point
                Dim distance As Double = Math.Sqrt(Math.Pow((clientPoint.X - e.X), 2.0) + Math.Pow((clientPoint.Y - e.Y), 2.0))
                ' If the hit is point 4 and points 4 and 5 land at client X 100 and 140 with the
                ' mouse at 125, the distances are 25 and 15, so vxX becomes 5.
                If (distance < minDistance) Then
                    minDistance = CInt(distance)
                    vxX = hitTestResult.DataPointIndex + index
                End If
            End If
            index += 1
        Loop While index < 2

    End Sub
#End Region

    ''' <summary>
    ''' Raises LoadReferenceCalibrationEvent with this window's index; the loading itself is left to
    ''' the event's subscribers.
    ''' </summary>
    Private Sub RaiseLoadReferenceCalibration(ByVal e As Object, ByVal m As EventArgs) Handles loadreferencecalibrationmenu.Click
        Dim sourceform As Integer

        sourceform = myWindowIndex

        RaiseEvent LoadReferenceCalibrationEvent(sourceform)
    End Sub

    ''' <summary>
    ''' Clears this window's reference calibration, then refreshes every loaded form and the main
    ''' form so nothing still shows the comparison.
    ''' </summary>
    Private Sub RefreshAfterReset(ByVal e As Object, ByVal m As EventArgs) Handles unloadreferencecalibrationmenu.Click
        Dim sourceform As Integer

        sourceform = myWindowIndex
        ComparisonModule.ClearReferenceCalibration(sourceform)
        CalibrationCommands.RefreshLoadedForms()
        My.Forms.MainForm.Refresh()
    End Sub

    ''' <summary>
    ''' Whenever the split container is resized, the 3D chart is placed just below Menu3d and sized
    ''' to fill the rest of Panel2.
    ''' </summary>
    Private Sub LayoutChart3d(ByVal e As Object, ByVal m As EventArgs) Handles SplitGridE3d.Resize

        If Not Chart3d Is Nothing Then
            Chart3d.Left = 0
            Chart3d.Top = Me.Menu3d.Height
            Chart3d.Width = SplitGridE3d.Panel2.Width
            Chart3d.Height = SplitGridE3d.Panel2.Height - Me.Menu3d.Height
        End If

    End Sub

    ''' <summary>
    ''' Does nothing when no object is selected. Otherwise it runs toolbar command BUTTON09 and then
    ''' refreshes the toolbar state for the same object.
    ''' </summary>
    Public Sub ApplyF8Logic(ByVal finestra As Integer)
        Dim indice As Integer

        indice = ApplicationState.Calibrations(finestra).indice_oggetto
        If indice = 0 Then Exit Sub

        CalibrationCommands.HandleToolbarButton(finestra, "BUTTON09")
        CalibrationGridModule.UpdateToolbarState(finestra, indice)

    End Sub

    Private Sub OnEmptyEvent(ByVal e As Object, ByVal m As EventArgs)
    End Sub

    ''' <summary>
    ''' In 3D view, copies the chart's current elevation and rotation into the selected object's
    ''' descriptor. They are written only when they differ, and any error is logged.
    ''' </summary>
    Public Sub MemoRotationParameters()
        Dim indice As Integer
        Dim finestra As Integer

        finestra = myWindowIndex
        indice = ApplicationState.Calibrations(finestra).indice_oggetto
        If indice = 0 Then Exit Sub
        If CalibrationGridModule.Is3dVisualization(finestra) = True Then
            Try
                If CType(ApplicationState.Calibrations(finestra).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ChartElevation <> Chart3d.Charts(0).Projection.Elevation Then CType(ApplicationState.Calibrations(finestra).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ChartElevation = Chart3d.Charts(0).Projection.Elevation
                If CType(ApplicationState.Calibrations(finestra).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ChartRotation <> Chart3d.Charts(0).Projection.Rotation Then CType(ApplicationState.Calibrations(finestra).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).ChartRotation = Chart3d.Charts(0).Projection.Rotation
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Although named for mouse-up, this handles MouseMove, so the view angles are stored on every
    ''' mouse move over the 3D chart.
    ''' </summary>
    Private Sub OnChartMouseUp(ByVal e As Object, ByVal m As MouseEventArgs) Handles Chart3d.MouseMove
        MemoRotationParameters()
    End Sub

    Private Sub HandleUnusedEvent(ByVal e As Object, ByVal m As EventArgs) Handles ECSX_UseFactoryNameAsSearchKeyMenu.Click
    End Sub

    Private Sub HandleEmptyNodeEvent(ByVal e As Object, ByVal m As EventArgs) Handles ECSX_UseDisplayIdentifierAsSearchKeyMenu.Click
    End Sub

    ''' <summary>
    ''' Collapsing a tree node re-runs the width fit without resetting the minimum width.
    ''' </summary>
    Private Sub OnTreeNodeChanged(ByVal e As Object, ByVal m As DevComponents.AdvTree.AdvTreeNodeEventArgs) Handles ElencoGruppiEOggettiTreeDEV.AfterCollapse
        AutoResizeTree(False)
    End Sub

    ''' <summary>
    ''' Sets the splitter so the object tree fits its widest node plus 40 pixels and returns that
    ''' width. It returns 0 and changes nothing unless ColumnsResizeMode is 1 and GrowAndShrinkTree
    ''' is non-zero.
    ''' </summary>
    Public Function AutoResizeTree(ByVal checkgroup As Boolean) As Integer
        Dim MaxCharCount As Integer

        If CalibrationGridModule.ColumnsResizeMode <> 1 Or CalibrationGridModule.GrowAndShrinkTree = 0 Then Exit Function
        MaxCharCount = 0
        ' Both refreshes run before measuring, so node widths reflect the tree as it is now drawn.
        ElencoGruppiEOggettiTreeDEV.Refresh()
        Refresh()
        If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            MeasureNodeWidths(checkgroup, ElencoGruppiEOggettiTreeDEV.Nodes(0), MaxCharCount)
        End If

        ' 40 pixels of margin are added to the measured width.
        MaxCharCount += 40
        ' A call with checkgroup True sets the minimum width that later calls cannot go below. If
        ' that call ends at 220 and a later collapse measures 100, the result is 140, which is
        ' raised to 220.
        If checkgroup Then minimumXTreeLimit = MaxCharCount
        If MaxCharCount < minimumXTreeLimit Then MaxCharCount = minimumXTreeLimit

        ' The splitter distance is the tree panel's width, so the tree gets exactly the computed
        ' width.
        MainSplitContainer1.SplitterDistance = MaxCharCount
        AutoResizeTree = MaxCharCount
    End Function

End Class
End Namespace
