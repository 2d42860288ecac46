' Modal form for entering one integer. On load it copies the prompt, title, range and starting
' value from the shared IntegerInputBoxModule state into its controls. The Enter key and OK write
' the result back to that same state before closing, and Escape and Cancel also set the cancel
' flag. IntegerInputBox fills the state before showing the form and reads Risultato and cancel
' after it closes.
Imports IxneLor

Namespace IntegerInputDialog

Partial Friend Class IntegerInputForm

    ''' <summary>
    ''' Enter acts like OK and Escape like Cancel. Escape returns the starting value, so a cancelled
    ''' dialog reports Default_Renamed as its result.
    ''' </summary>
    Private Sub integerinputform_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Return
                IntegerInputBoxModule.extern_integerinputbox_var.cancel = False
                IntegerInputBoxModule.extern_integerinputbox_var.Risultato = IntegerInput1.Value
                Close()
            Case System.Windows.Forms.Keys.Escape
                IntegerInputBoxModule.extern_integerinputbox_var.cancel = True
                IntegerInputBoxModule.extern_integerinputbox_var.Risultato = IntegerInputBoxModule.extern_integerinputbox_var.Default_Renamed
                Close()
        End Select
    End Sub

    Private Sub integerinputform_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Runs before the form is shown, so the shared state must already be filled by
        ' IntegerInputBox. Prompt and title are trimmed before display.
        With IntegerInputBoxModule.extern_integerinputbox_var
            Prompt.Text = Trim(.Prompt)
            Me.Text = Trim(.Titolo)
            IntegerInput1.MinValue = .min
            IntegerInput1.MaxValue = .max
            IntegerInput1.Value = .Default_Renamed
        End With
    End Sub

    Private Sub integerinputform_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub ButtonOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonOk.Click
        ' Unlike the Enter key, this leaves cancel untouched. It reads False here because
        ' IntegerInputBox resets it before showing the form.
        IntegerInputBoxModule.extern_integerinputbox_var.Risultato = IntegerInput1.Value
        Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonCancel.Click
        IntegerInputBoxModule.extern_integerinputbox_var.cancel = True
        IntegerInputBoxModule.extern_integerinputbox_var.Risultato = IntegerInputBoxModule.extern_integerinputbox_var.Default_Renamed
        Close()
    End Sub
End Class

End Namespace
