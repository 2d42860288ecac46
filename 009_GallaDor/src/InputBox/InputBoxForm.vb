' Shows an input dialog driven by the shared InputContext.Request, which must be filled in before
' the form loads. Load copies the prompt, title and default text into the form and chooses the
' single-line Testo box or the taller TestoMultiline box. The OK button or Enter writes the
' visible box's text to Result and closes the form. The Cancel button or Escape sets Cancelled and
' puts DefaultValue back as the result before closing.
Namespace InputBox
Friend Class InputBoxForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Escape works like the Cancel button, so the caller sees the default value together with the
    ''' Cancelled flag.
    ''' </summary>
    Private Sub custominputform_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case eventArgs.KeyCode
            Case System.Windows.Forms.Keys.Escape
                InputContext.Request.Cancelled = True
                InputContext.Request.Result = InputContext.Request.DefaultValue
                Me.Close()
        End Select
    End Sub


    Private Sub custominputform_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        With InputContext.Request
            Prompt.Text = Trim(.PromptText)
            Me.Text = Trim(.Title)
            If .Multiline Then
                Testo.Visible = False
                TestoMultiline.Visible = True
                ' The form and the multiline box both grow by 50 pixels, so the box keeps its
                ' margin inside the form.
                Me.Height = Me.Height + 50
                TestoMultiline.Height = TestoMultiline.Height + 50
                ' The default is cut to MaxLength characters. For example, a 12-character default
                ' with MaxLength 8 shows only its first 8. Selecting from 0 then highlights the
                ' whole prefilled text, so typing replaces it.
                TestoMultiline.Text = Microsoft.VisualBasic.Left(.DefaultValue, .MaxLength)
                TestoMultiline.SelectionStart = 0
                TestoMultiline.SelectionLength = .MaxLength
            Else
                TestoMultiline.Visible = False
                Testo.Visible = True
                Testo.Text = Microsoft.VisualBasic.Left(.DefaultValue, .MaxLength)
                Testo.SelectionStart = 0
                Testo.SelectionLength = .MaxLength
                ' Masking is applied only in the single-line branch.
                If .IsPassword Then Testo.PasswordChar = "*"
            End If
        End With
    End Sub


    Private Sub custominputform_Closing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub


    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonOk.Click
        'ok
        With InputContext.Request
            ' The result comes from whichever box Load made visible.
            If .Multiline Then
                .Result = TestoMultiline.Text
            Else
                .Result = Testo.Text
            End If
        End With
        Me.Close()
    End Sub


    Private Sub CancelButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonCancel.Click
        'cancel
        With InputContext.Request
            .Cancelled = True
            .Result = .DefaultValue
        End With
        Me.Close()
    End Sub


    Private Sub Text_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Testo.KeyPress

        ' Code 13 is the carriage return, so Enter submits the text without clicking OK.
        Dim KeyAscii As Short = LandaVik.StringModule.ASCUnicode(CStr(eventArgs.KeyChar))
        If KeyAscii = 13 Then
            'OK
            InputContext.Request.Result = Testo.Text
            Me.Close()
        End If
        ' The possibly changed code is written back. A code of 0 marks the keystroke as handled,
        ' so no character is inserted.
        eventArgs.KeyChar = LandaVik.StringModule.ChrUNICODE(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    Private Sub TestoMultiline_KeyPress(eventSender As Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TestoMultiline.KeyPress
        Dim KeyAscii As Short = LandaVik.StringModule.ASCUnicode(CStr(eventArgs.KeyChar))
        ' In the multiline box, Enter also submits and closes the form instead of starting a new
        ' line.
        If KeyAscii = 13 Then
            'OK
            InputContext.Request.Result = TestoMultiline.Text
            Me.Close()
        End If
        eventArgs.KeyChar = LandaVik.StringModule.ChrUNICODE(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub Prompt_Click(sender As Object, e As EventArgs) Handles Prompt.Click

    End Sub
End Class
End Namespace
