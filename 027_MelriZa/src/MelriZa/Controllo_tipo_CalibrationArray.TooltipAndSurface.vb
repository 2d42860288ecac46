Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    ''' <summary>The super tooltip of the table's buttons.</summary>
    Public Function GetTooltip() As DevComponents.DotNetBar.SuperTooltip
        Return SuperTooltip1
    End Function

    Public Sub SetTooltip(ByVal tooltip As DevComponents.DotNetBar.SuperTooltip)
        SuperTooltip1 = tooltip
    End Sub

    ''' <summary>
    ''' The 3D chart of the table drawn again on the control's own thread (the animation and the
    ''' device reads call it from others); force also rebuilds the breakpoint values and lines.
    ''' </summary>
    Private Sub Threadsafe_redraw_Grid(ByVal force As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf Threadsafe_redraw_Grid), force)
            Exit Sub
        End If
        BuildSurface()
        If force Then Chart3D_MostraValoriDeiBP_Controllo()
        UpdateChartOverlays()
        Chart3d.Refresh()
    End Sub

    ''' <summary>
    ''' The table's cells as the 3D chart's surface (its first series) and as Dati3d.matrix3d, indexed (column, row)
    ''' from the first value cell: X the column breakpoints, Z the row breakpoints, Y the cell's value.
    ''' </summary>
    Private Sub BuildSurface()
        Dim columns As Integer = GetColumnCount() - RowLimit() + 1
        Dim rows As Integer = GetRowCount() - ColumnLimit() + 1
        If columns < 1 Or rows < 1 Then Exit Sub
        Dim chart As Nevron.Chart.NChart = Chart3d.Charts(0)
        If chart.Series.Count = 0 OrElse Not TypeOf chart.Series(0) Is Nevron.Chart.NGridSurfaceSeries Then
            chart.Series.Clear()
            chart.Series.Add(Nevron.Chart.SeriesType.GridSurface)
            ' the chart's panels and its two markers (working point, edited cell)
            ArrangeChartPanels(chart, New Nevron.Chart.NLabel(), New Nevron.Chart.NLabel(), New Nevron.Chart.NLegend())
        End If
        Dim surface As Nevron.Chart.NGridSurfaceSeries = CType(chart.Series(0), Nevron.Chart.NGridSurfaceSeries)
        surface.Data.SetGridSize(columns, rows)
        surface.XValues.Clear()
        surface.ZValues.Clear()
        ReDim Dati3d.matrix3d(columns - 1, rows - 1)
        For i As Integer = 0 To columns - 1
            For j As Integer = 0 To rows - 1
                Dim p As New Point3d With {.X = ParseCellNumber(GetHeaderText(0, i + RowLimit())), .z = ParseCellNumber(GetHeaderText(j + ColumnLimit(), 0)),
                                           .y = ParseCellNumber(GetHeaderText(j + ColumnLimit(), i + RowLimit()))}
                Dati3d.matrix3d(i, j) = p
                surface.Data.SetValue(i, j, p.y)
                If i = 0 Then surface.ZValues.Add(p.z)
                If j = 0 Then surface.XValues.Add(p.X)
                Dim first As Boolean = (i = 0 And j = 0)
                If first Or p.X < Dati3d.x_min Then Dati3d.x_min = p.X
                If first Or p.X > Dati3d.x_max Then Dati3d.x_max = p.X
                If first Or p.y < Dati3d.y_min Then Dati3d.y_min = p.y
                If first Or p.y > Dati3d.y_max Then Dati3d.y_max = p.y
                If first Or p.z < Dati3d.z_min Then Dati3d.z_min = p.z
                If first Or p.z > Dati3d.z_max Then Dati3d.z_max = p.z
            Next
        Next
    End Sub
End Class
End Namespace
