''' <summary>
''' A small borderless window that shows the progress of a long analysis as a ring filling up,
''' with the percentage in its middle.
''' </summary>
Public Class CircularProgressForm
    Inherits Form

    Private mMaximum As Integer = 100
    Private mValue As Integer

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        TopMost = True
        Size = New Size(120, 120)
        BackColor = Color.White
        DoubleBuffered = True
    End Sub

    Public Sub SetMaximum(ByVal maximum As Integer)
        ' The maximum is kept at 1 or more, so the divisions in OnPaint never divide by zero.
        mMaximum = Math.Max(1, maximum)
        Invalidate()
    End Sub

    Public Sub SetValue(ByVal value As Integer)
        ' The value is clamped to 0..maximum. Update repaints at once, so the ring moves even
        ' while the caller's loop keeps the UI thread busy.
        mValue = Math.Max(0, Math.Min(mMaximum, value))
        Invalidate()
        Update()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim rect As New Rectangle(10, 10, ClientSize.Width - 20, ClientSize.Height - 20)
        Using track As New Pen(Color.LightGray, 8), bar As New Pen(Color.SteelBlue, 8)
            e.Graphics.DrawEllipse(track, rect)
            ' The arc starts at the top (-90 degrees) and sweeps in proportion to the value. For
            ' example, 30 of 120 gives 90 degrees, a quarter ring.
            e.Graphics.DrawArc(bar, rect, -90, CSng(360.0 * mValue / mMaximum))
        End Using
        ' The percentage uses integer division: 100 * 30 \ 120 = 25, so partial percents are cut
        ' off.
        TextRenderer.DrawText(e.Graphics, (100 * mValue \ mMaximum).ToString() & "%", Font, ClientRectangle, Color.Black,
                              TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub
End Class
