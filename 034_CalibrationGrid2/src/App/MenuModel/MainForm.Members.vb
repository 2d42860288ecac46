Namespace App.MenuModel
Partial Friend Class MainForm

    ''' <summary>Gives the tool bar and the editor area back to the user once a calibration window is open: the start
    ''' panel gives way to the editor rows of the stored layout mode (the form's Load does it for a window opened before it).</summary>
    Public Sub WindowLocks()
        MainToolStripDev.Enabled = True
        CalibSplitter.Enabled = True
        If view_controlcontainter.Items.Count > 0 Then RestoreViewMode()
    End Sub

End Class
End Namespace
