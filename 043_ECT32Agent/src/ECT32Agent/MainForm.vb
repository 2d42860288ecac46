' Hosts the agent behind an invisible form. Its load event starts the blocking remoting loop, and
' its WM_CLOSE message asks that loop to stop.
Imports RemotingControl.RemotingHost

Namespace ECT32Agent
Public Class MainForm

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = "ECT32Agent"

        ShowInTaskbar = False
        Opacity = 0

        Show()

        Hide()

        ' Blocks until the loop exits, after which End terminates the process.
        StartRemoting()

        End

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        If m.Msg = &H10 Then
            ShutdownRequested = True
        End If

        MyBase.WndProc(m)

    End Sub

End Class
End Namespace
