''' <summary>
''' Chart editing of a curve: the 2D chart along its axis (the grid's BUTTON12) shows it; a click on a point of the chart picks its cell
''' (CalibC.ProcessMouseDownEventIn2dChart and StripChartHelper.SelectNearestPoint, as the chart's mouse handlers call
''' them) and "+" on the chart raises that value by one step.
''' </summary>
Public Class ChartEditTests

    <Fact>
    Public Sub PointPickedOnTheChartIsRaisedWithPlus()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("IDLE_CURVE"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON12")
            Dim chart = editor.StripGrafico
            ' On the third point (rpm 30, value 9), after a click on the empty plot (top left), which picks nothing.
            ' (drawn once, as the window shows it)
            chart.DrawToBitmap(New Drawing.Bitmap(chart.Width, chart.Height), New Drawing.Rectangle(0, 0, chart.Width, chart.Height))
            Dim c = chart.Charts(0)
            Dim at As New Drawing.Point(CInt(c.Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(False, 30)), CInt(c.Axis(Nevron.Chart.StandardAxis.PrimaryY).TransformScaleToModel(False, 9)))
            Dim click As New MouseEventArgs(MouseButtons.Left, 1, at.X - 3, at.Y, 0)
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chart, {New MouseEventArgs(MouseButtons.Left, 1, CInt(c.PlotBounds.Left) + 2, CInt(c.PlotBounds.Top) + 2, 0)})
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chart, {click})
            GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chart, {click})
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chart, {New KeyEventArgs(Keys.Add)})
            Assert.Equal(New Byte() {7, 8, 10}, window.Calibration.Calibration_0based_Array.Skip(20).Take(3).ToArray())
        End Using
    End Sub
End Class
