' Sets up the Visual Basic application framework for a single-instance process that saves settings
' on exit and ends when the main form closes.
Namespace My

    Partial Friend Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' A second launch passes its command line to this running instance instead of starting
            ' another.
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = False
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ECT32Agent.MainForm
        End Sub
    End Class

End Namespace
