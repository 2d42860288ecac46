' Gives other code in the same assembly read and write access to the control's ToolTip field.
Namespace IxdeLio
Partial Class Values_Control

    Friend Function GetToolTipComponent() As ToolTip
        Return _toolTip
    End Function

    Friend Sub SetToolTipComponent(value As ToolTip)
        _toolTip = value
    End Sub
End Class
End Namespace
