Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        If e Then
            If Not (Me._components Is Nothing) Then
                Me._components.Dispose()
            End If
        End If
        MyBase.Dispose(e)
    End Sub
End Class
End Namespace
