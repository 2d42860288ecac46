Namespace MelriZa
Partial Public Class ScreenContent
    ''' <summary>The strip of the calibrations a calibration window shows.</summary>
    Public Function GetCalibrationSessionStrip() As StatusStrip
        Return CalibrationSessionStrip
    End Function

    Public Function GetToolTip() As ToolTip
        Return ToolTip1
    End Function
End Class
End Namespace
