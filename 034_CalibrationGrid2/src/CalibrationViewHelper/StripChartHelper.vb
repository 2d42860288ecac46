' Builds and maintains the strip chart shown beside a calibration grid. For the editor at index e
' it reads the selected object's descriptor and grid cells, then draws the highlighted curve, that
' curve's default values and, for two-dimensional objects, the other curves. It also places two
' vertical const lines: one for the edited breakpoint and one for the working point.
' BuildStripChart must run first, because UpdateWorkingPoint and UpdateMinMarker move
' ConstLines(0) and rewrite Labels(0) and Labels(1), all of which it creates. SelectNearestPoint
' moves the grid's current cell to match the chart's edit breakpoint, and WriteEditedPoint turns
' the typed value into raw bytes and writes them. ReadPointValue and CalcDataRange turn stored raw
' values into scaled numbers through the descriptor's scaling rows.
Imports App.State
Imports App.Data
Imports App.Menus
Imports CalibrationGrid2
Imports ChartAnimation
Imports CalibrationEditorCore
Imports GallaNor
Imports IxneLor
Imports LandaVik

Namespace CalibrationViewHelper
Module StripChartHelper
    ''' <summary>
    ''' True only while SelectNearestPoint is moving the grid's current cell; the early exits for a
    ''' right click or object index 0 happen before it is raised.
    ''' </summary>
    Dim StripInSelection As Boolean = False
    ''' <summary>
    ''' Colour integers copied from StartupModule.GraphSettings on each BuildStripChart and
    ''' converted with GetNETColorFromInt when used; _hlineColor draws the highlighted curve and its
    ''' default-value twin, while _llinesColor draws the remaining curves of multi-curve objects.
    ''' </summary>
    Public _cursorColor As Integer
    Public _hlineColor As Integer
    Public _currentValueColor As Integer
    Public _llinesColor As Integer
    ''' <summary>
    ''' Zero-based index of the highlighted curve. It is 0 for single-curve tipos, bp1 - 1 when the
    ''' two-dimensional branch has StripRC 2, and bp2 - 1 otherwise; for example, bp2 = 3 gives 2.
    ''' </summary>
    Public _currentBpIndex As Integer
    Public _pendingText As String

    ''' <summary>
    ''' Gives the first chart a 10-pixel inset on each side, expressed as ParentPercentage lengths,
    ''' so each value is divided by the control's width or height. In a 400x200 control, 10/400*100
    ''' = 2.5 for the first and third values and 10/200*100 = 5 for the second and fourth.
    ''' BuildStripChart calls it after re-adding the chart panel, and it can be called again
    ''' whenever the control is resized.
    ''' </summary>
    Public Sub ApplyChartMargins(ByVal e As Integer)
        ' A negative index or a strip control that has not been created yet leaves the chart
        ' untouched.
        If e < 0 Then Exit Sub
        If ApplicationState.CalibrationEditors(e).StripGrafico Is Nothing Then Exit Sub
        Dim go As Integer = 10
        Dim gv As Integer = 10
        Dim gh As Integer = 10
        Dim gb As Integer = 10
        ' A zero width or height would make the Single divisions produce infinite percentages, so
        ' nothing is changed until the control has a real size.
        If ApplicationState.CalibrationEditors(e).StripGrafico.Width > 0 And ApplicationState.CalibrationEditors(e).StripGrafico.Height > 0 Then
            Try
                Dim ch As Nevron.Chart.NChart = ApplicationState.CalibrationEditors(e).StripGrafico.Charts(0)
                If Not ch Is Nothing Then
                    Dim mH_l1, mH_l2 As Single
                    mH_l1 = CSng(go) / CSng(ApplicationState.CalibrationEditors(e).StripGrafico.Width) * 100.0F
                    mH_l2 = CSng(gh) / CSng(ApplicationState.CalibrationEditors(e).StripGrafico.Height) * 100.0F
                    Dim mV_l1, mV_l2 As Single
                    mV_l1 = CSng(gv) / CSng(ApplicationState.CalibrationEditors(e).StripGrafico.Width) * 100.0F
                    mV_l2 = CSng(gb) / CSng(ApplicationState.CalibrationEditors(e).StripGrafico.Height) * 100.0F
                    ' Only an unset bounds mode is replaced, so a mode chosen elsewhere survives
                    ' repeated calls. Cartesian charts get Stretch and every other chart kind gets
                    ' Fit.
                    If ch.BoundsMode = Nevron.GraphicsCore.BoundsMode.None Then 'imposto valori predefiniti
                        If Not (TypeOf ch Is Nevron.Chart.NCartesianChart) Then
                            ch.BoundsMode = Nevron.GraphicsCore.BoundsMode.Fit
                        Else
                            ch.BoundsMode = Nevron.GraphicsCore.BoundsMode.Stretch
                        End If
                    End If
                    ' Fill docking lets the chart take the space left after the two header labels,
                    ' which BuildStripChart docks to the top.
                    ch.DockMode = Nevron.Chart.PanelDockMode.Fill
                    ch.Padding = New Nevron.GraphicsCore.NMarginsL(New Nevron.GraphicsCore.NLength(mH_l1, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New Nevron.GraphicsCore.NLength(mH_l2, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New Nevron.GraphicsCore.NLength(mV_l1, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New Nevron.GraphicsCore.NLength(mV_l2, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage))
                End If
            Catch ex As Exception
                ' Any failure is only logged, and the chart keeps whatever padding it had before.
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the strip chart for editor e from scratch. It clears the series and const lines,
    ''' recreates the two header labels, and then lets the descriptor's tipo choose how the curves
    ''' are plotted. For every tipo that draws, Series(0) is the highlighted curve parsed from the
    ''' grid cells, drawn at the configured hline thickness, and a thin series beside it holds the
    ''' same points' values from Vettore_default scaled through riga(2). Unlisted tipos leave after
    ''' the header and animation state are reset, before the area series and const lines are added.
    ''' </summary>
    Public Sub BuildStripChart(ByVal e As Integer)
        Dim VMax, VMin As Double
        Dim min_x_graph, max_x_graph As Double
        Dim ValueRow_index As Integer
        Dim Y, inumyvalues, VYindex As Integer
        Dim VX, VY As Double
        Dim Value1 As Byte
        Dim Value1ING As ULong
        Dim bp1, bp2 As Integer
        bp1 = Nothing
        bp2 = Nothing
        ' The first output is used as a grid row index and the second as a column index, matching
        ' how SelectNearestPoint reads the same call into bp_row2D and bp_col2D. Together they
        ' choose the highlighted curve and the edit breakpoint.
        ApplicationState.CalibrationEditors(e).Grid_Filter.GetCurrentCellBPsIndexes(bp1, bp2)

        ' Runs before any StripGrafico access in this method, which reads Charts(0) straight away.
        ApplicationState.CalibrationEditors(e).CreaStripGrafico()
        ValueRow_index = ApplicationState.Calibrations(e).indice_oggetto
        ' First visible breakpoint indexes of the grid. Each curve loop starts at them rather than
        ' at 1, so breakpoints scrolled out before them are not plotted, and the EditBpValue_INDEX
        ' values below count from them.
        Dim bp2tmp As Integer = CalibrationGridModule.GetFirstVisibleBp2Index(e, ValueRow_index)
        Dim bp1tmp As Integer = CalibrationGridModule.GetFirstVisibleBp1Index(e, ValueRow_index)
        Dim Obj As Nevron.Chart.NChart
        Try
            Obj = ApplicationState.CalibrationEditors(e).StripGrafico.Charts(0)
            Obj.Axis(Nevron.Chart.StandardAxis.Depth).Visible = False
            Obj.Projection.SetPredefinedProjection(Nevron.GraphicsCore.PredefinedProjection.Front)
            Obj.LightModel.SetPredefinedLightModel(Nevron.GraphicsCore.PredefinedLightModel.FrontTop45)
            ' Old series and const lines are removed so repeated builds do not stack curves or
            ' cursor lines.
            Obj.Series.Clear()
            Obj.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Clear()
            ' A new paint callback is attached on each build and bound to this editor.
            Obj.PaintCallback = New StripPaintCallback(ApplicationState.CalibrationEditors(e))

            ApplicationState.CalibrationEditors(e).StripGrafico.Legends.Clear()
            Dim col_X_label, col_Y_label As String
            col_X_label = ""
            col_Y_label = ""
            ' Header texts survive a rebuild only when both labels already exist; on the first
            ' build both headers start empty.
            If ApplicationState.CalibrationEditors(e).StripGrafico.Labels.Count > 1 Then
                col_X_label = ApplicationState.CalibrationEditors(e).StripGrafico.Labels(0).Text
                col_Y_label = ApplicationState.CalibrationEditors(e).StripGrafico.Labels(1).Text
            End If
            ' Exactly two headers are re-added. Labels(0) later holds the edit-point text and
            ' Labels(1) the working-point text, and the other methods index them directly.
            ApplicationState.CalibrationEditors(e).StripGrafico.Labels.Clear()
            Dim tmp_label1 As Nevron.Chart.NLabel = ApplicationState.CalibrationEditors(e).StripGrafico.Labels.AddHeader(col_X_label)
            Dim font1 As Nevron.GraphicsCore.NFontStyle = New Nevron.GraphicsCore.NFontStyle("Microsoft Sans Serif", GetCustomFontSize(ApplicationState.StripFontSize), FontStyle.Regular)
            tmp_label1.TextStyle.FontStyle = font1
            ' Each header's text colour matches its const line: header 0 uses the cursor colour
            ' like the edit-breakpoint line, and header 1 uses the current-value colour like the
            ' working-point line.
            tmp_label1.TextStyle.FillStyle = New Nevron.GraphicsCore.NColorFillStyle(GetNETColorFromInt(StartupModule.GraphSettings.cursor_color))

            Dim tmp_label2 As Nevron.Chart.NLabel = ApplicationState.CalibrationEditors(e).StripGrafico.Labels.AddHeader(col_Y_label)
            Dim font2 As Nevron.GraphicsCore.NFontStyle = New Nevron.GraphicsCore.NFontStyle("Microsoft Sans Serif", GetCustomFontSize(ApplicationState.StripFontSize), FontStyle.Regular)
            tmp_label2.TextStyle.FontStyle = font2
            tmp_label2.TextStyle.FillStyle = New Nevron.GraphicsCore.NColorFillStyle(GetNETColorFromInt(StartupModule.GraphSettings.currentvalue_color))
            ' Panels are rebuilt with both labels docked to the top before the chart is added, so
            ' the chart fills what remains.
            ApplicationState.CalibrationEditors(e).StripGrafico.Panels.Clear()
            ApplicationState.CalibrationEditors(e).StripGrafico.Panels.Add(tmp_label1)
            tmp_label1.DockMode = Nevron.Chart.PanelDockMode.Top
            tmp_label1.Padding = New Nevron.GraphicsCore.NMarginsL(5, 0, 5, 0)
            ApplicationState.CalibrationEditors(e).StripGrafico.Panels.Add(tmp_label2)
            tmp_label2.DockMode = Nevron.Chart.PanelDockMode.Top
            tmp_label2.Padding = New Nevron.GraphicsCore.NMarginsL(5, 0, 5, 0)
            ApplicationState.CalibrationEditors(e).StripGrafico.Panels.Add(Obj)

            ' Margins are applied only after the chart is back among the panels, because
            ' ApplyChartMargins reads the control size and Charts(0).
            ApplyChartMargins(e)

        Catch ex As Exception
            ' On any failure the method stops here, which also skips the channel resets and curve
            ' drawing below.
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' Both animation channels are reset, and their last-written X strings are set to "no". No
        ' formatted number can equal that text, so the next UpdateWorkingPoint on either channel
        ' always redraws.
        ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        ' Marks the animated symbol as cleared. UpdateMinMarker resets a channel's string only
        ' after this has been set back to False.
        ApplicationState.Calibrations(e).SymbolClearingStatus = True
        ApplicationState.Calibrations(e).LastDatoX_Graph(1) = "no"
        ApplicationState.Calibrations(e).LastDatoX_Graph(2) = "no"

        ApplicationState.CalibrationEditors(e).StripGrafico.BackColor = GetNETColorFromInt(StartupModule.GraphSettings.background_color)
        ' Colour snapshot taken once per build; later changes to GraphSettings affect the curves
        ' only after the next rebuild.
        _cursorColor = StartupModule.GraphSettings.cursor_color
        _currentValueColor = StartupModule.GraphSettings.currentvalue_color
        _hlineColor = StartupModule.GraphSettings.hline_color
        _llinesColor = StartupModule.GraphSettings.llines_color

        Dim DescrObj As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(ValueRow_index)
        Dim row_Index As Integer
        ' Picks which descriptor row's scaling feeds CalcDataRange: row 3 when AsseCondiviso is
        ' set, otherwise row 2.
        If DescrObj.AsseCondiviso Then
            row_Index = 3
        Else
            row_Index = 2
        End If
        ' By default the value range covers every cell, rows 1..Bp2Count by columns 1..Bp1Count.
        Dim startRow As Integer = 1
        Dim stopRow As Integer = DescrObj.Bp2Count
        Dim startCol As Integer = 1
        Dim stopCol As Integer = DescrObj.Bp1Count

        ' With OneCurve, the scanned rectangle shrinks to one row or one column so the value range
        ' reflects a single curve. StripRC 2 pins the rows to bp1, and StripRC 1 or 3 pins the
        ' columns to bp2; for example, bp2 = 4 scans columns 4..4 only.
        Select Case DescrObj.StripRC
            Case 2
                If DescrObj.OneCurve Then
                    startRow = bp1
                    stopRow = bp1
                End If
            Case 1, 3
                If DescrObj.OneCurve Then
                    startCol = bp2
                    stopCol = bp2
                End If
        End Select

        ' Scans both the default and the displayed raw values over that rectangle. The scaled
        ' extremes are stored as ValGraficoMin and ValGraficoMax, and max_x_graph also becomes the
        ' height of the area series added after the curves.
        CalcDataRange(e, ValueRow_index, row_Index, startRow, stopRow, startCol, stopCol, min_x_graph, max_x_graph)

        ApplicationState.Calibrations(e).ValGraficoMin = min_x_graph
        ApplicationState.Calibrations(e).ValGraficoMax = max_x_graph

        ' Editing limits start from riga(2)'s MinEdit and MaxEdit when its flag is set; otherwise
        ' they start at ±1e19, so the calibration's own range alone narrows them.
        If DescrObj.riga(2).MinMaxEditflag Then
            VMin = DescrObj.riga(2).MinEdit
            VMax = DescrObj.riga(2).MaxEdit
        Else
            VMin = -1.0E+19
            VMax = 1.0E+19
        End If

        Dim CurrentScaling As ScaleConverter
        CurrentScaling = DescrObj.riga(row_Index).Scaling
        ' Byte count, bit count, sign and float flag of the object, which tell MinMaxIngCalcolato
        ' how wide the raw value can be.
        Dim NumBytes As Byte = DescrObj.BytesSingolaVar
        Dim NumBits As Byte = DescrObj.lunghezza_in_bytes.QBit
        Dim OggettoSigned As Boolean = DescrObj.Signed
        Dim OggettoIsFloat As Boolean = DescrObj.FloatValue

        Dim minVal_Cal As Double
        Dim maxVal_Cal As Double
        Dim MinBin As ULong = 0UL
        Dim MaxBin As ULong = 0UL

        '=========================================================================================================================
        '============   Ricava gli estremi di acquisizione dalla calibrazione
        MinMaxIngCalcolato(CurrentScaling, NumBytes, NumBits, OggettoSigned, OggettoIsFloat, minVal_Cal, maxVal_Cal, MinBin, MaxBin)

        Dim minVal As Double
        Dim maxVal As Double
        ' A decreasing scaling can yield maxVal_Cal below minVal_Cal, so the pair is ordered
        ' before narrowing VMin and VMax. For example, a range of 200..-50 gives minVal -50 and
        ' maxVal 200, and limits of ±1e19 become -50..200.
        If minVal_Cal < maxVal_Cal Then
            minVal = minVal_Cal
            maxVal = maxVal_Cal
            If minVal > VMin Then VMin = minVal
            If maxVal < VMax Then VMax = maxVal
        Else
            minVal = maxVal_Cal
            maxVal = minVal_Cal
            If minVal > VMin Then VMin = minVal
            If maxVal < VMax Then VMax = maxVal
        End If

        '=========================================================================================================================

        Select Case DescrObj.tipo
            ' For these tipos the X axis is the breakpoint index, not its header value, so the
            ' axis runs from 1 to Bp1Count. MinOfInt and MaxOfInt keep the pair ordered even when
            ' Bp1Count is below 1.
            Case 60, 61, 72, 74
                Dim Assex_min, Assex_max As Integer
                Assex_min = 1
                Assex_max = DescrObj.Bp1Count
                ApplicationState.Calibrations(e).AssexGraficoMin = MinOfInt(Assex_min, Assex_max)
                ApplicationState.Calibrations(e).AssexGraficoMax = MaxOfInt(Assex_min, Assex_max)
                If ApplicationState.Calibrations(e).AssexGraficoMax < ApplicationState.Calibrations(e).AssexGraficoMin Then
                    Swap(ApplicationState.Calibrations(e).AssexGraficoMin, ApplicationState.Calibrations(e).AssexGraficoMax)
                End If
                ' Series(0): the highlighted curve, drawn in the hline colour at the configured
                ' thickness; the area series later copies its X positions.
                Dim LineSeries1 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                LineSeries1.Name = "Line 1"
                LineSeries1.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                LineSeries1.DataLabelStyle.Visible = False
                LineSeries1.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                LineSeries1.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                LineSeries1.BorderStyle.Width = New Nevron.GraphicsCore.NLength(CSng(StartupModule.GraphSettings.hline_thickness), Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                LineSeries1.BorderStyle.Pattern = 65535
                LineSeries1.UseXValues = True
                ' X is the column index Y and Y comes from grid row 1, starting at the first
                ' visible column.
                For Y = bp1tmp To DescrObj.Bp1Count
                    VX = CDbl(Y)
                    VY = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(1, Y))
                    Dim Punto1 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                    LineSeries1.AddDataPoint(Punto1)
                Next

                ' Companion series at one pixel, holding the default values of the same positions.
                Dim LineSeries2 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                LineSeries2.Name = "Line 2"
                LineSeries2.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                LineSeries2.DataLabelStyle.Visible = False
                LineSeries2.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                LineSeries2.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                LineSeries2.BorderStyle.Width = New Nevron.GraphicsCore.NLength(1, Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                LineSeries2.BorderStyle.Pattern = 13107
                LineSeries2.UseXValues = True
                For Y = bp1tmp To DescrObj.Bp1Count
                    VX = CDbl(Y)
                    VYindex = 2
                    ' One-byte objects pass a Byte and wider ones a ULong, which selects the
                    ' matching BintoingDouble_X overload. Both use riga(2)'s scaling, so default
                    ' and grid values share one unit.
                    If DescrObj.BytesSingolaVar = 1 Then
                        Value1 = CByte(StartupModule.ContentArray.Vettore_default(e, 1, Y)) ' lo prendo dal modulo direttamente
                        VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1, DescrObj.BytesSingolaVar, DescrObj.Signed)
                    Else
                        Value1ING = CULng(StartupModule.ContentArray.Vettore_default(e, 1, Y))
                        VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1ING, DescrObj.BytesSingolaVar, DescrObj.Signed)
                    End If
                    Dim Punto2 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                    LineSeries2.AddDataPoint(Punto2)
                Next

                'intero array in uso per l'ascissa
                ApplicationState.Calibrations(e).EditBpValue = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, bp2))
                ' EditBpValue comes from column bp2's header cell. Its one-based position among
                ' the plotted points is bp2 - bp1tmp + 1; for example, bp2 = 5 with first visible
                ' column 3 gives 3.
                ApplicationState.Calibrations(e).EditBpValue_INDEX = bp2 - bp1tmp + 1
                ' riga(3) names the X axis and riga(2) the plotted values. A single-curve object
                ' has no title.
                ApplicationState.Calibrations(e).StripVXName = Trim(DescrObj.riga(3).VarName)
                ApplicationState.Calibrations(e).StripVYName = Trim(DescrObj.riga(2).VarName)
                ApplicationState.Calibrations(e).StripTitle = ""

                ResetStripState(e)

                ' A single curve always counts as index 0.
                _currentBpIndex = 0

            ' X values are the header cells of row 0. The axis span runs from the first to the
            ' last header, ordered by MinOfDouble and MaxOfDouble, so headers of 6000 and 800
            ' still give 800..6000.
            Case 2, 4, 62, 64 'array lin uno di singoli dati scalari e asse monodimensionale
                'uso del solo colonna standard temporale  
                Dim TempXVal As Double = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, 1))
                Dim TempXValUB As Double = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, DescrObj.Bp1Count))
                ApplicationState.Calibrations(e).AssexGraficoMin = MinOfDouble(TempXVal, TempXValUB)
                ApplicationState.Calibrations(e).AssexGraficoMax = MaxOfDouble(TempXVal, TempXValUB)

                If ApplicationState.Calibrations(e).AssexGraficoMax < ApplicationState.Calibrations(e).AssexGraficoMin Then
                    Swap(ApplicationState.Calibrations(e).AssexGraficoMin, ApplicationState.Calibrations(e).AssexGraficoMax)
                End If

                Dim LineSeries1 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                LineSeries1.Name = "Line 1"
                LineSeries1.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                LineSeries1.DataLabelStyle.Visible = False
                LineSeries1.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                LineSeries1.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                LineSeries1.BorderStyle.Width = New Nevron.GraphicsCore.NLength(CSng(StartupModule.GraphSettings.hline_thickness), Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                LineSeries1.BorderStyle.Pattern = 65535
                LineSeries1.UseXValues = True
                For Y = bp1tmp To DescrObj.Bp1Count
                    ' Unlike the index tipos, each point's X here is the column's header value.
                    VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, Y)) 'prendo il tempo avvicinandolo all' indice
                    VY = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(1, Y))

                    Dim Punto1 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                    LineSeries1.AddDataPoint(Punto1)
                Next

                Dim LineSeries2 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                LineSeries2.Name = "Line 2"
                LineSeries2.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                LineSeries2.DataLabelStyle.Visible = False
                LineSeries2.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                LineSeries2.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                LineSeries2.BorderStyle.Width = New Nevron.GraphicsCore.NLength(1, Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                LineSeries2.BorderStyle.Pattern = 13107
                LineSeries2.UseXValues = True
                ' Default-value twin on the same X headers, converted the same way as in the index
                ' branch.
                For Y = bp1tmp To DescrObj.Bp1Count
                    VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, Y))
                    VYindex = 2
                    If DescrObj.BytesSingolaVar = 1 Then
                        Value1 = CByte(StartupModule.ContentArray.Vettore_default(e, 1, Y)) ' lo prendo dal modulo direttamente
                        VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1, DescrObj.BytesSingolaVar, DescrObj.Signed)
                    Else
                        Value1ING = CULng(StartupModule.ContentArray.Vettore_default(e, 1, Y))
                        VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1ING, DescrObj.BytesSingolaVar, DescrObj.Signed)
                    End If
                    Dim Punto2 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                    LineSeries2.AddDataPoint(Punto2)
                Next

                'intero array in uso per l'ascissa
                ApplicationState.Calibrations(e).EditBpValue = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, bp2))
                ' Same one-based position rule as the index branch: bp2 - bp1tmp + 1.
                ApplicationState.Calibrations(e).EditBpValue_INDEX = bp2 - bp1tmp + 1
                ApplicationState.Calibrations(e).StripVXName = Trim(DescrObj.riga(3).VarName)
                ApplicationState.Calibrations(e).StripVYName = Trim(DescrObj.riga(2).VarName)
                ApplicationState.Calibrations(e).StripTitle = ""
                ResetStripState(e)

                _currentBpIndex = 0
            ' Two-dimensional tipos. StripRC 2 draws one curve per grid row, with X along the
            ' columns; any other StripRC draws one curve per grid column, with X along the rows.
            Case 3, 5, 63, 65, 73, 75 ' array lin due dimensioni e curve multiple piu la doppia tipologia di curva array 3D per moduli con parametri
                If DescrObj.StripRC = 2 Then
                    Dim TempXVal, TempXValUB As Double
                    ' With BpVirtuali the X axis uses plain indexes 1..Bp1Count instead of header
                    ' values, and the loops below set VX = Y to match.
                    If DescrObj.BpVirtuali Then
                        TempXVal = 1
                        TempXValUB = DescrObj.Bp1Count
                    Else
                        TempXVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, 1))
                        TempXValUB = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, DescrObj.Bp1Count))
                    End If

                    ApplicationState.Calibrations(e).AssexGraficoMin = MinOfDouble(TempXVal, TempXValUB)
                    ApplicationState.Calibrations(e).AssexGraficoMax = MaxOfDouble(TempXVal, TempXValUB)

                    If ApplicationState.Calibrations(e).AssexGraficoMax < ApplicationState.Calibrations(e).AssexGraficoMin Then
                        Swap(ApplicationState.Calibrations(e).AssexGraficoMin, ApplicationState.Calibrations(e).AssexGraficoMax)
                    End If
                    ' questo estremo massimo  ed il minimo vanno cercati anche rispettivamente per  bp1= ... e bp1```=...
                    inumyvalues = bp1
                    ' The highlighted curve is grid row bp1, the current row.
                    _currentBpIndex = CShort(inumyvalues - 1)

                    Dim LineSeries1 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                    LineSeries1.Name = "Line " & inumyvalues
                    LineSeries1.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                    LineSeries1.DataLabelStyle.Visible = False
                    LineSeries1.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                    LineSeries1.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                    LineSeries1.BorderStyle.Width = New Nevron.GraphicsCore.NLength(CSng(StartupModule.GraphSettings.hline_thickness), Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                    LineSeries1.BorderStyle.Pattern = 65535
                    LineSeries1.UseXValues = True
                    For Y = bp1tmp To DescrObj.Bp1Count
                        If DescrObj.BpVirtuali Then
                            VX = Y
                        Else
                            VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, Y)) 'prendo il tempo avvicinandolo all' indice
                        End If
                        ' Values of the highlighted row; the first GetCelltext argument is the row
                        ' and the second the column.
                        VY = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(inumyvalues, Y))

                        Dim Punto1 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                        LineSeries1.AddDataPoint(Punto1)
                    Next

                    'titolo del modulo
                    ApplicationState.Calibrations(e).EditBpValue = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, bp2))
                    ApplicationState.Calibrations(e).EditBpValue_INDEX = bp2 - bp1tmp + 1
                    ApplicationState.Calibrations(e).StripVXName = Trim(DescrObj.riga(3).VarName)
                    ApplicationState.Calibrations(e).StripVYName = Trim(DescrObj.riga(2).VarName)
                    ' The title joins riga(4)'s name with the header cell of the highlighted row.
                    ApplicationState.Calibrations(e).StripTitle = Trim(DescrObj.riga(4).VarName & " " & ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(inumyvalues, 0))

                    ResetStripState(e)

                    inumyvalues = bp1
                    ' Default values of the highlighted row, read from Vettore_default at (e, row,
                    ' column).
                    Dim LineSeries3 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                    LineSeries3.Name = "Line " & inumyvalues
                    LineSeries3.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                    LineSeries3.DataLabelStyle.Visible = False
                    LineSeries3.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                    LineSeries3.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                    LineSeries3.BorderStyle.Width = New Nevron.GraphicsCore.NLength(1, Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                    LineSeries3.BorderStyle.Pattern = 13107
                    LineSeries3.UseXValues = True
                    For Y = bp1tmp To DescrObj.Bp1Count
                        If DescrObj.BpVirtuali Then
                            VX = Y
                        Else
                            VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, Y)) 'prendo il tempo avvicinandolo all' indice
                        End If
                        VYindex = 2
                        If DescrObj.BytesSingolaVar = 1 Then
                            Value1 = CByte(StartupModule.ContentArray.Vettore_default(e, inumyvalues, Y)) ' lo prendo dal modulo direttamente
                            VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1, DescrObj.BytesSingolaVar, DescrObj.Signed)
                        Else
                            Value1ING = CULng(StartupModule.ContentArray.Vettore_default(e, inumyvalues, Y))
                            VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1ING, DescrObj.BytesSingolaVar, DescrObj.Signed)
                        End If
                        Dim Punto2 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                        LineSeries3.AddDataPoint(Punto2)
                    Next

                    ' Every other row from the first visible one is drawn thin in the llines
                    ' colour. The highlighted row is skipped so it is not drawn twice; for
                    ' example, Bp2Count 4, bp1 2 and first visible row 1 give rows 1, 3 and 4.
                    If Not DescrObj.OneCurve Then ' multicurva altrimenti linea unica
                        For inumyvalues = bp2tmp To DescrObj.Bp2Count
                            If inumyvalues = bp1 Then Continue For
                            Dim LineSeries2 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                            LineSeries2.Name = "Line " & inumyvalues
                            LineSeries2.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                            LineSeries2.DataLabelStyle.Visible = False
                            LineSeries2.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                            LineSeries2.BorderStyle.Color = GetNETColorFromInt(_llinesColor)
                            LineSeries2.BorderStyle.Width = New Nevron.GraphicsCore.NLength(1, Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                            LineSeries2.BorderStyle.Pattern = 65535
                            LineSeries2.UseXValues = True
                            For Y = bp1tmp To DescrObj.Bp1Count
                                If DescrObj.BpVirtuali Then
                                    VX = Y
                                Else
                                    VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, Y)) 'prendo il tempo avvicinandolo all' indice
                                End If
                                VY = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(inumyvalues, Y))
                                Dim Punto2 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                                LineSeries2.AddDataPoint(Punto2)
                            Next
                        Next
                    End If
                Else
                    ' Curves run down the columns here. X comes from column 0, the row headers,
                    ' and the axis span runs from row 1 to row Bp2Count, or 1..Bp2Count with
                    ' BpVirtuali.
                    Dim TempXVal, TempXValUB As Double

                    If DescrObj.BpVirtuali Then
                        TempXVal = 1
                        TempXValUB = DescrObj.Bp2Count
                    Else
                        TempXVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(1, 0))
                        TempXValUB = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(DescrObj.Bp2Count, 0))
                    End If

                    ApplicationState.Calibrations(e).AssexGraficoMin = MinOfDouble(TempXVal, TempXValUB)
                    ApplicationState.Calibrations(e).AssexGraficoMax = MaxOfDouble(TempXVal, TempXValUB)

                    If ApplicationState.Calibrations(e).AssexGraficoMax < ApplicationState.Calibrations(e).AssexGraficoMin Then
                        Swap(ApplicationState.Calibrations(e).AssexGraficoMin, ApplicationState.Calibrations(e).AssexGraficoMax)
                    End If

                    ' questo estremo massimo  ed il minimo vanno cercati anche rispettivamente per  bp1= ... e bp1```=...
                    inumyvalues = bp2
                    ' The highlighted curve is grid column bp2, the current column.
                    _currentBpIndex = CShort(inumyvalues - 1)

                    Dim LineSeries1 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                    LineSeries1.Name = "Line " & inumyvalues
                    LineSeries1.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                    LineSeries1.DataLabelStyle.Visible = False
                    LineSeries1.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                    LineSeries1.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                    LineSeries1.BorderStyle.Width = New Nevron.GraphicsCore.NLength(CSng(StartupModule.GraphSettings.hline_thickness), Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                    LineSeries1.BorderStyle.Pattern = 65535
                    LineSeries1.UseXValues = True

                    For Y = bp2tmp To DescrObj.Bp2Count
                        If DescrObj.BpVirtuali Then
                            VX = Y
                        Else
                            VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(Y, 0)) 'prendo il tempo avvicinandolo all' indice
                        End If
                        ' Row Y, column bp2: the cell values of the highlighted column.
                        VY = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(Y, inumyvalues))

                        Dim Punto1 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                        LineSeries1.AddDataPoint(Punto1)
                    Next
                    'titolo del modulo
                    ApplicationState.Calibrations(e).EditBpValue = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(bp1, 0))
                    ' The edit breakpoint is the current row's header, and its position is bp1 -
                    ' bp2tmp + 1. For example, bp1 = 6 with first visible row 4 gives 3.
                    ApplicationState.Calibrations(e).EditBpValue_INDEX = bp1 - bp2tmp + 1
                    ' Axis roles swap relative to the row-curve branch: riga(4) names X, and the
                    ' title uses riga(3) with the highlighted column's header.
                    ApplicationState.Calibrations(e).StripVXName = Trim(DescrObj.riga(4).VarName)
                    ApplicationState.Calibrations(e).StripVYName = Trim(DescrObj.riga(2).VarName)
                    ApplicationState.Calibrations(e).StripTitle = Trim(DescrObj.riga(3).VarName & " " & ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, inumyvalues))

                    ResetStripState(e)

                    inumyvalues = bp2
                    Dim LineSeries3 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                    LineSeries3.Name = "Line " & inumyvalues
                    LineSeries3.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                    LineSeries3.DataLabelStyle.Visible = False
                    LineSeries3.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                    LineSeries3.BorderStyle.Color = GetNETColorFromInt(_hlineColor)
                    LineSeries3.BorderStyle.Width = New Nevron.GraphicsCore.NLength(1, Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                    LineSeries3.BorderStyle.Pattern = 13107
                    LineSeries3.UseXValues = True

                    For Y = bp2tmp To DescrObj.Bp2Count
                        If DescrObj.BpVirtuali Then
                            VX = Y
                        Else
                            VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(Y, 0)) 'prendo il tempo avvicinandolo all' indice
                        End If
                        VYindex = 2
                        If DescrObj.BytesSingolaVar = 1 Then
                            ' Default values of column bp2, read row by row from Vettore_default
                            ' at (e, Y, column).
                            Value1 = CByte(StartupModule.ContentArray.Vettore_default(e, Y, inumyvalues)) ' lo prendo dal modulo direttamente
                            VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1, DescrObj.BytesSingolaVar, DescrObj.Signed)
                        Else
                            Value1ING = CULng(StartupModule.ContentArray.Vettore_default(e, Y, inumyvalues))
                            VY = DescrObj.riga(VYindex).Scaling.BintoingDouble_X(Value1ING, DescrObj.BytesSingolaVar, DescrObj.Signed)
                        End If

                        Dim Punto2 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                        LineSeries3.AddDataPoint(Punto2)
                    Next

                    If Not DescrObj.OneCurve Then ' multicurva altrimenti linea unica
                        ' Every other column from the first visible one is drawn thin in the
                        ' llines colour, skipping the highlighted column bp2.
                        For inumyvalues = bp1tmp To DescrObj.Bp1Count
                            If inumyvalues = bp2 Then Continue For
                            Dim LineSeries4 As Nevron.Chart.NLineSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Line), Nevron.Chart.NLineSeries)
                            LineSeries4.Name = "Line " & inumyvalues
                            LineSeries4.MultiLineMode = Nevron.Chart.MultiLineMode.Series
                            LineSeries4.DataLabelStyle.Visible = False
                            LineSeries4.LineSegmentShape = Nevron.Chart.LineSegmentShape.Line
                            LineSeries4.BorderStyle.Color = GetNETColorFromInt(_llinesColor)
                            LineSeries4.BorderStyle.Width = New Nevron.GraphicsCore.NLength(1, Nevron.GraphicsCore.NGraphicsUnit.Pixel)
                            LineSeries4.BorderStyle.Pattern = 65535
                            LineSeries4.UseXValues = True

                            For Y = bp2tmp To DescrObj.Bp2Count
                                If DescrObj.BpVirtuali Then
                                    VX = Y
                                Else
                                    VX = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(Y, 0)) 'prendo il tempo avvicinandolo all' indice
                                End If
                                VY = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(Y, inumyvalues))
                                Dim Punto2 As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VX, VY)
                                LineSeries4.AddDataPoint(Punto2)
                            Next
                        Next
                    End If

                End If
            Case Else
                ' Unlisted tipos stop here, so the chart keeps only its headers, with no series
                ' and no const lines.
                Exit Sub
        End Select
        ' An area series filled and outlined in the background colour. It has one point at height
        ' max_x_graph for each X of Series(0), so it spans the plotted X range up to the largest
        ' scaled value.
        Dim LineSeriesButt As Nevron.Chart.NAreaSeries = CType(Obj.Series.Add(Nevron.Chart.SeriesType.Area), Nevron.Chart.NAreaSeries)
        LineSeriesButt.Name = "Line MouseClick"
        LineSeriesButt.DataLabelStyle.Visible = False
        LineSeriesButt.BorderStyle.Color = GetNETColorFromInt(StartupModule.GraphSettings.background_color)
        LineSeriesButt.BorderStyle.Pattern = 65535
        LineSeriesButt.FillStyle = New Nevron.GraphicsCore.NColorFillStyle(GetNETColorFromInt(StartupModule.GraphSettings.background_color))
        LineSeriesButt.UseXValues = True

        Dim NUMPOINT As Integer
        ' Series(0) is always the highlighted curve, because the series were cleared and each
        ' branch adds that curve first.
        NUMPOINT = CType(Obj.Series(0), Nevron.Chart.NLineSeries).GetDataPointCount()
        Dim VXButt, VYButt As Double

        For Y = 1 To NUMPOINT
            ' XValues is zero-based while the loop counts from 1.
            VXButt = CDbl(CType(Obj.Series(0), Nevron.Chart.NLineSeries).XValues.Item(Y - 1))
            VYButt = max_x_graph
            Dim PuntoButt As Nevron.Chart.NDataPoint = New Nevron.Chart.NDataPoint(VXButt, VYButt)
            LineSeriesButt.AddDataPoint(PuntoButt)
        Next

        ' ConstLines(0) is the working-point line. It is parked 1000 units below AssexGraficoMin,
        ' outside the plotted range (for example, a minimum of 800 puts it at -200), until
        ' UpdateWorkingPoint moves it; UpdateMinMarker parks it there again.
        Dim XVertline As Nevron.Chart.NAxisConstLine = Obj.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Add()
        XVertline.StrokeStyle.Color = GetNETColorFromInt(StartupModule.GraphSettings.currentvalue_color)
        XVertline.StrokeStyle.Width = New Nevron.GraphicsCore.NLength(3)
        XVertline.FillStyle = New Nevron.GraphicsCore.NColorFillStyle(New Nevron.GraphicsCore.NArgbColor(125, GetNETColorFromInt(StartupModule.GraphSettings.currentvalue_color)))
        XVertline.Value = ApplicationState.Calibrations(e).AssexGraficoMin - 1000

        ' ConstLines(1) marks the edit breakpoint at EditBpValue in the cursor colour. No other
        ' method here moves it, so it changes only on a rebuild.
        Dim YHorizline As Nevron.Chart.NAxisConstLine = Obj.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Add()
        YHorizline.StrokeStyle.Color = GetNETColorFromInt(StartupModule.GraphSettings.cursor_color)
        YHorizline.StrokeStyle.Width = New Nevron.GraphicsCore.NLength(1.5F)
        YHorizline.FillStyle = New Nevron.GraphicsCore.NColorFillStyle(New Nevron.GraphicsCore.NArgbColor(125, GetNETColorFromInt(StartupModule.GraphSettings.cursor_color)))
        YHorizline.Value = ApplicationState.Calibrations(e).EditBpValue

        ' Header 0 shows the localized EDITPOINT text, the X name and EditBpValue with three
        ' significant decimals. Header 1 stays empty until a working point arrives.
        ApplicationState.CalibrationEditors(e).StripGrafico.Labels(0).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITPOINT", Nothing) & " " & ApplicationState.Calibrations(e).StripVXName.Trim() & " = " & NUM_to_STRINGA_decimali_significativi(ApplicationState.Calibrations(e).EditBpValue, 3, ".")
        ApplicationState.CalibrationEditors(e).StripGrafico.Labels(1).Text = ""

        ApplicationState.CalibrationEditors(e).StripGrafico.Refresh()

        DescrObj = Nothing

    End Sub

    ''' <summary>
    ''' Writes the number typed in BP3D_TEXT back to the object. The grid module's edit routine
    ''' checks the value first, and when its edf output comes back True the method stops without
    ''' writing. Otherwise the value goes through riga(1)'s Ingtobin_X to raw form and is written at
    ''' byte_inizio.QByte, as one byte for one-byte objects and as exactly two bytes for any other
    ''' size. After a successful write the text box is reformatted, 3D-type objects get their group
    ''' description and comparison colouring refreshed, and online sessions with TabelType 1 report
    ''' the changed address.
    ''' </summary>
    Public Sub WriteEditedPoint(ByVal e As Integer)
        Dim edf As Boolean = Nothing
        ' Buffer for the raw bytes; only the first one or two entries are passed to
        ' WriteCalibrationBytes.
        Dim NewValue(10) As Byte
        Dim leftMouseButton As Boolean = True
        Dim NewScritturaOK As Boolean = True
        Dim NomeVariabile As String
        Dim VSelected As Double
        Dim i_row_obj As Integer
        Dim edFon As Boolean = Nothing
        Dim con_view_pers_restore_index As Boolean
        Dim con_view_changed As Boolean = Nothing
        Dim ingOverflow As Boolean

        i_row_obj = ApplicationState.Calibrations(e).indice_oggetto
        Dim DescrObj As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj)
        NomeVariabile = DescrObj.riga(1).VarName
        ' Val reads the leading numeric part with '.' as the decimal separator, so text with no
        ' leading number gives 0.
        VSelected = Val(ApplicationState.CalibrationEditors(e).BP3D_TEXT.Text)
        '=========================================================================================================================================
        '=====   Conversione del valore in decimi per la decodifica interna

        If DescrObj.BytesSingolaVar = 1 Then
            ingOverflow = False
            Dim VSelBIN As Byte = CByte(DescrObj.riga(1).Scaling.Ingtobin_X(VSelected, DescrObj.BytesSingolaVar, DescrObj.Signed, ingOverflow))
            Dim Description As String = DescrObj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
            ' One-byte objects go through EditBinaryValue and wider ones through
            ' EditCalibrationValue. Both receive riga(1)'s name, format, unit, scaling and edit
            ' limits, and set edf.
            CalibrationGridModule.EditBinaryValue(e, ApplicationState.CalibrationEditors(e), VSelected, "", Description, ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj), DescrObj.riga(1).VarName, DescrObj.riga(1).Format, DescrObj.riga(1).Unita, DescrObj.riga(1).Scaling, DescrObj.riga(1).MinEdit, DescrObj.riga(1).MaxEdit, DescrObj.Signed, edf, False, "")
        Else
            ingOverflow = False
            Dim VSelBIN As Integer = CInt(DescrObj.riga(1).Scaling.Ingtobin_X(VSelected, DescrObj.BytesSingolaVar, DescrObj.Signed, ingOverflow))
            Dim Description As String = DescrObj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
            CalibrationGridModule.EditCalibrationValue(e, ApplicationState.CalibrationEditors(e), VSelected, "", Description, ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj), DescrObj.riga(1).VarName, DescrObj.riga(1).Format, DescrObj.riga(1).Unita, DescrObj.riga(1).Scaling, DescrObj.riga(1).MinEdit, DescrObj.riga(1).MaxEdit, DescrObj.Signed, edf, False, "")
        End If

        If edf Then Exit Sub

        ' Modo normale senza password

        If DescrObj.BytesSingolaVar = 1 Then
            ingOverflow = False
            ' The conversion is repeated for the write. CByte raises OverflowException when
            ' Ingtobin_X returns a value outside 0..255.
            Dim VSelBIN As Byte = CByte(DescrObj.riga(1).Scaling.Ingtobin_X(VSelected, DescrObj.BytesSingolaVar, DescrObj.Signed, ingOverflow))
            NewValue(0) = VSelBIN
            ' A failed write shows the error, resets the table and leaves without touching the
            ' text box.
            If Not CalibrationGridModule.WriteCalibrationBytes(e, DescrObj.byte_inizio.QByte, NewValue, 1, NewScritturaOK, ApplicationState.Calibrations(e).BasicCalibrationInfo.DD_PageSize) Then
                CalibrationGridModule.ShowErrorAndResetTable(e, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename)
                Exit Sub
            End If
        Else
            ingOverflow = False
            Dim VSelBIN As Integer = CInt(DescrObj.riga(1).Scaling.Ingtobin_X(VSelected, DescrObj.BytesSingolaVar, DescrObj.Signed, ingOverflow))
            ' Splits the integer into NewValue in the byte order given by the device's LSBMSB
            ' setting. When edFon comes back True, nothing is written.
            CalibrationGridModule.SplitIntToBytes(VSelBIN, NewValue, ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, edFon)
            If edFon Then Exit Sub
            If Not CalibrationGridModule.WriteCalibrationBytes(e, DescrObj.byte_inizio.QByte, NewValue, 2, NewScritturaOK, ApplicationState.Calibrations(e).BasicCalibrationInfo.DD_PageSize) Then
                CalibrationGridModule.ShowErrorAndResetTable(e, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename)
                Exit Sub
            End If
        End If
        ' The text box is rewritten in riga(1)'s format so it shows the value as stored.
        ApplicationState.CalibrationEditors(e).BP3D_TEXT.Text = FORMATTA_VALORE(VSelected, DescrObj.riga(1).Format)

        ' For 3D-type objects the "cdesc" group cell is rebuilt as "description - name :value",
        ' and the comparison colouring is redone using IsVectorFlagSet.
        If DescrObj.ThreeD_type Then
            CalibrationGridModule.UpdateGroupCellText(e, i_row_obj, "cdesc", DescrObj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1) & " - " & DescrObj.riga(1).VarName & " :" & FORMATTA_VALORE(VSelected, DescrObj.riga(1).Format), Nothing)
            con_view_pers_restore_index = CalibrationGridModule.IsVectorFlagSet(e)
            CalibrationGridModule.ColorizeComparison(e, con_view_pers_restore_index, con_view_changed, False)
        End If
        ' verify selected table        
        If CalibrationSession.IsOnline And ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 Then ' tabella selezionata in alto
            ' The absolute address is the selected table's start plus the object's byte offset,
            ' summed as Decimal before CUInt; a start of 4096 and an offset of 20 give 4116. The
            ' object's byte length is passed along with it.
            CalibrationGridModule.NotifyTableAddress(e, CUInt(CDec(ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()) + CDec(ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).byte_inizio.QByte)), ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).lunghezza_in_bytes.QByte)
        End If
        DescrObj = Nothing

    End Sub

    Public Sub ResetStripState(ByVal e As Integer)
        Try

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one object's raw bytes into a four-byte buffer, passing the online flag and the
    ''' selected table's start address to Leggi_1_valore_per_oggetto. The bytes are then combined
    ''' with CalcolavaloreDaArray and scaled through riga(1).
    ''' </summary>
    Public Function ReadPointValue(ByVal e As Integer, ByVal i_row_obj As Integer) As Double
        Dim Sourcebyte(3) As Byte
        Dim LR As Byte
        Dim reallp As UInt32
        Dim risULNG As Double
        Dim ReadFlag As Boolean = True
        ' GiaLetto is saved here and restored after the read, so a chart-driven read leaves the
        ' object's flag as it was.
        Dim GiaLetto As Boolean = ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).GiaLetto

        ApplicationState.Calibrations(e).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj), Sourcebyte, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), ReadFlag)
        ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).GiaLetto = GiaLetto

        reallp = CalcolavaloreDaArray(Sourcebyte)
        With ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj)
            ' Two-byte objects pass a ULong. Any other size is narrowed with CByte, which raises
            ' OverflowException when the combined value exceeds 255.
            If .BytesSingolaVar = 2 Then
                risULNG = .riga(1).Scaling.BintoingDouble_X(CULng(reallp), .BytesSingolaVar, .Signed)
            Else
                LR = CByte(reallp)
                risULNG = .riga(1).Scaling.BintoingDouble_X(LR, .BytesSingolaVar, .Signed)
            End If
        End With
        Return risULNG
    End Function

    ''' <summary>
    ''' Hands the chart's mouse-down event to the editor's 2D chart handler unchanged.
    ''' </summary>
    Public Sub OnStripMouseDown(ByVal e As Integer, ByVal m As System.Windows.Forms.MouseEventArgs)
        ApplicationState.CalibrationEditors(e).ProcessMouseDownEventIn2dChart(m)
    End Sub

    ''' <summary>
    ''' Moves the grid's current cell to the breakpoint whose header lies within 0.01 of
    ''' EditBpValue. The search runs from the last breakpoint back to the first, so the
    ''' highest-index match wins, and the grid scrolls first when the target is hidden. For example,
    ''' EditBpValue 2.5 with row headers 1, 2.5 and 4 selects row 2. The channel's last X string is
    ''' then set to "no", forcing the next working-point update to redraw.
    ''' </summary>
    Public Sub SelectNearestPoint(ByVal e As Integer, ByVal Button As System.Windows.Forms.MouseButtons)

        ' Right clicks are ignored, and object index 0 is treated as no selection.
        If Button = System.Windows.Forms.MouseButtons.Right Then Exit Sub
        Dim downselected As Boolean
        Dim i_row_obj As Integer = ApplicationState.Calibrations(e).indice_oggetto
        If i_row_obj = 0 Then Exit Sub
        StripInSelection = True
        Dim bp_row2D, bp_col2D As Integer
        ApplicationState.CalibrationEditors(e).Grid_Filter.GetCurrentCellBPsIndexes(bp_row2D, bp_col2D)

        Select Case ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).StripRC
            Case 1 'tabella 3D 
                Dim curr_bp2_index As Integer = ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).Bp2Count
                For col As Integer = curr_bp2_index To 1 Step -1
                    ' StripRC 1 matches row headers and moves to column 1 of the matching row.
                    If Math.Abs(ApplicationState.Calibrations(e).EditBpValue - CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(col, 0))) < 0.01 Then
                        ' A match that is already the current cell is passed over, and the search
                        ' continues toward row 1.
                        If Not bp_row2D = col Or Not bp_col2D = 1 Then
                            If Not ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2IsDisplayed(col) Then ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(col)
                            If Not ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1IsDisplayed(1) Then ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(1)
                            ApplicationState.CalibrationEditors(e).Grid_Filter.SetCurrentCellCoordinates(i_row_obj, col, 1)
                            downselected = True
                            Exit For
                        End If
                    End If
                Next
            Case 2
                Dim curr_bp1_index As Integer = ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).Bp1Count
                For Row As Integer = curr_bp1_index To 1 Step -1
                    If Math.Abs(ApplicationState.Calibrations(e).EditBpValue - CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, Row))) < 0.01 Then 'intero array in uso per l' ascissa
                        ' StripRC 2 matches column headers and keeps the current row. When that
                        ' row is hidden, SetFirstDisplayedBp2 is given -1.
                        If Not ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2IsDisplayed(bp_row2D) Then ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(-1)
                        If Not ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1IsDisplayed(Row) Then ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(Row)
                        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCurrentCellCoordinates(i_row_obj, bp_row2D, Row)
                        downselected = True
                        Exit For
                    End If
                Next

            Case 3

                ' righe multiple      
                Dim curr_bp2_index As Integer = ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).Bp2Count
                For Row As Integer = curr_bp2_index To 1 Step -1
                    ' StripRC 3 matches row headers and keeps the current column. When that column
                    ' is hidden, SetFirstDisplayedBp1 is given -1.
                    If Math.Abs(ApplicationState.Calibrations(e).EditBpValue - CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(Row, 0))) < 0.01 Then 'intero array in uso per l' ascissa
                        If Not ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2IsDisplayed(Row) Then ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(Row)
                        If Not ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1IsDisplayed(bp_col2D) Then ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(-1)
                        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCurrentCellCoordinates(i_row_obj, Row, bp_col2D)
                        downselected = True
                        Exit For
                    End If
                Next
        End Select

        ' Forces the next UpdateWorkingPoint for this channel to redraw.
        ApplicationState.Calibrations(e).LastDatoX_Graph(ChartAnimator.GetStripChannelIndex(e, i_row_obj)) = "no"
        StripInSelection = False
    End Sub

    ''' <summary>
    ''' Hides the working-point marker for objects whose StripRC is above 0. It invalidates the
    ''' animation point, empties and hides header 1, and parks ConstLines(0) 1000 units below
    ''' AssexGraficoMin.
    ''' </summary>
    Public Sub UpdateMinMarker(ByVal e As Integer)
        Dim i_row_obj As Integer = ApplicationState.Calibrations(e).indice_oggetto
        If i_row_obj = 0 Then Exit Sub
        If ApplicationState.Calibrations(e).OGGETTI_ARRAY(i_row_obj).StripRC > 0 Then
            If ApplicationState.Calibrations(e).ChartVar_ValidAnimationPoint Then ApplicationState.Calibrations(e).ChartVar_ValidAnimationPoint = False
            ' The channel string is reset only on the switch from not cleared to cleared, so
            ' repeated calls do not touch it again.
            If Not ApplicationState.Calibrations(e).SymbolClearingStatus Then
                ApplicationState.Calibrations(e).SymbolClearingStatus = True
                ApplicationState.Calibrations(e).LastDatoX_Graph(ChartAnimator.GetStripChannelIndex(e, i_row_obj)) = "no"
            End If
            ' Header 1 is emptied and hidden only when header 0 has text.
            If ApplicationState.CalibrationEditors(e).StripGrafico.Labels(0).Text <> "" Then
                ApplicationState.CalibrationEditors(e).StripGrafico.Labels(1).Text = ""
                ApplicationState.CalibrationEditors(e).StripGrafico.Labels(1).Visible = False

            End If

            Dim Mychart As Nevron.Chart.NChart = ApplicationState.CalibrationEditors(e).StripGrafico.Charts(0)
            Dim linea2 As Nevron.Chart.NAxisConstLine = Mychart.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
            linea2.Value = ApplicationState.Calibrations(e).AssexGraficoMin - 1000 ' punto dovunque frori dalla zona del grafico
            ApplicationState.CalibrationEditors(e).StripGrafico.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Redraws the working-point marker only when DatoX, formatted at a precision set by the axis
    ''' span, differs from the string last stored for its channel. Repeated values at display
    ''' precision therefore cause no refresh. The label shows DatoX, while the line moves to
    ''' ChartVar_animated_2D_BP_Val stored on the calibration.
    ''' </summary>
    Public Sub UpdateWorkingPoint(ByVal e As Integer, ByVal ObjectIndex As Integer, ByVal DatoX As Double, ByVal AssexGraficoMin As Double, ByVal AssexGraficoMax As Double, ByVal row_index_graf_mx_mn As Integer)
        Dim DatoYCifreDec As String = ""
        ' A span below 10 gives two decimals, a span up to 100 gives one, and larger spans give
        ' none. For example, a span of 5 formats 3.14159 as "3.14".
        Dim DeltaY As Double = Math.Abs(AssexGraficoMax - AssexGraficoMin)
        If DeltaY < 10 Then
            DatoYCifreDec = ".00"
        ElseIf DeltaY <= 100 Then
            DatoYCifreDec = ".0"
        Else
            DatoYCifreDec = ""
        End If

        Dim bp_row2D, bp_col2D As Integer
        If ApplicationState.Calibrations(e).LastDatoX_Graph(ChartAnimator.GetStripChannelIndex(e, ObjectIndex)) <> Format(DatoX, "########0" & DatoYCifreDec) Then

            ApplicationState.CalibrationEditors(e).Grid_Filter.GetCurrentCellBPsIndexes(bp_row2D, bp_col2D)

            ' The current breakpoint defaults to the column index. StripRC 2 switches it to the
            ' row index, and any other StripRC keeps the column.
            ApplicationState.Calibrations(e).ChartVar_bp_2D_corrente = bp_col2D

            Select Case ApplicationState.Calibrations(e).OGGETTI_ARRAY(ObjectIndex).StripRC
                Case 2 ' caso tabella 3D 
                    ApplicationState.Calibrations(e).ChartVar_bp_2D_corrente = bp_row2D
                Case 1, 3 ' caso tabella 1D 2D
                    ApplicationState.Calibrations(e).ChartVar_bp_2D_corrente = bp_col2D
            End Select

            '=====================================================================================================
            ' gestione del vuotamento del valore animato per l' uscita dalla logica della variabile
            If ApplicationState.CalibrationEditors(e).StripGrafico.Visible Then
                ' Every path ends with SymbolClearingStatus False while the chart is visible, so a
                ' later UpdateMinMarker resets this channel's stored string.
                ApplicationState.Calibrations(e).SymbolClearingStatus = True
                If DatoX < AssexGraficoMin Then
                    ApplicationState.Calibrations(e).SymbolClearingStatus = False 'su false ammette il disegno
                ElseIf DatoX > AssexGraficoMax Then
                    ApplicationState.Calibrations(e).SymbolClearingStatus = False 'su false ammette il disegno
                Else
                    ApplicationState.Calibrations(e).SymbolClearingStatus = False 'su false ammette il disegno
                End If
            End If
            '=====================================================================================================
            ApplicationState.Calibrations(e).LastDatoX_Graph(ChartAnimator.GetStripChannelIndex(e, ObjectIndex)) = Format(DatoX, "########0" & DatoYCifreDec)
            ' The descriptor is used only for the name of the row chosen by row_index_graf_mx_mn.
            Dim DescrObj As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(ObjectIndex)
            '====================================
            ' Scrittura Animazione---
            Dim DatoXcifreSignif As String = ""
            DatoXcifreSignif = Trim(DescrObj.riga(row_index_graf_mx_mn).VarName)
            ' Header 1 shows the localized WORKINGPOINT text, that row's name and DatoX with three
            ' significant decimals, and it is made visible again after UpdateMinMarker hid it.
            ApplicationState.CalibrationEditors(e).StripGrafico.Labels(1).Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "WORKINGPOINT", Nothing) & " " & DatoXcifreSignif & " = " & NUM_to_STRINGA_decimali_significativi(DatoX, 3, ".")
            ApplicationState.CalibrationEditors(e).StripGrafico.Labels(1).Visible = True
            '====================================

            '====================================
            ' aggiornamento dell' animazione

            Dim Mychart As Nevron.Chart.NChart = ApplicationState.CalibrationEditors(e).StripGrafico.Charts(0)

            Dim linea2 As Nevron.Chart.NAxisConstLine = Mychart.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
            ' ConstLines(0) is the working-point line created second-to-last in BuildStripChart.
            linea2.Value = ApplicationState.Calibrations(e).ChartVar_animated_2D_BP_Val

            ApplicationState.CalibrationEditors(e).StripGrafico.Refresh()
            '====================================

            DescrObj = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Returns False when the current object's breakpoint headers span less than 0.01: the first
    ''' and last column headers for tipo 2 and 4, and additionally the first and last row headers
    ''' for tipo 3 and 5. For example, headers 0 and 0.005 give False. Every other tipo returns
    ''' True.
    ''' </summary>
    Public Function HasValuesChanged(ByVal e As Integer) As Boolean
        Dim indice As Integer = ApplicationState.Calibrations(e).indice_oggetto

        Dim MinVal, MaxVal As Double

        Dim DescrObj As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(indice)

        Select Case DescrObj.tipo
            Case 2, 4
                MinVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, 1))
                MaxVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, ApplicationState.Calibrations(e).OGGETTI_ARRAY(indice).Bp1Count))
                If Math.Abs(MaxVal - MinVal) < 0.01 Then
                    Return False
                End If

            Case 3, 5
                ' verifica solo le colonne dei primi elementi dele righe
                MinVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, 1))
                MaxVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(0, ApplicationState.Calibrations(e).OGGETTI_ARRAY(indice).Bp1Count))
                If Math.Abs(MaxVal - MinVal) < 0.01 Then
                    Return False
                End If

                ' verifica solo le righe dei primi elementi delle righe
                MinVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(1, 0))
                MaxVal = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(e).Grid_Filter.GetCelltext(ApplicationState.Calibrations(e).OGGETTI_ARRAY(indice).Bp2Count, 0))
                If Math.Abs(MaxVal - MinVal) < 0.01 Then
                    Return False
                End If
        End Select
        DescrObj = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Finds the smallest and largest scaled values over rows v_startgrafrow..v_stopgrafrow and
    ''' columns v_startgrafcol..v_stopgrafcol. Each cell is read from both Vettore_default and
    ''' Vettore_visualizzato and converted through riga(v_xy_coord)'s scaling. For a cell with
    ''' default 10 and displayed 12, among others at 11, the result is 10..12.
    ''' </summary>
    Public Sub CalcDataRange(ByVal e As Integer, _
                         ByVal VvalueRow As Integer, _
                         ByVal v_xy_coord As Integer, _
                         ByVal v_startgrafrow As Integer, _
                         ByVal v_stopgrafrow As Integer, _
                         ByVal v_startgrafcol As Integer, _
                         ByVal v_stopgrafcol As Integer, _
                         ByRef VGraficoMin As Double, _
                         ByRef VGraficoMax As Double)

        ' Sentinels start inverted. An empty range, where start is greater than stop, therefore
        ' returns 1e18 as the minimum and -1e18 as the maximum.
        VGraficoMin = 1.0E+18
        VGraficoMax = -1.0E+18

        Dim gri, grj As Integer
        Dim val As Double

        Dim DescrObj As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(VvalueRow)
        For gri = v_startgrafrow To v_stopgrafrow
            For grj = v_startgrafcol To v_stopgrafcol
                ' CULng needs each stored raw value to be a non-negative number within ULong
                ' range.
                val = DescrObj.riga(v_xy_coord).Scaling.BintoingDouble_X(CULng(StartupModule.ContentArray.Vettore_default(e, gri, grj)), DescrObj.BytesSingolaVar, DescrObj.Signed)
                If val < VGraficoMin Then
                    VGraficoMin = val
                End If
                If val > VGraficoMax Then
                    VGraficoMax = val
                End If
                val = DescrObj.riga(v_xy_coord).Scaling.BintoingDouble_X(CULng(StartupModule.ContentArray.Vettore_visualizzato(e, gri, grj)), DescrObj.BytesSingolaVar, DescrObj.Signed)
                If val < VGraficoMin Then
                    VGraficoMin = val
                End If
                If val > VGraficoMax Then
                    VGraficoMax = val
                End If
            Next
        Next
        DescrObj = Nothing

    End Sub

    ''' <summary>
    ''' Paint callback that BuildStripChart assigns to the chart on each build, constructed with the
    ''' editor of the same index.
    ''' </summary>
    Private Class StripPaintCallback
        Inherits Nevron.Chart.NPaintCallback

        Public Sub New(ByVal dsc As DalmeTra.CalibC)
            MyBase.New()
        End Sub

        Public Overrides Sub OnAfterPaint(ByVal sender As Nevron.Chart.NPanel, ByVal e As Nevron.Chart.NPanelPaintEventArgs)
        End Sub

        Public Sub NotifyChanged(ByVal ee As Integer)
        End Sub
    End Class

End Module
End Namespace
