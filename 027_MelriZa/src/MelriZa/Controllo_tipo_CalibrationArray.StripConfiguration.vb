' Builds, or refreshes in place, a Nevron strip chart that plots one row or one column of a
' calibration table, chosen by the grid's current cell. It reads the window's entry in
' AppState.DisplayState.FormStates(ArrayIndex) and works out a padded Y range from the table's
' value range. It then adds, in a fixed order, a solid line of the current values, a dashed line
' from ArrayContent.Vettore_default converted through a cloned scaling object, and optionally
' every other row or column in a lighter colour. A background-coloured area series and two X-axis
' constant lines follow. The refresh path finds these objects again by index, so it only works if
' the chart still holds the series layout that a full rebuild creates. Cursor position, axis
' limits and strip names are written back to the same form state and used for the header label.
#Region "Imports"

Imports VallaLin
Imports GallaNor.BitLib
Imports TalvaLor
Imports ECTBaseClassLibrary.IEC_61131
Imports ECTDbClassLibrary
Imports GallaNor
Imports GallaNor.MathModule
Imports LandaVik.MathModule
Imports IxneLor


Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Keyboard
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.Instrumentation
Imports DevComponents.Instrumentation.Marks
Imports DevComponents.SuperTooltips
Imports Nevron.GraphicsCore
Imports Nevron.Chart


Imports LandaVik.StringModule


Imports System.Math
Imports System.Resources


#If Tracciatura_Messaggi = True Then
#End If

#End Region

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl

#Region "Metodi"


    ''' <summary>
    ''' Passing True asks to reuse the existing series, labels and constant lines and only overwrite
    ''' their points and cursor values. The method turns this back to False whenever the chart's
    ''' series count does not match the layout expected for the current table type and toolbar
    ''' state. It returns early with nothing drawn when the chart, the scaling object, the window or
    ''' the chart instance is missing, or when the type code is not handled by the plotting Select.
    ''' </summary>
    Public Sub Configura_strip(Optional ByVal soloRefreshCOloriECursore As Boolean = False)

        Dim j As Integer
        Dim s As Integer
        Dim i, k As Double
        Dim k2 As Byte
        Dim k3 As ULong
        Dim Pm As Double
        Dim PM2 As Double

        ' Both checks come before any chart object is touched, so an early return here leaves the
        ' existing chart as it was.
        If StripGrafico Is Nothing Then Exit Sub
        ' A closed window's state is cleared (no scaling): Mono still moves the grid's current cell
        ' when it takes the window off the MDI client.
        If AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject Is Nothing Then Exit Sub
        Dim Dr, Dr5, Dr6 As DataRow
        Dim Cw As CtrlWinClass
        Dim ChartTemp As NCartesianChart
        Dim ScaleBpC1 As ScaleConverter

        Dim chartSeriesObject As NLineSeries

        Dim Ampiezza As Double
        Dim nuovoMinAss As Double
        Dim nuovoMaxAss As Double
        Dim AssexMin As Double
        Dim AssexMax As Double
        Dim minIng, maxIng As Double
        Dim minCalc, maxCalc As Double
        Dim binMin As ULong = 0
        Dim binMax As ULong = 0

        Dim axisView As NAxisView
        Dim cl1 As NAxisConstLine
        Dim cl2 As NAxisConstLine

        Dim CurrentSeries As NAreaSeries
        Dim i3, kl, k4, j4 As Integer
        Dim cellX, cellY As Integer
        Dim tmp As ToolStripItem

        ' As used below, cellX is the grid row (first argument of GetHeaderText, row 0 being the
        ' header row) and cellY is the grid column (column 0 being the header column).
        Call GetCurrentCellPosition(cellX, cellY)

        Dr = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow
        Dr5 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow
        Dr6 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow
        Dim BPPrefix1 As String
        BPPrefix1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1Prefix
        Dim BPPrefix2 As String
        BPPrefix2 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2Prefix
        ' The conversions below call BintoingDouble_X on the object returned by Clone, not on the
        ' instance held in form state.
        ScaleBpC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone

        Try
            ' Cw supplies TwoDChartType, which decides whether a two-dimensional table is cut
            ' along a row (value 2) or along a column (any other value).
            Cw = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        Try
            ChartTemp = StripGrafico.Charts(0)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' The refresh path reaches series by position, so the current count must equal what a
        ' rebuild would create. For the first group a rebuild creates three series: the solid
        ' line, the dashed line and the mouse-click area. Any other count forces a full rebuild.
        Select Case CInt(Dr("Type"))

            Case 2, 4, 62, 64, 72, 74
                If ChartTemp.Series.Count <> 3 Then
                    soloRefreshCOloriECursore = False
                End If
            Case 3, 5, 63, 65, 73, 75
                If Cw.TwoDChartType = 2 Then
                    tmp = Me.MenuStrip2d.Items("BUTTON15")
                    If ToolStripHighlighting.ToolStripHighlighter.IsNotHighlighted(tmp) Then
                        ' With BUTTON15 not highlighted, a row cut holds the active row, its
                        ' dashed line, every other row and the area series, so rows + 2 in all.
                        ' For example, 5 rows give 2 + 4 + 1 = 7 series. With BUTTON15 highlighted
                        ' only the three base series exist.
                        If ChartTemp.Series.Count <> (2 + (GetRowCount() - 1) + 1) Then
                            soloRefreshCOloriECursore = False
                        End If
                    Else
                        If ChartTemp.Series.Count <> 3 Then
                            soloRefreshCOloriECursore = False
                        End If
                    End If
                Else
                    tmp = Me.MenuStrip2d.Items("BUTTON15")
                    If ToolStripHighlighting.ToolStripHighlighter.IsNotHighlighted(tmp) Then
                        ' Same count for a column cut, using the column count instead. For
                        ' example, 8 columns give 2 + 7 + 1 = 10 series.
                        If ChartTemp.Series.Count <> (2 + (GetColumnCount() - 1) + 1) Then
                            soloRefreshCOloriECursore = False
                        End If
                    Else
                        If ChartTemp.Series.Count <> 3 Then
                            soloRefreshCOloriECursore = False
                        End If
                    End If
                End If

            ' These codes skip the count check. The plotting Select below has no branch for them
            ' either, so they end at its Case Else.
            Case 66, 67, 68, 69, 70, 71
        End Select


        i3 = 1
        k4 = GetRowCount()
        kl = 1
        j4 = GetColumnCount()
        ' Called with 1 and the row count, then 1 and the column count, so Pm and PM2 cover the
        ' whole table and not only the plotted strip. PM2 later also sets the height of the
        ' mouse-click area series.
        Call GetValueRange(i3, k4, kl, j4, Pm, PM2)
        AppState.DisplayState.FormStates(ArrayIndex).ValGraficoMin = Pm
        AppState.DisplayState.FormStates(ArrayIndex).ValGraficoMax = PM2

        ' Runs only before a full rebuild. A refresh keeps the chart objects and their handlers as
        ' they are.
        If Not soloRefreshCOloriECursore Then
            Call ResetEventiStripGrafico()
        End If

        Dim r4, r2 As Integer
        ' r2 is used as the first column plotted in row cuts, and r4 as the first row plotted in
        ' column cuts. Point indices and CURSOREX_INDEX are counted from these values.
        r4 = ColumnLimit()
        r2 = RowLimit()

        If Not soloRefreshCOloriECursore Then


            Try

                'imposta asse di profondità non visibile e proiezione
                ChartTemp.Axis(StandardAxis.Depth).Visible = False
                ChartTemp.Projection.SetPredefinedProjection(CType(16, PredefinedProjection))
                ChartTemp.LightModel.SetPredefinedLightModel(CType(13, PredefinedLightModel))
                ChartTemp.Axis(StandardAxis.PrimaryY).ScrollBar.Visible = True
                ChartTemp.Axis(StandardAxis.PrimaryX).ScrollBar.Visible = True

                ' Clearing series and constant lines here means the objects added below get
                ' indices starting at 0. The refresh path depends on those indices: Series(0),
                ' Series(1), Series(2) onward and the last series, plus ConstLines(0) and
                ' ConstLines(1).
                ChartTemp.Series.Clear()
                ChartTemp.Axis(StandardAxis.PrimaryX).ConstLines.Clear()
                ChartTemp.PaintCallback = New EmptyPaintCallback

                'disegna panels
                StripGrafico.Legends.Clear()

                'legge titoli precedenti e svuota 
                Dim t1 As String = ""
                Dim t2 As String = ""
                ' The two previous header texts are kept only when at least two labels exist.
                ' Otherwise both new headers start empty. Label 0 is rewritten at the end of this
                ' method, while label 1 is created hidden.
                If StripGrafico.Labels.Count > 1 Then
                    t1 = StripGrafico.Labels.Item(0).Text
                    t2 = StripGrafico.Labels.Item(1).Text
                End If
                StripGrafico.Labels.Clear()

                Dim l1 As NLabel = StripGrafico.Labels.AddHeader(t1)
                l1.TextStyle.FontStyle = New NFontStyle("Microsoft Sans Serif", GetCustomFontSize(AppState.DisplayState.ScaleFactor), FontStyle.Regular)
                l1.TextStyle.FillStyle = New NColorFillStyle(GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.RedCursor))
                Dim l2 As NLabel = StripGrafico.Labels.AddHeader(t2)
                l2.TextStyle.FontStyle = New NFontStyle("Microsoft Sans Serif", GetCustomFontSize(AppState.DisplayState.ScaleFactor), FontStyle.Regular)
                l2.TextStyle.FillStyle = New NColorFillStyle(GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.BlueValCursor))
                StripGrafico.Labels(1).Visible = False

                ' Panels are re-added in this order, the two headers and then the chart, after
                ' everything was cleared. This keeps the header docking in place around the chart.
                StripGrafico.Panels.Clear()
                StripGrafico.Panels.Add(l1)
                l1.DockMode = CType(5, PanelDockMode)
                l1.Padding = New NMarginsL(5, 0, 5, 0)
                StripGrafico.Panels.Add(l2)
                l2.DockMode = CType(5, PanelDockMode)
                l2.Padding = New NMarginsL(5, 0, 5, 0)
                StripGrafico.Panels.Add(ChartTemp)

                ' Called after the panels exist, so the proportions apply to the newly added
                ' header and chart panels.
                Call AggiornaPorporzioniGrafico2d()
                StripGrafico.Refresh()

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Exit Sub
            End Try


        End If

        AppState.DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = True
        AppState.DisplayState.FormStates(ArrayIndex).LastDato_Graph = "no"
        ' This is the same Sfondo_strip colour used for the mouse-click area series' border and
        ' fill.
        StripGrafico.BackColor = GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.Sfondo_strip)

        'carica parametri cursori
        colore_linea_cursore = ChartColorSource.ChartColorSettings.ChartColorValues.RedCursor
        colore_linea_valorecorrente = ChartColorSource.ChartColorSettings.ChartColorValues.BlueValCursor
        colore_linea_attiva_strip = ChartColorSource.ChartColorSettings.ChartColorValues.GreenStrip
        colore_linee_disattive_strip = ChartColorSource.ChartColorSettings.ChartColorValues.LightBlueStrip


        Select Case Cw.TwoDChartType
            Case 2
                tmp = Me.MenuStrip2d.Items("BUTTON15")
                If ToolStripHighlighting.ToolStripHighlighter.IsHighlighted(tmp) Then

                    i3 = cellX
                    k4 = cellX

                End If
            Case 1, 3
                tmp = Me.MenuStrip2d.Items("BUTTON15")
                If ToolStripHighlighting.ToolStripHighlighter.IsHighlighted(tmp) Then

                    kl = cellY
                    j4 = cellY

                End If
        End Select

        With Dr

            nuovoMinAss = Pm
            nuovoMaxAss = PM2
            ' A flat table (for example every cell 50, so Pm = PM2 = 50) gives no span. In that
            ' case the edit limits Var_MinEdit and Var_MaxEdit stored in the values row are used
            ' instead.
            If nuovoMaxAss - nuovoMinAss = 0 Then
                nuovoMinAss = CDbl(.Item("Var_MinEdit"))
                nuovoMaxAss = CDbl(.Item("Var_MaxEdit"))
            End If

            ' Computes the engineering limits reachable by the raw type from the clone, its byte
            ' length, the Signed flag and whether ELFVarType equals 3. The min and max are then
            ' put in order because the computed pair can come back reversed.
            Call MinMaxIngCalcolato(ScaleBpC1, Dialogs.CommonHelpers.GetTypeByteLength(Dr), 0, CBool(Dr("Signed")), CByte(Dr("ELFVarType")) = 3, minCalc, maxCalc, binMin, binMax)
            If minCalc < maxCalc Then
                minIng = minCalc
                maxIng = maxCalc
            Else
                minIng = maxCalc
                maxIng = minCalc
            End If

            ' Second fallback: if the edit limits are also equal, the range becomes the
            ' engineering limits of the type.
            If nuovoMaxAss - nuovoMinAss = 0 Then
                nuovoMinAss = minIng
                nuovoMaxAss = maxIng
            End If

            ' Adds a tenth of the span on each side, but the lower edge is never pushed below
            ' minIng; the upper edge is not clamped. For example, Pm = 20 and PM2 = 80 give a span
            ' of 60 and an axis of 14 to 86. With minIng = 15 the axis becomes 15 to 86.
            Ampiezza = nuovoMaxAss - nuovoMinAss
            nuovoMinAss -= Ampiezza / 10
            If nuovoMinAss < minIng Then nuovoMinAss = minIng
            nuovoMaxAss += Ampiezza / 10

            axisView = New NRangeAxisView(New NRange1DD(nuovoMinAss, nuovoMaxAss), True, True)
            ' The view is replaced when its begin or its end differs from the new range.
            If ChartTemp.Axis(StandardAxis.PrimaryY).View.GetViewRange(New NRange1DD, False).Begin <> nuovoMinAss Or ChartTemp.Axis(StandardAxis.PrimaryY).View.GetViewRange(New NRange1DD, False).End <> nuovoMaxAss Then
                ChartTemp.Axis(StandardAxis.PrimaryY).View = axisView
            End If
            If Not ChartTemp.Axis(StandardAxis.PrimaryY).Visible Then
                ChartTemp.Axis(StandardAxis.PrimaryY).Visible = True
            End If

            'Stampa le serie che cè al'interno
            Select Case CInt(.Item("Type"))

                Case 2, 4, 62, 64, 72, 74

                    ' One-dimensional table: X values come from header row 0. The first and last
                    ' header cells set AssexGraficoMin and AssexGraficoMax, whatever order the
                    ' headers are in.
                    AssexMin = ParseCellNumber(GetHeaderText(0, 1))
                    AssexMax = ParseCellNumber(GetHeaderText(0, GetColumnCount()))
                    AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin = MinOfDouble(AssexMin, AssexMax)
                    AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax = MaxOfDouble(AssexMin, AssexMax)

                    If Not soloRefreshCOloriECursore Then

                        ' Series 0 is the active strip. X comes from header row 0 and Y from the
                        ' cell text of row 1, parsed by ParseCellNumber. It is drawn solid with
                        ' the configured Spessore_linea_strip width.
                        chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                        chartSeriesObject.Name = "Line 1"
                        chartSeriesObject.MultiLineMode = MultiLineMode.Series
                        chartSeriesObject.DataLabelStyle.Visible = False
                        chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                        chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                        chartSeriesObject.BorderStyle.Width = New NLength(ChartColorSource.ChartColorSettings.ChartColorValues.Spessore_linea_strip, NGraphicsUnit.Pixel)
                        chartSeriesObject.BorderStyle.Pattern = LinePattern.Solid
                        chartSeriesObject.UseXValues = True
                        For j = r2 To GetColumnCount()
                            i = ParseCellNumber(GetHeaderText(0, j))
                            k = ParseCellNumber(GetHeaderText(1, j))
                            Dim DP As NDataPoint = New NDataPoint(i, k)
                            chartSeriesObject.AddDataPoint(DP)
                        Next
                    Else

                        ' Refresh overwrites points by position. Column j becomes point j - r2, so
                        ' with r2 = 2 the columns 2 to 5 fill points 0 to 3. Only the series count
                        ' is checked beforehand, not the number of points.
                        chartSeriesObject = ChartTemp.Series(0)
                        For j = r2 To GetColumnCount()
                            i = ParseCellNumber(GetHeaderText(0, j))
                            k = ParseCellNumber(GetHeaderText(1, j))
                            Dim DP As NDataPoint = New NDataPoint(i, k)
                            chartSeriesObject.StoreDataPoint(j - r2, DP)
                        Next

                    End If


                    If Not soloRefreshCOloriECursore Then

                        ' Series 1 is a 1-pixel dashed line on the same X values. Its Y values
                        ' come from the raw entries of ArrayContent.Vettore_default, converted
                        ' through the scaling clone instead of read from the grid text.
                        chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                        chartSeriesObject.Name = "Line 2"
                        chartSeriesObject.MultiLineMode = MultiLineMode.Series
                        chartSeriesObject.DataLabelStyle.Visible = False
                        chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                        chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                        chartSeriesObject.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                        chartSeriesObject.BorderStyle.Pattern = LinePattern.Dash
                        chartSeriesObject.UseXValues = True
                        For j = r2 To GetColumnCount()
                            i = ParseCellNumber(GetHeaderText(0, j))

                            ' One-byte types are read through the Byte variable and wider types
                            ' through the ULong variable before conversion. Byte length and the
                            ' Signed flag are passed to BintoingDouble_X in both cases.
                            If Dialogs.CommonHelpers.GetTypeByteLength(Dr) = 1 Then
                                k2 = ArrayContent.Vettore_default(0, 1, j)
                                k = ScaleBpC1.BintoingDouble_X(k2, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                            Else
                                k3 = ArrayContent.Vettore_default(0, 1, j)
                                k = ScaleBpC1.BintoingDouble_X(k3, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                            End If

                            Dim DP As NDataPoint = New NDataPoint(i, k)
                            chartSeriesObject.AddDataPoint(DP)
                        Next
                    Else

                        chartSeriesObject = ChartTemp.Series(1)
                        For j = r2 To GetColumnCount()
                            i = ParseCellNumber(GetHeaderText(0, j))

                            If Dialogs.CommonHelpers.GetTypeByteLength(Dr) = 1 Then
                                k2 = ArrayContent.Vettore_default(0, 1, j)
                                k = ScaleBpC1.BintoingDouble_X(k2, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                            Else
                                k3 = ArrayContent.Vettore_default(0, 1, j)
                                k = ScaleBpC1.BintoingDouble_X(k3, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                            End If

                            Dim DP As NDataPoint = New NDataPoint(i, k)
                            chartSeriesObject.StoreDataPoint(j - r2, DP)
                        Next

                    End If

                    ' The red cursor sits at the X header of the current column. CURSOREX_INDEX is
                    ' its one-based position among the plotted points; for example, cellY = 4 with
                    ' r2 = 2 gives 3.
                    AppState.DisplayState.FormStates(ArrayIndex).CURSOREX = ParseCellNumber(GetHeaderText(0, cellY))
                    AppState.DisplayState.FormStates(ArrayIndex).CURSOREX_INDEX = cellY - r2 + 1

                    AppState.DisplayState.FormStates(ArrayIndex).StripVXName = Dr5(BPPrefix1 & "Label")
                    AppState.DisplayState.FormStates(ArrayIndex).StripVYName = Dr("VarName" & AppState.DisplayState.TitleText)
                    AppState.DisplayState.FormStates(ArrayIndex).StripTitle = ""

                    ' A one-dimensional table has a single strip, so the active index is always 0
                    ' here.
                    _activeStripIndex = 0

                Case 3, 5, 63, 65, 73, 75
                    ' Value 2 cuts the table along the current row cellX, with X taken from header
                    ' row 0. Any other value cuts along the current column further below.
                    If Cw.TwoDChartType = 2 Then
                        AssexMin = ParseCellNumber(GetHeaderText(0, 1))
                        AssexMax = ParseCellNumber(GetHeaderText(0, GetColumnCount()))
                        AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin = MinOfDouble(AssexMin, AssexMax)
                        AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax = MaxOfDouble(AssexMin, AssexMax)
                        If AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax < AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin Then
                            Swap(AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin, AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax)
                        End If
                        s = cellX
                        ' The active strip index is zero-based, one less than the grid row number.
                        ' The series name keeps the one-based row.
                        _activeStripIndex = s - 1

                        If Not soloRefreshCOloriECursore Then

                            chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                            chartSeriesObject.Name = "Line " & CStr(s)
                            chartSeriesObject.MultiLineMode = MultiLineMode.Series
                            chartSeriesObject.DataLabelStyle.Visible = False
                            chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                            chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            chartSeriesObject.BorderStyle.Width = New NLength(ChartColorSource.ChartColorSettings.ChartColorValues.Spessore_linea_strip, NGraphicsUnit.Pixel)
                            chartSeriesObject.BorderStyle.Pattern = LinePattern.Solid
                            chartSeriesObject.UseXValues = True
                            For j = r2 To GetColumnCount()
                                i = ParseCellNumber(GetHeaderText(0, j))
                                k = ParseCellNumber(GetHeaderText(s, j))
                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.AddDataPoint(DP)
                            Next
                        Else

                            chartSeriesObject = ChartTemp.Series(0)
                            For j = r2 To GetColumnCount()
                                i = ParseCellNumber(GetHeaderText(0, j))
                                k = ParseCellNumber(GetHeaderText(s, j))
                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.StoreDataPoint(j - r2, DP)
                            Next

                        End If

                        AppState.DisplayState.FormStates(ArrayIndex).CURSOREX = ParseCellNumber(GetHeaderText(0, cellY))
                        AppState.DisplayState.FormStates(ArrayIndex).CURSOREX_INDEX = cellY - r2 + 1

                        AppState.DisplayState.FormStates(ArrayIndex).StripVXName = Dr5(BPPrefix1 & "Label")
                        AppState.DisplayState.FormStates(ArrayIndex).StripVYName = Dr("VarName" & AppState.DisplayState.TitleText)
                        ' The title joins the second breakpoint's label with the header text of
                        ' the plotted row.
                        AppState.DisplayState.FormStates(ArrayIndex).StripTitle = CStr(Dr6(BPPrefix2 & "Label")) & " " & GetHeaderText(s, 0)


                        s = cellX

                        If Not soloRefreshCOloriECursore Then

                            chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                            chartSeriesObject.Name = "Line " & CStr(s)
                            chartSeriesObject.MultiLineMode = MultiLineMode.Series
                            chartSeriesObject.DataLabelStyle.Visible = False
                            chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                            chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            chartSeriesObject.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                            chartSeriesObject.BorderStyle.Pattern = LinePattern.Dash
                            chartSeriesObject.UseXValues = True

                            For j = r2 To GetColumnCount()

                                i = ParseCellNumber(GetHeaderText(0, j))

                                If Dialogs.CommonHelpers.GetTypeByteLength(Dr) = 1 Then
                                    ' The dashed line reads Vettore_default at row s and column j,
                                    ' the same cell whose grid text feeds series 0.
                                    k2 = ArrayContent.Vettore_default(0, s, j)
                                    k = ScaleBpC1.BintoingDouble_X(k2, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                Else
                                    k3 = ArrayContent.Vettore_default(0, s, j)
                                    k = ScaleBpC1.BintoingDouble_X(k3, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                End If


                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.AddDataPoint(DP)
                            Next
                        Else


                            chartSeriesObject = ChartTemp.Series(1)
                            For j = r2 To GetColumnCount()
                                i = ParseCellNumber(GetHeaderText(0, j))

                                If Dialogs.CommonHelpers.GetTypeByteLength(Dr) = 1 Then
                                    k2 = ArrayContent.Vettore_default(0, s, j)
                                    k = ScaleBpC1.BintoingDouble_X(k2, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                Else
                                    k3 = ArrayContent.Vettore_default(0, s, j)
                                    k = ScaleBpC1.BintoingDouble_X(k3, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                End If


                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.StoreDataPoint(j - r2, DP)
                            Next

                        End If

                        tmp = Me.MenuStrip2d.Items("BUTTON15")
                        ' Only when BUTTON15 is not highlighted are all the other rows drawn as
                        ' thin light-blue lines. The active row is skipped, so these lines occupy
                        ' series 2 onward in ascending row order.
                        If ToolStripHighlighting.ToolStripHighlighter.IsNotHighlighted(tmp) Then

                            Dim Controllo_TotSerie2 As Integer
                            Controllo_TotSerie2 = 2


                            'carica le seire senza asse x evidenziato
                            For s = 1 To GetRowCount()
                                If s <> cellX Then
                                    If Not soloRefreshCOloriECursore Then

                                        chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                                        chartSeriesObject.Name = "Line " & CStr(s)
                                        chartSeriesObject.MultiLineMode = MultiLineMode.Series
                                        chartSeriesObject.DataLabelStyle.Visible = False
                                        chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                                        chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linee_disattive_strip)
                                        chartSeriesObject.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                                        chartSeriesObject.BorderStyle.Pattern = LinePattern.Solid
                                        chartSeriesObject.UseXValues = True
                                        For j = r2 To GetColumnCount()
                                            i = ParseCellNumber(GetHeaderText(0, j))
                                            k = ParseCellNumber(GetHeaderText(s, j))
                                            Dim DP As NDataPoint = New NDataPoint(i, k)
                                            chartSeriesObject.AddDataPoint(DP)
                                        Next

                                    Else
                                        ' The counter starts at 2 and advances only for rows that
                                        ' are not skipped, matching the order used at build time.
                                        ' For example, with 4 rows and cellX = 2, rows 1, 3 and 4
                                        ' refresh series 2, 3 and 4.
                                        chartSeriesObject = ChartTemp.Series(Controllo_TotSerie2)
                                        Controllo_TotSerie2 += 1
                                        For j = r2 To GetColumnCount()
                                            i = ParseCellNumber(GetHeaderText(0, j))
                                            k = ParseCellNumber(GetHeaderText(s, j))
                                            Dim DP As NDataPoint = New NDataPoint(i, k)
                                            chartSeriesObject.StoreDataPoint(j - r2, DP)
                                        Next

                                    End If
                                End If
                            Next
                        End If

                    Else

                        ' Column cut: X comes from header column 0 over the rows, and the current
                        ' column cellY is the active strip. Rows are walked from r4, so row j
                        ' becomes point j - r4.
                        AssexMin = ParseCellNumber(GetHeaderText(1, 0))
                        AssexMax = ParseCellNumber(GetHeaderText(GetRowCount(), 0))
                        AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin = MinOfDouble(AssexMin, AssexMax)
                        AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax = MaxOfDouble(AssexMin, AssexMax)
                        If AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax < AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin Then
                            Swap(AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin, AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMax)
                        End If


                        s = cellY
                        _activeStripIndex = s - 1


                        If Not soloRefreshCOloriECursore Then

                            chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                            chartSeriesObject.Name = "Line " & CStr(s)
                            chartSeriesObject.MultiLineMode = MultiLineMode.Series
                            chartSeriesObject.DataLabelStyle.Visible = False
                            chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                            chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            chartSeriesObject.BorderStyle.Width = New NLength(ChartColorSource.ChartColorSettings.ChartColorValues.Spessore_linea_strip, NGraphicsUnit.Pixel)
                            chartSeriesObject.BorderStyle.Pattern = LinePattern.Solid
                            chartSeriesObject.UseXValues = True
                            For j = r4 To GetRowCount()
                                i = ParseCellNumber(GetHeaderText(j, 0))
                                k = ParseCellNumber(GetHeaderText(j, s))
                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.AddDataPoint(DP)
                            Next

                        Else

                            chartSeriesObject = ChartTemp.Series(0)
                            For j = r4 To GetRowCount()
                                i = ParseCellNumber(GetHeaderText(j, 0))
                                k = ParseCellNumber(GetHeaderText(j, s))
                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.StoreDataPoint(j - r4, DP)
                            Next

                        End If

                        ' Here the cursor follows the current row. The position is counted from
                        ' r4; for example, cellX = 3 with r4 = 1 gives 3.
                        AppState.DisplayState.FormStates(ArrayIndex).CURSOREX = ParseCellNumber(GetHeaderText(cellX, 0))
                        AppState.DisplayState.FormStates(ArrayIndex).CURSOREX_INDEX = cellX - r4 + 1

                        ' The axes swap roles compared with a row cut: the X name comes from the
                        ' second breakpoint, and the title uses the first breakpoint's label plus
                        ' the column header.
                        AppState.DisplayState.FormStates(ArrayIndex).StripVXName = Dr6(BPPrefix2 & "Label")
                        AppState.DisplayState.FormStates(ArrayIndex).StripVYName = Dr("VarName" & AppState.DisplayState.TitleText)
                        AppState.DisplayState.FormStates(ArrayIndex).StripTitle = CStr(Dr5(BPPrefix1 & "Label")) & " " & GetHeaderText(0, s)


                        s = cellY
                        If Not soloRefreshCOloriECursore Then

                            chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                            chartSeriesObject.Name = "Line " & CStr(s)
                            chartSeriesObject.MultiLineMode = MultiLineMode.Series
                            chartSeriesObject.DataLabelStyle.Visible = False
                            chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                            chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            chartSeriesObject.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                            chartSeriesObject.BorderStyle.Pattern = LinePattern.Dash
                            chartSeriesObject.UseXValues = True
                            For j = r4 To GetRowCount()
                                i = ParseCellNumber(GetHeaderText(j, 0))
                                If Dialogs.CommonHelpers.GetTypeByteLength(Dr) = 1 Then
                                    k2 = ArrayContent.Vettore_default(0, j, s)
                                    k = ScaleBpC1.BintoingDouble_X(k2, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                Else
                                    k3 = ArrayContent.Vettore_default(0, j, s)
                                    k = ScaleBpC1.BintoingDouble_X(k3, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                End If
                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.AddDataPoint(DP)
                            Next
                        Else

                            chartSeriesObject = ChartTemp.Series(1)
                            For j = r4 To GetRowCount()
                                i = ParseCellNumber(GetHeaderText(j, 0))
                                If Dialogs.CommonHelpers.GetTypeByteLength(Dr) = 1 Then
                                    k2 = ArrayContent.Vettore_default(0, j, s)
                                    k = ScaleBpC1.BintoingDouble_X(k2, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                Else
                                    k3 = ArrayContent.Vettore_default(0, j, s)
                                    k = ScaleBpC1.BintoingDouble_X(k3, Dialogs.CommonHelpers.GetTypeByteLength(Dr), CBool(Dr("Signed")))
                                End If
                                Dim DP As NDataPoint = New NDataPoint(i, k)
                                chartSeriesObject.StoreDataPoint(j - r4, DP)
                            Next

                        End If
                        tmp = Me.MenuStrip2d.Items("BUTTON15")
                        If ToolStripHighlighting.ToolStripHighlighter.IsNotHighlighted(tmp) Then


                            Dim Controllo_TotSerie2 As Integer = 2

                            'carica le seire senza asse x evidenziato
                            For s = 1 To GetColumnCount()
                                If s <> cellY Then
                                    If Not soloRefreshCOloriECursore Then

                                        chartSeriesObject = ChartTemp.Series.Add(SeriesType.Line)
                                        chartSeriesObject.Name = "Line " & CStr(s)
                                        chartSeriesObject.MultiLineMode = MultiLineMode.Series
                                        chartSeriesObject.DataLabelStyle.Visible = False
                                        chartSeriesObject.LineSegmentShape = LineSegmentShape.Line
                                        chartSeriesObject.BorderStyle.Color = GetNETColorFromInt(colore_linee_disattive_strip)
                                        chartSeriesObject.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                                        chartSeriesObject.BorderStyle.Pattern = LinePattern.Solid
                                        chartSeriesObject.UseXValues = True
                                        For j = r4 To GetRowCount()
                                            i = ParseCellNumber(GetHeaderText(j, 0))
                                            k = ParseCellNumber(GetHeaderText(j, s))
                                            Dim DP As NDataPoint = New NDataPoint(i, k)
                                            chartSeriesObject.AddDataPoint(DP)
                                        Next
                                    Else

                                        chartSeriesObject = ChartTemp.Series(Controllo_TotSerie2)
                                        Controllo_TotSerie2 += 1
                                        For j = r4 To GetRowCount()
                                            i = ParseCellNumber(GetHeaderText(j, 0))
                                            k = ParseCellNumber(GetHeaderText(j, s))
                                            Dim DP As NDataPoint = New NDataPoint(i, k)
                                            chartSeriesObject.StoreDataPoint(j - r4, DP)
                                        Next

                                    End If

                                End If
                            Next
                        End If

                    End If


                ' Reached for any type code not listed above, including those that skipped the
                ' count check. When a rebuild ran first, the chart has already been cleared of
                ' series and constant lines at this point.
                Case Else
                    Exit Sub

            End Select


            If Not soloRefreshCOloriECursore Then
                'aggiunge serie vuota per click mouse
                CurrentSeries = ChartTemp.Series.Add(SeriesType.Area)
                CurrentSeries.Name = "Line MouseClick"
                CurrentSeries.DataLabelStyle.Visible = False
                CurrentSeries.BorderStyle.Color = GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.Sfondo_strip)
                CurrentSeries.BorderStyle.Pattern = LinePattern.Solid
                CurrentSeries.FillStyle = New NColorFillStyle(GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.Sfondo_strip))
                CurrentSeries.UseXValues = True

                For j = 1 To CType(ChartTemp.Series(0), NLineSeries).GetDataPointCount()
                    i = CDbl(CType(ChartTemp.Series(0), NLineSeries).XValues(j - 1))
                    k = PM2
                    '*** carica punto ***
                    Dim p1 As NDataPoint = New NDataPoint(i, k)
                    CurrentSeries.AddDataPoint(p1)
                Next
            Else
                'aggiunge serie vuota per click mouse
                CurrentSeries = ChartTemp.Series(ChartTemp.Series.Count - 1)
                ' Refresh reuses the last series and overwrites its points by index from the
                ' current X values of series 0.
                For j = 1 To CType(ChartTemp.Series(0), NLineSeries).GetDataPointCount()
                    i = CDbl(CType(ChartTemp.Series(0), NLineSeries).XValues(j - 1))
                    k = PM2
                    '*** carica punto ***
                    Dim p1 As NDataPoint = New NDataPoint(i, k)
                    CurrentSeries.StoreDataPoint(j - 1, p1)

                Next

            End If


            If Not soloRefreshCOloriECursore Then
                ' The blue line is added first and the red line second, so their indices are 0 and
                ' 1 on refresh. The fill colours take the cursor colours with an alpha of 125.
                cl1 = ChartTemp.Axis(StandardAxis.PrimaryX).ConstLines.Add()
                cl1.StrokeStyle.Color = GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.BlueValCursor)
                cl1.StrokeStyle.Width = New NLength(3)
                cl1.FillStyle = New NColorFillStyle(New NArgbColor(125, GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.BlueValCursor)))
            Else
                cl1 = ChartTemp.Axis(StandardAxis.PrimaryX).ConstLines(0)
            End If
            ' The blue line is placed 1000 X units below the smallest header. For example, headers
            ' from 0 to 100 put it at -1000.
            cl1.Value = AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin - 1000
            If Not soloRefreshCOloriECursore Then
                cl2 = ChartTemp.Axis(StandardAxis.PrimaryX).ConstLines.Add()
                cl2.StrokeStyle.Color = GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.RedCursor)
                cl2.StrokeStyle.Width = New NLength(1.5F)
                cl2.FillStyle = New NColorFillStyle(New NArgbColor(125, GetNETColorFromInt(ChartColorSource.ChartColorSettings.ChartColorValues.RedCursor)))
            Else
                cl2 = ChartTemp.Axis(StandardAxis.PrimaryX).ConstLines(1)
            End If
            ' The red line marks the current cell's X header, stored just above in CURSOREX for
            ' the active branch.
            cl2.Value = AppState.DisplayState.FormStates(ArrayIndex).CURSOREX
            ' The visible header reads the localized EDITPOINT text, the trimmed X name, " = " and
            ' the cursor X. The cursor X is formatted by NUM_to_STRINGA_decimali_significativi
            ' with 3 and ".".
            StripGrafico.Labels(0).Text = App.Devices.MdiController.GetLocalizedText("CalibrationArrayControl", "EDITPOINT", Nothing) & " " & AppState.DisplayState.FormStates(ArrayIndex).StripVXName.Trim & " = " & NUM_to_STRINGA_decimali_significativi(AppState.DisplayState.FormStates(ArrayIndex).CURSOREX, 3, ".")
            StripGrafico.Refresh()

        End With

    End Sub


#End Region

End Class
End Namespace
