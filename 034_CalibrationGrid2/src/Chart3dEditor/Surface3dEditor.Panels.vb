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
        Dim matrix(,) As TalvaLor.Calibration.Point3d = ApplicationState.Calibrations(index).Dati3d.matrix3d
        If matrix IsNot Nothing Then
            Dim surface As New NGridSurfaceSeries
            surface.Data.SetGridSize(matrix.GetLength(0), matrix.GetLength(1))
            For x As Integer = 0 To matrix.GetLength(0) - 1
                For z As Integer = 0 To matrix.GetLength(1) - 1
                    surface.Data.SetValue(x, z, matrix(x, z).y)
                Next
            Next
            chart.Series.Add(surface)
        End If
        ArrangeChartPanels(index, chart, New NLabel, New NLabel, New NLegend)
        RefreshEditPoints(index, ApplicationState.Calibrations(index).indice_oggetto)
        editor.Chart3d.Refresh()
    End Sub

End Module
End Namespace
