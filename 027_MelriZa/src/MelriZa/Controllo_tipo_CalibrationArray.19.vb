Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    ''' <summary>The super tooltip of the table's buttons.</summary>
    Public Function GetTooltip() As DevComponents.DotNetBar.SuperTooltip
        Return SuperTooltip1
    End Function

    Public Sub SetTooltip(ByVal tooltip As DevComponents.DotNetBar.SuperTooltip)
        SuperTooltip1 = tooltip
    End Sub
End Class
End Namespace
