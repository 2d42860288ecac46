Imports GallaNor
Imports CalibrationGrid2
Imports TalvaLor
Imports Nevron.Chart
Imports App.State

Namespace Chart3dEditor
Partial Module Surface3dEditor

    ''' <summary>
    ''' Builds the 3D view of editor index: the surface of the current map (Dati3d.matrix3d, Y over the X/Z grid) in the
    ''' first chart, the two axis labels and the legend, laid out by ArrangeChartPanels, then the edit and working-point
    ''' marks.
    ''' </summary>
    Public Sub PanelInizialize3d(ByVal index As Integer)
        Dim editor As DalmeTra.CalibC = ApplicationState.CalibrationEditors(index)
        If editor.Chart3d.Charts.Count = 0 Then Exit Sub
        Dim chart As NChart = editor.Chart3d.Charts(0)
        chart.Series.Clear()
        LoadSurfaceData(index)
        Dim matrix(,) As TalvaLor.Calibration.Point3d = ApplicationState.Calibrations(index).Dati3d.matrix3d
        If matrix IsNot Nothing Then
            Dim surface As New NGridSurfaceSeries
            surface.Data.SetGridSize(matrix.GetLength(0), matrix.GetLength(1))
            For x As Integer = 0 To matrix.GetLength(0) - 1
                surface.XValues.Add(matrix(x, 0).X)
                For z As Integer = 0 To matrix.GetLength(1) - 1
                    surface.Data.SetValue(x, z, matrix(x, z).y)
                Next
            Next
            For z As Integer = 0 To matrix.GetLength(1) - 1
                surface.ZValues.Add(matrix(0, z).z)
            Next
            chart.Series.Add(surface)
        End If
        ArrangeChartPanels(index, chart, New NLabel, New NLabel, New NLegend)
        RefreshEditPoints(index, ApplicationState.Calibrations(index).indice_oggetto)
        editor.Chart3d.Refresh()
    End Sub

    ''' <summary>
    ''' The surface data of editor index's current map (Dati3d): its cells from the first visible breakpoints on, as the grid
    ''' shows them; X the BP1 breakpoint (the grid's column header), Z the BP2 breakpoint (the row header), Y the value.
    ''' </summary>
    Private Sub LoadSurfaceData(ByVal index As Integer)
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(index).indice_oggetto
        If indice_oggetto = 0 Then Exit Sub
        Dim oggetto As OggettoDescrittoreClass = ApplicationState.Calibrations(index).OGGETTI_ARRAY(indice_oggetto)
        Dim grid As DalmeTra.GridFilter = ApplicationState.CalibrationEditors(index).Grid_Filter
        Dim matrix(oggetto.Bp1Count - oggetto.Primo_Bp1_Visibile, oggetto.Bp2Count - oggetto.Primo_Bp2_Visibile) As TalvaLor.Calibration.Point3d
        For x As Integer = 0 To matrix.GetUpperBound(0)
            For z As Integer = 0 To matrix.GetUpperBound(1)
                matrix(x, z).X = CalibrationGridModule.ParseTrailingValue(grid.GetCelltext(0, oggetto.Primo_Bp1_Visibile + x))
                matrix(x, z).z = CalibrationGridModule.ParseTrailingValue(grid.GetCelltext(oggetto.Primo_Bp2_Visibile + z, 0))
                matrix(x, z).y = CalibrationGridModule.ParseTrailingValue(grid.GetCelltext(oggetto.Primo_Bp2_Visibile + z, oggetto.Primo_Bp1_Visibile + x))
            Next
        Next
        Dim points = matrix.Cast(Of TalvaLor.Calibration.Point3d)()
        With ApplicationState.Calibrations(index).Dati3d
            .matrix3d = matrix
            .bp1_min = points.Min(Function(p) p.X) : .bp1_max = points.Max(Function(p) p.X)
            .bp2_min = points.Min(Function(p) p.z) : .bp2_max = points.Max(Function(p) p.z)
            .value_min = points.Min(Function(p) p.y) : .value_max = points.Max(Function(p) p.y)
        End With
    End Sub

End Module
End Namespace
