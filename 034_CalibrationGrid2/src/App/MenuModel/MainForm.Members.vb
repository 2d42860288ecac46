Namespace App.MenuModel
Partial Friend Class MainForm

    ' The rest of the editor reaches the main window's parts under these names: the polling timer, the end timer,
    ' the file dialogs, the tool bar (the commands it disables while it works), the editor area and the progress bar.

    Public Function GetMainTimer() As System.Windows.Forms.Timer
        Return MainTime
    End Function

    Public Function GetBaseTimer() As System.Windows.Forms.Timer
        Return MainTime
    End Function

    Public Function GetRefreshTimer() As System.Windows.Forms.Timer
        Return MainTime
    End Function

    Public Function GetEndTimer() As System.Windows.Forms.Timer
        Return EndTimer
    End Function

    Public ReadOnly Property SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
        Get
            Return FiledialogSave
        End Get
    End Property

    Public ReadOnly Property SaveFileDialog As System.Windows.Forms.SaveFileDialog
        Get
            Return FiledialogSave
        End Get
    End Property

    Public ReadOnly Property SaveDialog As System.Windows.Forms.SaveFileDialog
        Get
            Return FiledialogSave
        End Get
    End Property

    Public ReadOnly Property OpenCalibrationDialog As System.Windows.Forms.OpenFileDialog
        Get
            Return FiledialogOpen
        End Get
    End Property

    Public ReadOnly Property CommonDialogXSLT As System.Windows.Forms.OpenFileDialog
        Get
            Return FiledialogOpen
        End Get
    End Property

    Public Function GetOpenFileDialog() As System.Windows.Forms.OpenFileDialog
        Return FiledialogOpen
    End Function

    Public Function MainToolbar() As DevComponents.DotNetBar.Bar
        Return MainToolStripDev
    End Function

    Public Function GetCommandBar() As DevComponents.DotNetBar.Bar
        Return MainToolStripDev
    End Function

    Public Function CalibrationMenu() As DevComponents.DotNetBar.Bar
        Return MainToolStripDev
    End Function

    Public Function Menu_Visualizzato_By_idx() As DevComponents.DotNetBar.Bar
        Return MainToolStripDev
    End Function

    Public Function cvs() As DevComponents.DotNetBar.Bar
        Return MainToolStripDev
    End Function

    Public Function GetZoomOText() As DevComponents.DotNetBar.ComboBoxItem
        Return view_controlcontainter
    End Function

    Public Function GetMainMenu() As DevComponents.DotNetBar.Bar
        Return MainToolStripDev
    End Function

    Public ReadOnly Property MainMenuBar As DevComponents.DotNetBar.Bar
        Get
            Return MainToolStripDev
        End Get
    End Property

    Public ReadOnly Property ToolStripMenuItem1 As DevComponents.DotNetBar.Bar
        Get
            Return MainToolStripDev
        End Get
    End Property

    Public ReadOnly Property EnableStop As DevComponents.DotNetBar.Bar
        Get
            Return MainToolStripDev
        End Get
    End Property

    Public ReadOnly Property finestra_recorder As DevComponents.DotNetBar.Bar
        Get
            Return MainToolStripDev
        End Get
    End Property

    Public ReadOnly Property DeviceTreeControl1 As DevComponents.DotNetBar.Bar
        Get
            Return MainToolStripDev
        End Get
    End Property

    Public Function GetEditorPanel() As System.Windows.Forms.SplitContainer
        Return CalibSplitter
    End Function

    Public ReadOnly Property ProgressWheel As System.Windows.Forms.ToolStripProgressBar
        Get
            Return Progresso
        End Get
    End Property

    ''' <summary>Gives the tool bar and the editor area back to the user once a calibration window is open: the start
    ''' panel gives way to the editor rows of the stored layout mode (the form's Load does it for a window opened before it).</summary>
    Public Sub WindowLocks()
        MainToolStripDev.Enabled = True
        CalibSplitter.Enabled = True
        If view_controlcontainter.Items.Count > 0 Then RestoreViewMode()
    End Sub

End Class
End Namespace
