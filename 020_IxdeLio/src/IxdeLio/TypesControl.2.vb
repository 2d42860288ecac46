Namespace IxdeLio
Partial Class TypesControl

    Friend Function GetToolTip() As ToolTip
        Return ToolTip1
    End Function
End Class
End Namespace
