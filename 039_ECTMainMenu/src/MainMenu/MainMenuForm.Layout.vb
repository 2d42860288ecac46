Namespace MainMenu
Partial Class MainMenuForm

    ''' <summary>
    ''' The bar fits its height to its content (AutoSize) and takes the width the code gives it
    ''' (PositionOnScreen). Mono's AutoSize counts no width for the top-docked panel, so its resize
    ''' would shrink the bar to nothing after each width the code sets, without end: a resize of
    ''' AutoSize (no bound specified) keeps the current width, as the layout on Windows does. It
    ''' also keeps the 2-pixel strip of the hidden bar (HideMenuBar): Mono would shrink the emptied
    ''' bar to no height, unmap it and no longer find the pointer over it.
    ''' </summary>
    Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
        If AutoSize AndAlso specified = BoundsSpecified.None Then width = Me.Width : height = Math.Max(height, 2)
        MyBase.SetBoundsCore(x, y, width, height, specified)
    End Sub

End Class
End Namespace
