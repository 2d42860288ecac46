Namespace MelriZa
Partial Public Class FrmLog
    ''' <summary>The stored trigger-mode setting of the log being edited ("triggerModeLogging_Enable").</summary>
    Private _conditionalLoggingEnableSetting As String = ""
End Class
End Namespace
