Namespace ValnoLin
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XdbEditor
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata mediante Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XdbEditor))
        Me.MainMenuStripBar = New System.Windows.Forms.MenuStrip()
        Me.mainmenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.EndMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModeMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OneMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.TwoMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListOfExcludedFieldsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.arrowsSeparator = New System.Windows.Forms.ToolStripMenuItem()
        Me.Down1button = New System.Windows.Forms.ToolStripMenuItem()
        Me.Up1button = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownBottomButton = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpTopButton = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutomaticColumnSizeAdjustment = New System.Windows.Forms.ToolStripComboBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.PannelloContenitore = New System.Windows.Forms.Panel()
        Me.ProgressBarCompare = New System.Windows.Forms.ProgressBar()
        Me.ProSort = New System.Windows.Forms.ListBox()
        Me.MainMenuStripBar.SuspendLayout()
        Me.PannelloContenitore.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenuStripBar
        '
        Me.MainMenuStripBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mainmenu, Me.ModeMenu, Me.arrowsSeparator, Me.Down1button, Me.Up1button, Me.DownBottomButton, Me.UpTopButton, Me.AboutToolStripMenuItem, Me.SettingsMenu})
        Me.MainMenuStripBar.Location = New System.Drawing.Point(0, 0)
        Me.MainMenuStripBar.Name = "MainMenuStripBar"
        Me.MainMenuStripBar.ShowItemToolTips = True
        Me.MainMenuStripBar.Size = New System.Drawing.Size(692, 24)
        Me.MainMenuStripBar.TabIndex = 8
        Me.MainMenuStripBar.Text = "MainMenuStrip"
        '
        'mainmenu
        '
        Me.mainmenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EndMenu})
        Me.mainmenu.Name = "mainmenu"
        Me.mainmenu.Size = New System.Drawing.Size(46, 20)
        Me.mainmenu.Text = "Main"
        '
        'EndMenu
        '
        Me.EndMenu.Name = "EndMenu"
        Me.EndMenu.Size = New System.Drawing.Size(92, 22)
        Me.EndMenu.Text = "Exit"
        '
        'ModeMenu
        '
        Me.ModeMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OneMenu, Me.TwoMenu, Me.ListOfExcludedFieldsToolStripMenuItem})
        Me.ModeMenu.Name = "ModeMenu"
        Me.ModeMenu.Size = New System.Drawing.Size(50, 20)
        Me.ModeMenu.Text = "Mode"
        '
        'OneMenu
        '
        Me.OneMenu.Checked = True
        Me.OneMenu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OneMenu.Name = "OneMenu"
        Me.OneMenu.Size = New System.Drawing.Size(282, 22)
        Me.OneMenu.Text = "One"
        '
        'TwoMenu
        '
        Me.TwoMenu.Name = "TwoMenu"
        Me.TwoMenu.Size = New System.Drawing.Size(282, 22)
        Me.TwoMenu.Text = "Two"
        '
        'ListOfExcludedFieldsToolStripMenuItem
        '
        Me.ListOfExcludedFieldsToolStripMenuItem.Name = "ListOfExcludedFieldsToolStripMenuItem"
        Me.ListOfExcludedFieldsToolStripMenuItem.Size = New System.Drawing.Size(282, 22)
        Me.ListOfExcludedFieldsToolStripMenuItem.Text = "List of fields excluded from comparison"
        '
        'arrowsSeparator
        '
        Me.arrowsSeparator.Name = "arrowsSeparator"
        Me.arrowsSeparator.Size = New System.Drawing.Size(22, 20)
        Me.arrowsSeparator.Text = "|"
        Me.arrowsSeparator.Visible = False
        '
        'Down1button
        '
        Me.Down1button.Enabled = False
        Me.Down1button.Image = My.Resources.Resources.arrowdown
        Me.Down1button.Name = "Down1button"
        Me.Down1button.Size = New System.Drawing.Size(28, 20)
        Me.Down1button.ToolTipText = "Alt + Down"
        Me.Down1button.Visible = False
        '
        'Up1button
        '
        Me.Up1button.Enabled = False
        Me.Up1button.Image = CType(resources.GetObject("Up1button.Image"), System.Drawing.Image)
        Me.Up1button.Name = "Up1button"
        Me.Up1button.Size = New System.Drawing.Size(28, 20)
        Me.Up1button.ToolTipText = "Alt + Up"
        Me.Up1button.Visible = False
        '
        'DownBottomButton
        '
        Me.DownBottomButton.Enabled = False
        Me.DownBottomButton.Image = My.Resources.Resources.arrowsdown
        Me.DownBottomButton.Name = "DownBottomButton"
        Me.DownBottomButton.Size = New System.Drawing.Size(28, 20)
        Me.DownBottomButton.ToolTipText = "Alt + End"
        Me.DownBottomButton.Visible = False
        '
        'UpTopButton
        '
        Me.UpTopButton.Enabled = False
        Me.UpTopButton.Image = My.Resources.Resources.arrowsup
        Me.UpTopButton.Name = "UpTopButton"
        Me.UpTopButton.Size = New System.Drawing.Size(28, 20)
        Me.UpTopButton.ToolTipText = "Alt + Home"
        Me.UpTopButton.Visible = False
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.AboutToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AboutToolStripMenuItem.Image = My.Resources.Resources.info
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(28, 20)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'SettingsMenu
        '
        Me.SettingsMenu.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SettingsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SettingsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FontToolStripMenuItem, Me.AutomaticColumnSizeAdjustment})
        Me.SettingsMenu.Image = My.Resources.Resources.gear_16
        Me.SettingsMenu.Name = "SettingsMenu"
        Me.SettingsMenu.Size = New System.Drawing.Size(28, 20)
        Me.SettingsMenu.Text = "Settings"
        '
        'FontToolStripMenuItem
        '
        Me.FontToolStripMenuItem.AutoSize = False
        Me.FontToolStripMenuItem.Name = "FontToolStripMenuItem"
        Me.FontToolStripMenuItem.Size = New System.Drawing.Size(310, 22)
        Me.FontToolStripMenuItem.Text = "Font"
        '
        'AutomaticColumnSizeAdjustment
        '
        Me.AutomaticColumnSizeAdjustment.AutoSize = False
        Me.AutomaticColumnSizeAdjustment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AutomaticColumnSizeAdjustment.Items.AddRange(New Object() {"Manual column resizing", "Automatic column resizing"})
        Me.AutomaticColumnSizeAdjustment.Name = "AutomaticColumnSizeAdjustment"
        Me.AutomaticColumnSizeAdjustment.Size = New System.Drawing.Size(250, 23)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'PannelloContenitore
        '
        Me.PannelloContenitore.Controls.Add(Me.ProgressBarCompare)
        Me.PannelloContenitore.Controls.Add(Me.ProSort)
        Me.PannelloContenitore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PannelloContenitore.Location = New System.Drawing.Point(0, 24)
        Me.PannelloContenitore.Name = "PannelloContenitore"
        Me.PannelloContenitore.Size = New System.Drawing.Size(692, 479)
        Me.PannelloContenitore.TabIndex = 9
        '
        'ProgressBarCompare
        '
        Me.ProgressBarCompare.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarCompare.Location = New System.Drawing.Point(3, 457)
        Me.ProgressBarCompare.Name = "ProgressBarCompare"
        Me.ProgressBarCompare.Size = New System.Drawing.Size(686, 19)
        Me.ProgressBarCompare.TabIndex = 1
        Me.ProgressBarCompare.Visible = False
        '
        'ProSort
        '
        Me.ProSort.FormattingEnabled = True
        Me.ProSort.Location = New System.Drawing.Point(478, 244)
        Me.ProSort.Name = "ProSort"
        Me.ProSort.Size = New System.Drawing.Size(119, 121)
        Me.ProSort.Sorted = True
        Me.ProSort.TabIndex = 0
        Me.ProSort.Visible = False
        '
        'XdbEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(692, 503)
        Me.Controls.Add(Me.PannelloContenitore)
        Me.Controls.Add(Me.MainMenuStripBar)
        Me.Enabled = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "XdbEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BelnoNor"
        Me.MainMenuStripBar.ResumeLayout(False)
        Me.MainMenuStripBar.PerformLayout()
        Me.PannelloContenitore.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenuStripBar As System.Windows.Forms.MenuStrip
    Public WithEvents mainmenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents EndMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ModeMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents OneMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TwoMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PannelloContenitore As System.Windows.Forms.Panel
    Friend WithEvents ProSort As System.Windows.Forms.ListBox
    Friend WithEvents ProgressBarCompare As System.Windows.Forms.ProgressBar
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListOfExcludedFieldsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Up1button As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Down1button As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpTopButton As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownBottomButton As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents arrowsSeparator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutomaticColumnSizeAdjustment As System.Windows.Forms.ToolStripComboBox

End Class
End Namespace
