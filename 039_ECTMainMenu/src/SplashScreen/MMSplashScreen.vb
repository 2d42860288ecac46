''' <summary>
''' The splash shown while the main menu starts: the welcome image with the product name and
''' version. It closes itself two seconds after it shows.
''' </summary>
Public Class MMSplashScreen
    Inherits Form

    Private WithEvents CloseTimer As New Timer With {.Interval = 2000}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        Size = New Size(420, 220)
        BackColor = Color.White
        BackgroundImage = My.Resources.welcome
        BackgroundImageLayout = ImageLayout.Zoom
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.Transparent,
                                     .Font = New Font(Font.FontFamily, 14), .Text = My.Application.Info.Title & vbCrLf & My.Application.Info.Version.ToString()})
    End Sub

    Private Sub MMSplashScreen_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CloseTimer.Start()
    End Sub

    Private Sub CloseTimer_Tick(sender As Object, e As EventArgs) Handles CloseTimer.Tick
        CloseTimer.Stop()
        Close()
    End Sub

End Class
