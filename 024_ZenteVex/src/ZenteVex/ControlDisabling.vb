' Disables a control and a timer while the object lives and enables both again on Dispose, so a
' Using block restores them even when its body throws.
Namespace ZenteVex
Public Class ControlDisabling
    Implements IDisposable

    Private disposedValue As Boolean
    Private frmCTRL As Control
    Private frmTIMER As Timer
    Public Sub New(in_ctrl As Control, in_timer As Timer)
        frmCTRL = in_ctrl
        frmTIMER = in_timer


        frmCTRL.Enabled = False
        frmTIMER.Enabled = False

    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes repeated Dispose calls do nothing; both end up enabled whatever
        ' their earlier state.
        If Not Me.disposedValue Then
            If disposing Then
                frmTIMER.Enabled = True
                frmCTRL.Enabled = True
            End If

            Me.disposedValue = True
        End If
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
