' A modal text prompt that reads its settings from, and writes its result to, the shared state
' object on InputDialogHelper. On load it takes the prompt, title, default text and flags from
' that state, so the state must be filled before the form is shown. Each way out writes Response
' before closing. The OK button and Enter store the typed text. Escape, the cancel button and the
' timer store DefaultResponse and set IsEmpty, so the caller reads Response and IsEmpty after the
' form closes.
Namespace InputBoxDialogs
Friend Class InputBoxForm

#Region "Event handlers"
    Private Sub InputBoxForm_KeyDown(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Integer = e.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                ' Escape takes the same cancel path as CloseWithDefault; it reaches this
                ' form-level handler only because Load turns on KeyPreview.
                App.Dialogs.InputDialogHelper._state.IsEmpty = True
                App.Dialogs.InputDialogHelper._state.Response = App.Dialogs.InputDialogHelper._state.DefaultResponse
                Me.Close()
        End Select
    End Sub
    Private Sub InputBoxForm_Load(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IxneLor.FormAndControlModule.Carico_lingua_form(App.Devices.MdiController.LanguageDataSet, AppState.DisplayState.TitleText, Me, Me.Name, False)
        ' Without KeyPreview the focused text box would consume Escape and the form's KeyDown
        ' would never see it.
        Me.KeyPreview = True
        With App.Dialogs.InputDialogHelper._state
            Prompt.Text = Trim(.Prompt)
            Me.Text = Trim(.Title)
            ' IsOptionalFlag picks the multiline box instead of the single-line one, and grows
            ' both the form and the box by 5 pixels.
            If .IsOptionalFlag Then
                Testo.Visible = False
                TestoMultiline.Visible = True
                Me.Height = Me.Height + 5
                TestoMultiline.Height = TestoMultiline.Height + 5
                ' The default is cut to DefaultResponseLength and the same count is selected, so
                ' "abcdef" with length 3 shows "abc" fully selected and typing replaces it.
                TestoMultiline.Text = Strings.Left(.DefaultResponse, .DefaultResponseLength)
                TestoMultiline.SelectionStart = 0
                TestoMultiline.SelectionLength = .DefaultResponseLength
                TestoMultiline.Select()
            Else
                TestoMultiline.Visible = False
                Testo.Visible = True
                Testo.Text = Strings.Left(.DefaultResponse, .DefaultResponseLength)
                Testo.SelectionStart = 0
                Testo.SelectionLength = .DefaultResponseLength
                ' IsSecondOptionalFlag applies only to the single-line box, masking each typed
                ' character with an asterisk.
                If .IsSecondOptionalFlag Then
                    Testo.PasswordChar = "*"c
                End If

                Testo.Select()
            End If
        End With
    End Sub

    Private Sub InputBoxForm_FormClosing(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = e.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = e.CloseReason
        e.Cancel = Cancel
    End Sub

    Private Sub Testo_KeyDown(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Testo.KeyDown
        Dim KeyCode As Integer = e.KeyCode
        Select Case KeyCode
            ' Enter stores the text without touching IsEmpty.
            Case System.Windows.Forms.Keys.Return
                App.Dialogs.InputDialogHelper._state.Response = Testo.Text

                Me.Close()
        End Select
    End Sub

    Private Sub _comandi_0_Click(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles _comandi_0.Click
        ' The same flag Load used decides which box holds the user's text.
        If App.Dialogs.InputDialogHelper._state.IsOptionalFlag Then
            App.Dialogs.InputDialogHelper._state.Response = TestoMultiline.Text
        Else
            App.Dialogs.InputDialogHelper._state.Response = Testo.Text
        End If


        Me.Close()
    End Sub

    Private Sub _comandi_1_Click(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles _comandi_1.Click
        CloseWithDefault()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' This method is public, so code outside the form can also cancel it with the default answer.
    ''' </summary>
    Public Sub CloseWithDefault()
        App.Dialogs.InputDialogHelper._state.IsEmpty = True
        App.Dialogs.InputDialogHelper._state.Response = App.Dialogs.InputDialogHelper._state.DefaultResponse

        Me.Close()
    End Sub

    Private Sub TestoMultiline_TextChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles TestoMultiline.TextChanged

    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer closes the form with the default as soon as either display-state flag is set.
        If AppState.DisplayState.IsTimeOut Or AppState.DisplayState.IsRightToLeft Then
            CloseWithDefault()
        End If
    End Sub
#End Region
End Class
End Namespace
