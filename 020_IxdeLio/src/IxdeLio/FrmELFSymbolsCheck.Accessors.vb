' Lets other code read or replace the form's ToolTip1 and MainTimerAsTimersTimer through Friend
' methods.
Namespace IxdeLio
Partial Class FrmELFSymbolsCheck

    Friend Function GetToolTipComponent() As ToolTip
        Return ToolTip1
    End Function

    Friend Sub SetToolTipComponent(value As ToolTip)
        ToolTip1 = value
    End Sub

    Friend Function GetMainTimer() As Timer
        Return MainTimerAsTimersTimer
    End Function

    Friend Sub SetMainTimer(value As Timer)
        MainTimerAsTimersTimer = value
    End Sub
End Class
End Namespace
