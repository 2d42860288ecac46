' Wraps the form's tick timer and help tooltip in overridable get/set pairs; setting the timer
' moves the RefreshConditionResults Tick handler from the old timer to the new one.
Namespace MelriZa
Partial Public Class FrmLog
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend Overridable Function GetTickTimer() As System.Windows.Forms.Timer
        Return _timer1
    End Function

    Friend Overridable Sub SetTickTimer(ByVal value As System.Windows.Forms.Timer)
        ' Unhooking the old timer first stops it calling RefreshConditionResults after
        ' replacement; passing Nothing leaves no timer subscribed.
        If _timer1 IsNot Nothing Then
            RemoveHandler _timer1.Tick, AddressOf RefreshConditionResults
        End If
        _timer1 = value
        If _timer1 IsNot Nothing Then
            AddHandler _timer1.Tick, AddressOf RefreshConditionResults
        End If
    End Sub

    Private _toolTip As System.Windows.Forms.ToolTip

    Friend Overridable Function GetHelpToolTip() As System.Windows.Forms.ToolTip
        Return _toolTip
    End Function

    Friend Overridable Sub SetHelpToolTip(ByVal value As System.Windows.Forms.ToolTip)
        _toolTip = value
    End Sub

#End Region

End Class
End Namespace
