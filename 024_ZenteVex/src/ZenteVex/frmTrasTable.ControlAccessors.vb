' Private get/set pairs let other code read and replace the form's two timers, its tooltip and a
' grid column. Each setter only assigns its field and each getter only returns it, with no checks.
Namespace ZenteVex
Partial Public Class frmTrasTable

    ' The designer reaches these components through accessors.
    Private Sub SetRefreshTimer(ByVal value As System.Windows.Forms.Timer)
        RefreshTimer = value
    End Sub
    Private Function GetRefreshTimer() As System.Windows.Forms.Timer
        Return RefreshTimer
    End Function
    Private Sub SetSecondTimer(ByVal value As System.Windows.Forms.Timer)
        SecondTimer = value
    End Sub
    Private Function GetSecondTimer() As System.Windows.Forms.Timer
        Return SecondTimer
    End Function
    ''' <summary>
    ''' This pair and GetToolTip2 below both work on the ToolTip1 field.
    ''' </summary>
    Private Sub SetToolTip2(ByVal value As System.Windows.Forms.ToolTip)
        ToolTip1 = value
    End Sub
    Private Function GetToolTip2() As System.Windows.Forms.ToolTip
        Return ToolTip1
    End Function
    Private Sub SetGridColumn(ByVal value As DevComponents.DotNetBar.SuperGrid.GridColumn)
        GridColumn1 = value
    End Sub
    Private Function GetGridColumn() As DevComponents.DotNetBar.SuperGrid.GridColumn
        Return GridColumn1
    End Function

End Class
End Namespace
