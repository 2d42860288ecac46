' A ComboBox whose mouse-wheel handler skips the base handler and marks the event handled,
' ignoring scrolling.
Namespace Asap2ExportModels
Friend Class NoWheelComboBox
    Inherits ComboBox

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim handledMouseEvnt = DirectCast(e, HandledMouseEventArgs)

        handledMouseEvnt.Handled = True
    End Sub
End Class
End Namespace
