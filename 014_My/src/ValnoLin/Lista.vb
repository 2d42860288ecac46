Namespace ValnoLin
''' <summary>
''' Edits a list of lines (one entry a line): UpdateList shows ListContent under the title ListTitle;
''' OK hands the edited text to OkNewList and closes with DialogResult.OK, Cancel closes with Cancel.
''' </summary>
Public Class Lista
    Inherits Form

    Public ListContent As String = ""
    Public ListTitle As String = ""
    Public Event OkNewList(ByVal stringa As String)

    Private ReadOnly ListText As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill, .AcceptsReturn = True}

    Public Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim ok As New Button With {.Text = "OK"}
        AddHandler ok.Click, Sub()
                                 RaiseEvent OkNewList(ListText.Text)
                                 DialogResult = DialogResult.OK
                             End Sub
        buttons.Controls.AddRange({cancel, ok})
        Controls.Add(ListText)
        Controls.Add(buttons)
        CancelButton = cancel
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Public Sub UpdateList()
        Text = ListTitle
        ListText.Text = ListContent
    End Sub
End Class
End Namespace
