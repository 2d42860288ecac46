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
        If force Then Chart3D_MostraValoriDeiBP_Controllo()
        UpdateChartOverlays()
        Chart3d.Refresh()
    End Sub
End Class
End Namespace
