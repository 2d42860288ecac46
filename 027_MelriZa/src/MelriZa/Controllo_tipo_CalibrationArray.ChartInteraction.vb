' Keeps a calibration array grid and its 2D chart in step, and prepares the control's texts,
' toolbar images and grid font. Verifica_grafico_possibile checks whether the header axes span
' enough to plot. HandleCalibrationClick and ResolveChartHit move the grid selection to the cell
' that matches the chart cursor or the clicked data point. ProcessMouseDownEventIn2dChart restyles
' the cursor marker and forwards right clicks. Shared state lives in
' AppState.DisplayState.FormStates(ArrayIndex): CURSOREX is matched against header values within
' 0.01, and selchange_proibito makes UpdateToolbarState ignore selection changes while
' ResetSelectionSilently repaints. The chart's TwoDChartType decides whether chart X maps to grid
' columns (types 1 and 2) or rows (type 3).
Imports GallaNor.EvneZa
Imports GallaNor.FileAndDirectoryFunctionsModule
Imports GallaNor.ArraysModule
Imports IxneLor.FormAndControlModule
Imports GallaNor.StringsModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.tabella_allarmi
Imports LandaVik.tabella_scale
Imports LandaVik.tabella_Plot
Imports ECTColorPicker
Imports GallaNor
Imports VallaLin

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements IDisplayControl


    ''' <summary>
    ''' Set by ApplyLocalization to the grid font height plus 3, after the font has been replaced,
    ''' so a font height of 13 gives 16.
    ''' </summary>
    Private cell_height As Integer

    ''' <summary>
    ''' Returns False when a header axis spans less than 0.01, because a chart with start and end
    ''' equal has no range to draw. For example, first and last column headers of 100 and 100.005
    ''' differ by 0.005, so the result is False. Type codes not listed in the Select, and codes 66
    ''' to 71, return True without any check.
    ''' </summary>
    Public Function Verifica_grafico_possibile() As Boolean

        Dim inizio As Double
        Dim Fine As Double
        With AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow
            Select Case CInt(.Item("Type"))
                ' These types are checked on the column headers only: row 0, from column 1 to the
                ' last column.
                Case 2, 4, 62, 64, 72, 74
                    inizio = ParseCellNumber(GetHeaderText(0, 1))
                    Fine = ParseCellNumber(GetHeaderText(0, GetColumnCount()))
                    If Math.Abs(Fine - inizio) < 0.01 Then Return False
                ' These types are checked on the column headers, then on the row headers in column
                ' 0 from row 1 to the last row; either span being too small fails the check.
                Case 3, 5, 63, 65, 73, 75
                    inizio = ParseCellNumber(GetHeaderText(0, 1))
                    Fine = ParseCellNumber(GetHeaderText(0, GetColumnCount()))
                    If Math.Abs(Fine - inizio) < 0.01 Then Return False
                    inizio = ParseCellNumber(GetHeaderText(1, 0))
                    Fine = ParseCellNumber(GetHeaderText(GetRowCount(), 0))
                    If Math.Abs(Fine - inizio) < 0.01 Then Return False
                ' Codes 66 to 71 have empty branches and reach Return True unchecked.
                Case 66
                Case 67
                Case 68
                Case 69
                Case 70
                Case 71


            End Select
        End With

        Return True
    End Function

    ''' <summary>
    ''' Raising selchange_proibito around RefreshGridColors makes UpdateToolbarState exit early for
    ''' any selection event the repaint fires, and clearing it afterwards restores normal toolbar
    ''' updates.
    ''' </summary>
    Private Sub ResetSelectionSilently()
        AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
        Dim forza_edit_visibile As Boolean
        Dim togli_edit_visibile As Boolean = True
        RefreshGridColors(togli_edit_visibile, forza_edit_visibile)
        AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
    End Sub

    ''' <summary>
    ''' Counts visible data columns and rows from index 1, because index 0 holds the headers. It is
    ''' True only when both counts exceed 1. For example, 3 visible columns with a single visible
    ''' row give False.
    ''' </summary>
    Private Function HasEnoughCalibrationPoints() As Boolean
        Dim Counter As Integer
        Dim CheckCount As Integer
        CheckCount = 0
        For Counter = 1 To GetColumnCount()
            If IsColumnVisible2(Counter) Then
                CheckCount = CheckCount + 1
            End If
        Next
        Dim CheckCount2 As Integer
        CheckCount2 = 0
        For Counter = 1 To GetRowCount()
            If IsRowVisible2(Counter) Then
                CheckCount2 = CheckCount2 + 1
            End If
        Next
        If CheckCount > 1 And CheckCount2 > 1 Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Does nothing while selchange_proibito is set. BUTTON03 is shown unless the form is
    ''' read-only. Its enabled state comes from el_forza_canescrivere, which starts False and stays
    ''' False for a single selection. When more than one cell is selected, that flag is handed to
    ''' RiordinaSelezione together with the selected breakpoints.
    ''' </summary>
    Private Sub UpdateToolbarState()
        If AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito Then Exit Sub

        Dim el_forza_canescrivere As Boolean
        If Grid_New.SelectedCells.Count > 0 Then
            Dim cell As DataGridViewCell
            ' Takes the cell at the end of the SelectedCells collection, guarded by the Count
            ' check above so an empty selection is skipped.
            cell = Grid_New.SelectedCells(Grid_New.SelectedCells.Count - 1)
            HandleCellSelected(cell)
        End If
        el_forza_canescrivere = False
        If Not (GetOnlyOneSelected()) Then
            Dim selected_array As List(Of GridBPsIndexes) = New List(Of GridBPsIndexes)

            GetSelectedBreakpoints(selected_array)
            App.Devices.MdiController.CalibrationEditor.RiordinaSelezione(selected_array, el_forza_canescrivere)


        Else

            el_forza_canescrivere = False

        End If
        SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON03"), Not (AppState.DisplayState.FormStates(ArrayIndex).Base.ReadOnlyFlag))
        SetToolbarItemEnable(ToolStripVettore.Items("BUTTON03"), el_forza_canescrivere)
    End Sub

    Private Sub HandleCellSelected(cell As DataGridViewCell)
    End Sub

    ''' <summary>
    ''' Reloads the table with IsRemoteSessionOpen forced to False for the duration of the load,
    ''' then puts the saved value back. It waits for any pending bit sequence check before loading.
    ''' _isInitialized is cleared first, so it reports False until CALIBRATIONARRAY_CARICA_TABELLA
    ''' succeeds.
    ''' </summary>
    Public Function Ricaricami() As Boolean
        _isInitialized = False
        Dim temp_Vals_Changed_Flag = App.Devices.MdiController.IsRemoteSessionOpen
        App.Devices.MdiController.IsRemoteSessionOpen = False
        BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()
        _isInitialized = CALIBRATIONARRAY_CARICA_TABELLA(My.Forms.frmMDI)
        App.Devices.MdiController.IsRemoteSessionOpen = temp_Vals_Changed_Flag
        Return _isInitialized

    End Function


    ''' <summary>
    ''' Moves the grid selection to the header that matches the chart cursor X within 0.01. Right
    ''' clicks are ignored. A failed window lookup exits before IsUpdatingChart is set. Headers are
    ''' scanned from last to first, so when two headers fall within 0.01 the higher index wins. For
    ''' example, with CURSOREX 1500 and column 4's header at 1500, chart type 1 selects cell (1, 4).
    ''' </summary>
    Private Sub HandleCalibrationClick(MouseButton As MouseButtons)
        If MouseButton = MouseButtons.Right Then
            Exit Sub
        End If

        Dim ctrlwin As CtrlWinClass
        Try
            ctrlwin = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub

        End Try

        IsUpdatingChart = True
        Dim start_row As Integer
        Dim start_col As Integer

        GetCurrentCellPosition(start_row, start_col)

        Select Case ctrlwin.TwoDChartType

            ' Matches column headers and selects row 1. When the match is the column already
            ' current, no Exit For runs and the scan carries on toward lower columns.
            Case 1  ' chart per valore
                For Counter As Integer = GetColumnCount() To 1 Step -1
                    If Math.Abs(AppState.DisplayState.FormStates(ArrayIndex).CURSOREX - ParseCellNumber(GetHeaderText(0, Counter))) < 0.01 Then
                        If start_col <> Counter Then
                            If IsColumnVisible(Counter) And Not GetGridColumnIsDisplayed(Counter) Then
                                ScrollToColumn(Counter)
                            End If
                            SelectCell(1, Counter)
                            Exit For
                        End If
                    End If
                Next
            ' Keeps the current row and moves to the matching column, scrolling each into view if
            ' it is visible but off screen.
            Case 2 ' chart cross
                For Counter As Integer = GetColumnCount() To 1 Step -1
                    If Math.Abs(AppState.DisplayState.FormStates(ArrayIndex).CURSOREX - ParseCellNumber(GetHeaderText(0, Counter))) < 0.01 Then

                        If IsRowVisible(start_row) And Not GetGridRowIsDisplayed(start_row) Then
                            SetGridTopRow(start_row)
                        End If
                        If IsColumnVisible(Counter) And Not GetGridColumnIsDisplayed(Counter) Then
                            ScrollToColumn(Counter)
                        End If
                        SelectCell(start_row, Counter)
                        Exit For
                    End If
                Next
            ' Matches row headers in column 0 and keeps the current column.
            Case 3 ' grafico Dependent in base allo start_col
                For Counter As Integer = GetRowCount() To 1 Step -1
                    If Math.Abs(AppState.DisplayState.FormStates(ArrayIndex).CURSOREX - ParseCellNumber(GetHeaderText(Counter, 0))) < 0.01 Then
                        If IsRowVisible(Counter) And Not GetGridRowIsDisplayed(Counter) Then
                            SetGridTopRow(Counter)
                        End If
                        If IsColumnVisible(start_col) And Not GetGridColumnIsDisplayed(start_col) Then
                            ScrollToColumn(start_col)
                        End If
                        SelectCell(Counter, start_col)
                        Exit For
                    End If
                Next
        End Select

        ' Runs after any chart type, including unlisted ones that change no selection, so
        ' IsUpdatingChart is cleared in every case past the lookup.
        AppState.DisplayState.FormStates(ArrayIndex).LastDato_Graph = "no"
        IsUpdatingChart = False

    End Sub

    Public Sub StripGrafico_mousedown_secco(e As MouseEventArgs)
        ProcessMouseDownEventIn2dChart(e)
    End Sub

    ''' <summary>
    ''' Highlights the chart cursor and forwards right clicks. Only the first constant line on the
    ''' primary X axis is restyled, since Counter2 stays 0. It is first made transparent with zero
    ''' width, then redrawn in CursorColor at width 3 with a fill of that color at alpha 125. A
    ''' chart with no constant lines is left untouched.
    ''' </summary>
    Public Sub ProcessMouseDownEventIn2dChart(e As MouseEventArgs)

        Dim tooltxt As New System.Text.StringBuilder
        Dim Counter2 As Integer
        Counter2 = 0
        If StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Count > Counter2 Then
            ' ecco il rosso toglilo
            DirectCast(StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(Counter2), Nevron.Chart.NAxisMarker).StrokeStyle.Color = System.Drawing.Color.Transparent
            DirectCast(StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(Counter2), Nevron.Chart.NAxisMarker).StrokeStyle.Width = (New Nevron.GraphicsCore.NLength(0))
            StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(Counter2).FillStyle = New Nevron.GraphicsCore.NColorFillStyle(System.Drawing.Color.Transparent)
            DirectCast(StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(Counter2), Nevron.Chart.NAxisMarker).StrokeStyle.Color = GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.CursorColor)
            DirectCast(StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(Counter2), Nevron.Chart.NAxisMarker).StrokeStyle.Width = (New Nevron.GraphicsCore.NLength(3.0F))
            StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(Counter2).FillStyle = New Nevron.GraphicsCore.NColorFillStyle(New Nevron.GraphicsCore.NArgbColor(CByte(125), GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.CursorColor)))
        End If

        ' menu'eventuale
        If e.Button = MouseButtons.Right Then

            ' la prossima necessaria per calcolare le coordinate x, y nel pannello.
            Dim ev_ As New MouseEventArgs(e.Button, e.Clicks, e.X + StripGrafico.Location.X,
                                                                          e.Y + StripGrafico.Location.Y,
                                                                          e.Delta)

            ' The chart is passed as sender, with coordinates shifted by its Location so the
            ' receiver gets positions in the parent control rather than in the chart.
            RaiseEvent CalibrationArray_MouseDown_SWFMEA(StripGrafico, ev_)

            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' For a data point hit, finds the nearest vertex and reads its X. It then selects the cell of
    ''' the first series point whose X lies within 0.01 of it. Types 1 and 2 select column
    ''' RowLimit() plus the point index in the current row. Type 3 selects row ColumnLimit() plus
    ''' the point index in the current column. For example, RowLimit 1 and point index 2 select
    ''' column 3. A negative ArrayIndex returns an empty string before any lookup.
    ''' </summary>
    Private Function ResolveChartHit(e As MouseEventArgs, SenderChartHitBoxInfo As Nevron.Chart.NHitTestResult) As String

        If ArrayIndex < 0 Then Return ""
        Dim start_row As Integer
        Dim start_col As Integer
        GetCurrentCellPosition(start_row, start_col)

        Dim ElementOnChart As Integer = Fix(CInt(SenderChartHitBoxInfo.ChartElement))
        Dim Testo_tooltip As String = ""
        Dim ctrlwin As CtrlWinClass
        Try
            ctrlwin = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return ""

        End Try

        Dim XDataToShow As Double
        Select Case SenderChartHitBoxInfo.ChartElement
            Case Nevron.Chart.ChartElement.DataPoint

                Dim DataPointIndex As Integer
                GetNearest2dVertext(e, SenderChartHitBoxInfo, DataPointIndex)


                XDataToShow = CDbl(DirectCast(Me.StripGrafico.Charts(0).Series(0), Nevron.Chart.NLineSeries).XValues(DataPointIndex))

                Dim start_row1 As Integer = ColumnLimit()
                Dim start_col1 As Integer = RowLimit()
                For Counter As Integer = 0 To DirectCast(Me.StripGrafico.Charts(0).Series(0), Nevron.Chart.NLineSeries).GetDataPointCount() - 1
                    If Math.Abs(CDbl(DirectCast(Me.StripGrafico.Charts(0).Series(0), Nevron.Chart.NLineSeries).XValues(Counter)) - XDataToShow) < 0.01 Then

                        Select Case ctrlwin.TwoDChartType
                            Case 1
                                SelectCell(start_row, start_col1 + Counter)
                            Case 3
                                SelectCell(start_row1 + Counter, start_col)
                            Case 2

                                SelectCell(start_row, start_col1 + Counter)
                        End Select

                        Exit For
                    End If
                Next

                Me.StripGrafico.Refresh()
        End Select

        Return Testo_tooltip
    End Function

    ''' <summary>
    ''' Chooses between the hit point and the next point by comparing their on-screen distance to
    ''' the mouse, and writes the closer one to vxX. If the hit is the last point, vxX stays at the
    ''' hit index. For example, with hit index 4 and distances of 12.3 and 7.8, minrange becomes 12
    ''' and then vxX becomes 5.
    ''' </summary>
    Public Sub GetNearest2dVertext(e As MouseEventArgs, hitTestResult As Nevron.Chart.NHitTestResult, ByRef vxX As Integer)

        Dim chart As Nevron.Chart.NChart = Me.StripGrafico.Charts(0)
        Dim xySeries As Nevron.Chart.NLineSeries = DirectCast(chart.Series(0), Nevron.Chart.NLineSeries)
        Dim pointsCount As Integer = xySeries.GetDataPointCount()

        'Width And height of the sphere
        Dim sphereSize As New Nevron.GraphicsCore.NPointF()

        'XY Data value of the current point
        Dim dataPoint As New Nevron.GraphicsCore.NVector3DF()

        'XY Scale values of the current point
        Dim scalePoint As New Nevron.GraphicsCore.NVector3DF()

        'XY Client values of the current point
        Dim clientPoint As New Nevron.GraphicsCore.NVector3DF()

        ' find the nearest point to this point
        vxX = hitTestResult.DataPointIndex

        Dim xvalues(1) As Nevron.GraphicsCore.NPointF
        xvalues(0).X = CSng(DirectCast(chart.Series(0), Nevron.Chart.NLineSeries).XValues(hitTestResult.DataPointIndex))

        If hitTestResult.DataPointIndex < pointsCount - 1 Then
            xvalues(1).X = CSng(DirectCast(chart.Series(0), Nevron.Chart.NLineSeries).XValues(hitTestResult.DataPointIndex + 1))
        Else
            Exit Sub
        End If
        Dim minrange As Double = Double.MaxValue
        For Counter As Integer = 0 To 1

            dataPoint.X = xvalues(Counter).X
            dataPoint.Y = 0
            dataPoint.Z = 0

            'First, we need to transform the data X,Y values to scale X,Y values
            scalePoint.X = CSng(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(False, dataPoint.X))
            ' The Y scale value is computed and then overwritten with 0, so both candidates are
            ' projected on the same model baseline and X alone separates them.
            scalePoint.Y = CSng(chart.Axis(Nevron.Chart.StandardAxis.PrimaryY).TransformScaleToModel(False, dataPoint.Y))
            scalePoint.Y = 0

            ' A point whose transform to client space fails is skipped and cannot become the
            ' result.
            If chart.TransformModelToClient(Me.StripGrafico.View.Context, scalePoint, clientPoint) Then
                Dim currangeX As Double = Math.Sqrt((clientPoint.X - e.X) ^ 2 + (clientPoint.Y - e.Y) ^ 2)
                If currangeX < minrange Then
                    minrange = CInt(currangeX)
                    vxX = hitTestResult.DataPointIndex + Counter
                End If
            End If
        Next

    End Sub



    ''' <summary>
    ''' Scans the inclusive block of cells and returns their smallest and largest parsed values. The
    ''' seeds of 1.0E+18 and -1.0E+18 are replaced by the first cell read. An empty range, where
    ''' start exceeds end, returns the seeds unchanged.
    ''' </summary>
    Private Sub GetValueRange(start_row As Integer, end_row As Integer, start_col As Integer, end_col As Integer, ByRef minimum As Double, ByRef maximum As Double)
        minimum = 1.0E+18
        maximum = -1.0E+18
        For Counter As Integer = start_row To end_row
            For Counter2 As Integer = start_col To end_col
                Dim Currook As Double = ParseCellNumber(GetHeaderText(Counter, Counter2))
                If Currook < minimum Then
                    minimum = Currook
                End If
                If Currook > maximum Then
                    maximum = Currook
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Stops the timer flag and unlocks the display, then loads the form language and sets the six
    ''' edit option captions from the CalibrationArrayControl section. LoadToolbarImages must run
    ''' before the image list is assigned to both toolstrips and before BuildToolbars. The grid font
    ''' is replaced before cell_height is computed, so the height reflects the new font.
    ''' </summary>
    Private Sub ApplyLocalization()
        AppState.DisplayState.IsTimerRunning = False
        If AppState.DisplayState.IsLocked Then
            AppState.DisplayState.IsLocked = False
        End If
        Carico_lingua_form(App.Devices.MdiController.LanguageDataSet, AppState.DisplayState.TitleText, Me, Name, False)

        AbsCheckBox.Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITOPTIONS_ALGCHECKBOX", Nothing)
        PercCheckBox.Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITOPTIONS_PERCENTCHECKBOX", Nothing)
        AbsIncLayoutControlItem.Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITOPTIONS_ALGSMALL", Nothing)
        AbsShiftIncLayoutControlItem.Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITOPTIONS_ALGLARGE", Nothing)
        PercIncLayoutControlItem.Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITOPTIONS_PERCENTSMALL", Nothing)
        PercShiftIncLayoutControlItem.Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITOPTIONS_PERCENTLARGE", Nothing)
        LoadToolbarImages()
        ToolStripVettore.ImageList = _imageList
        ToolStripOnLine.ImageList = _imageList

        BuildToolbars()

        ' Only ToolStripButton items get the highlighter's transparent background; other item
        ' kinds keep their colors.
        For counter As Short = 0 To ToolStripVettore.Items.Count - 1
            If TypeOf (ToolStripVettore.Items(CType(counter, Integer))) Is ToolStripButton Then
                ToolStripVettore.Items(CType(counter, Integer)).BackColor = ToolStripHighlighting.ToolStripHighlighter.TransparentColor
            End If
        Next
        local_font_2D_manage()
        App.Devices.MdiController.LoadEditorSettings()
        cell_height = Grid_New.Font.Height + 3
    End Sub

    ''' <summary>
    ''' Applies Courier New at a size derived from the display scale factor when Presente_font finds
    ''' it installed; otherwise the grid keeps its current font.
    ''' </summary>
    Private Sub local_font_2D_manage()
        Dim font_name As String = "Courier New"
        If Presente_font(font_name) Then
            Dim local_font As Font
            local_font = New Font(font_name, GetCustomFontSize(AppState.DisplayState.ScaleFactor))
            Grid_New.Font = local_font
        End If
    End Sub

    ''' <summary>
    ''' Builds a new ImageList on each call, replacing the previous one. Each Add appends, so an
    ''' image's index is its position in this sequence. For example, the first graph is index 10,
    ''' reload is 22 and chronoreload is 30, out of 31 images.
    ''' </summary>
    Private Sub LoadToolbarImages()
        _imageList = New ImageList
        _imageList.Images.Add(My.Resources.piu)
        _imageList.Images.Add(My.Resources.meno)
        _imageList.Images.Add(My.Resources.linearizzazione)
        _imageList.Images.Add(My.Resources.breakpoint)
        _imageList.Images.Add(My.Resources.breakpoint_aggiungi)
        _imageList.Images.Add(My.Resources.breakpoint_aggiungi_n)
        _imageList.Images.Add(My.Resources.BreakPoint_delete)
        _imageList.Images.Add(My.Resources.record)
        _imageList.Images.Add(My.Resources.undo)
        _imageList.Images.Add(My.Resources.spreadsheet_16x16)
        _imageList.Images.Add(My.Resources.graph)
        _imageList.Images.Add(My.Resources.graph)
        _imageList.Images.Add(My.Resources.graph)
        _imageList.Images.Add(My.Resources.g3d_gr2)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.file_export_16x16)
        _imageList.Images.Add(My.Resources.print_printer_32x32)
        _imageList.Images.Add(My.Resources.reload)
        _imageList.Images.Add(My.Resources.back_16x16)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.disable)
        _imageList.Images.Add(My.Resources.chronoreload)


    End Sub

End Class
End Namespace
