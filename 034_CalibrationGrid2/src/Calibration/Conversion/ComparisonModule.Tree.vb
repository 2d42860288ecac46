Imports App.State.ApplicationState

Namespace Calibration.Conversion
Partial Module ComparisonModule

    ''' <summary>Redraws the window's tree once its items have their comparison colours and marks.</summary>
    Public Sub Program_tree_item_border_reset(ByVal calibrationTreeIndex As Integer)
        CalibrationEditors(calibrationTreeIndex).ElencoGruppiEOggettiTreeDEV.Invalidate()
    End Sub

End Module
End Namespace
