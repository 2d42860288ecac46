' Keeps a public flag that other code can poll to learn whether Escape was pressed: Load clears it
' and the KeyDown handler sets it. The Resize handler turns a minimize back into a normal window,
' and the closing, closed and status-text handlers do nothing.
Namespace BitRateDisplay
Friend Class ProgramInterfaceForm
    ''' <summary>
    ''' Only Load resets this, so once Escape sets it True it stays True until the form loads again.
    ''' </summary>
    Public _escapePressed As Boolean
    Private Sub ProgramInterface_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub
    Private Sub ProgramInterface_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub
    Private Sub ProgramInterface_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                ' Other keys leave the flag unchanged.
                _escapePressed = True
        End Select
    End Sub
    Private Sub ProgramInterface_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        _escapePressed = False
    End Sub
    Private Sub ProgramInterface_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        ' Restoring at once means the window can never stay minimized.
        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then WindowState = System.Windows.Forms.FormWindowState.Normal
    End Sub
    Private Sub TestoStato_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TestoStato.TextChanged

    End Sub
End Class
End Namespace
