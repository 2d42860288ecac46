Namespace GallaDor
Partial Public Class GallaDorForm

    Private _hostForm As Control

    ''' <summary>
    ''' Runs the set-up when the control is put on its host (the host's ControlAdded for this control)
    ''' and the clean-up when it is taken off (ControlRemoved).
    ''' </summary>
    Protected Overrides Sub OnParentChanged(e As EventArgs)
        MyBase.OnParentChanged(e)
        If Parent IsNot Nothing AndAlso _hostForm Is Nothing Then
            _hostForm = Parent
            InitializeFormState(_hostForm, New ControlEventArgs(Me))
        ElseIf Parent Is Nothing AndAlso _hostForm IsNot Nothing Then
            OnControlRemoved(_hostForm, New ControlEventArgs(Me))
            _hostForm = Nothing
        End If
    End Sub

End Class
End Namespace
