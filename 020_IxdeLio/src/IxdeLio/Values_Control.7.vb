Namespace IxdeLio
Partial Class Values_Control

    Friend Sub SetToolTipComponent(value As ToolTip)
        _toolTip = value
    End Sub
End Class
End Namespace
