Namespace GraphSettingsUi
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphPropertiesForm
#Region "Vuoto"

    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents _Command1_1 As System.Windows.Forms.Button
    Public WithEvents _Command1_0 As System.Windows.Forms.Button
#End Region
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GraphPropertiesForm))
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._colorDialog = New System.Windows.Forms.ColorDialog()
        Me._Command1_1 = New System.Windows.Forms.Button()
        Me._Command1_0 = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GrigliaComandi = New System.Windows.Forms.TableLayoutPanel()
        Me.label_CurrentValue_Color = New System.Windows.Forms.Label()
        Me.Command_CurrentValue_Color = New System.Windows.Forms.Button()
        Me.thick = New System.Windows.Forms.Label()
        Me.Command_HighlightedLine_Color = New System.Windows.Forms.Button()
        Me.Label_HighlightedLine_Color = New System.Windows.Forms.Label()
        Me.Command_background_color = New System.Windows.Forms.Button()
        Me.Command_Cursor_Color = New System.Windows.Forms.Button()
        Me.Command_NormalLine_Color = New System.Windows.Forms.Button()
        Me.Label_background_color = New System.Windows.Forms.Label()
        Me.Command_Grid_color = New System.Windows.Forms.Button()
        Me.Label_Cursor_Color = New System.Windows.Forms.Label()
        Me.Label_Grid_color = New System.Windows.Forms.Label()
        Me.Label_NormalLine_Color = New System.Windows.Forms.Label()
        Me.spessore = New System.Windows.Forms.TextBox()
        Me.GrigliaComandi.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Command1_1
        '
        Me._Command1_1.BackColor = System.Drawing.SystemColors.Control
        Me._Command1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Command1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Command1_1.Location = New System.Drawing.Point(234, 242)
        Me._Command1_1.Name = "_Command1_1"
        Me._Command1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Command1_1.Size = New System.Drawing.Size(89, 28)
        Me._Command1_1.TabIndex = 1
        Me._Command1_1.Tag = "CMD1"
        Me._Command1_1.Text = "ANNULLA"
        Me._Command1_1.UseVisualStyleBackColor = False
        '
        '_Command1_0
        '
        Me._Command1_0.BackColor = System.Drawing.SystemColors.Control
        Me._Command1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Command1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Command1_0.Location = New System.Drawing.Point(139, 242)
        Me._Command1_0.Name = "_Command1_0"
        Me._Command1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Command1_0.Size = New System.Drawing.Size(89, 28)
        Me._Command1_0.TabIndex = 0
        Me._Command1_0.Tag = "CMD0"
        Me._Command1_0.Text = "OK"
        Me._Command1_0.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'GrigliaComandi
        '
        Me.GrigliaComandi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrigliaComandi.ColumnCount = 2
        Me.GrigliaComandi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GrigliaComandi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.GrigliaComandi.Controls.Add(Me.label_CurrentValue_Color, 1, 3)
        Me.GrigliaComandi.Controls.Add(Me.Command_CurrentValue_Color, 0, 3)
        Me.GrigliaComandi.Controls.Add(Me.thick, 0, 6)
        Me.GrigliaComandi.Controls.Add(Me.Command_HighlightedLine_Color, 0, 5)
        Me.GrigliaComandi.Controls.Add(Me.Label_HighlightedLine_Color, 1, 5)
        Me.GrigliaComandi.Controls.Add(Me.Command_background_color, 0, 0)
        Me.GrigliaComandi.Controls.Add(Me.Command_Cursor_Color, 0, 2)
        Me.GrigliaComandi.Controls.Add(Me.Command_NormalLine_Color, 0, 4)
        Me.GrigliaComandi.Controls.Add(Me.Label_background_color, 1, 0)
        Me.GrigliaComandi.Controls.Add(Me.Command_Grid_color, 0, 1)
        Me.GrigliaComandi.Controls.Add(Me.Label_Cursor_Color, 1, 2)
        Me.GrigliaComandi.Controls.Add(Me.Label_Grid_color, 1, 1)
        Me.GrigliaComandi.Controls.Add(Me.Label_NormalLine_Color, 1, 4)
        Me.GrigliaComandi.Controls.Add(Me.spessore, 1, 6)
        Me.GrigliaComandi.Location = New System.Drawing.Point(12, 12)
        Me.GrigliaComandi.Name = "GrigliaComandi"
        Me.GrigliaComandi.RowCount = 8
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.GrigliaComandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GrigliaComandi.Size = New System.Drawing.Size(311, 215)
        Me.GrigliaComandi.TabIndex = 15
        '
        'label_CurrentValue_Color
        '
        Me.label_CurrentValue_Color.BackColor = System.Drawing.SystemColors.HighlightText
        Me.label_CurrentValue_Color.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.label_CurrentValue_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.label_CurrentValue_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.label_CurrentValue_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.label_CurrentValue_Color.Location = New System.Drawing.Point(274, 90)
        Me.label_CurrentValue_Color.Name = "label_CurrentValue_Color"
        Me.label_CurrentValue_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.label_CurrentValue_Color.Size = New System.Drawing.Size(34, 30)
        Me.label_CurrentValue_Color.TabIndex = 7
        '
        'Command_CurrentValue_Color
        '
        Me.Command_CurrentValue_Color.BackColor = System.Drawing.SystemColors.Control
        Me.Command_CurrentValue_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_CurrentValue_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Command_CurrentValue_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_CurrentValue_Color.Location = New System.Drawing.Point(1, 91)
        Me.Command_CurrentValue_Color.Margin = New System.Windows.Forms.Padding(1)
        Me.Command_CurrentValue_Color.Name = "Command_CurrentValue_Color"
        Me.Command_CurrentValue_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_CurrentValue_Color.Size = New System.Drawing.Size(269, 28)
        Me.Command_CurrentValue_Color.TabIndex = 6
        Me.Command_CurrentValue_Color.Tag = "CMD7"
        Me.Command_CurrentValue_Color.Text = "COLcurvalue"
        Me.Command_CurrentValue_Color.UseVisualStyleBackColor = False
        '
        'thick
        '
        Me.thick.BackColor = System.Drawing.SystemColors.Control
        Me.thick.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.thick.Cursor = System.Windows.Forms.Cursors.Default
        Me.thick.Dock = System.Windows.Forms.DockStyle.Fill
        Me.thick.ForeColor = System.Drawing.SystemColors.ControlText
        Me.thick.Location = New System.Drawing.Point(3, 180)
        Me.thick.Name = "thick"
        Me.thick.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.thick.Size = New System.Drawing.Size(265, 25)
        Me.thick.TabIndex = 12
        Me.thick.Tag = "TXT0"
        Me.thick.Text = "THICKhighl"
        Me.thick.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Command_HighlightedLine_Color
        '
        Me.Command_HighlightedLine_Color.BackColor = System.Drawing.SystemColors.Control
        Me.Command_HighlightedLine_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_HighlightedLine_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Command_HighlightedLine_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_HighlightedLine_Color.Location = New System.Drawing.Point(1, 151)
        Me.Command_HighlightedLine_Color.Margin = New System.Windows.Forms.Padding(1)
        Me.Command_HighlightedLine_Color.Name = "Command_HighlightedLine_Color"
        Me.Command_HighlightedLine_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_HighlightedLine_Color.Size = New System.Drawing.Size(269, 28)
        Me.Command_HighlightedLine_Color.TabIndex = 10
        Me.Command_HighlightedLine_Color.Tag = "CMD5"
        Me.Command_HighlightedLine_Color.Text = "COLhighl"
        Me.Command_HighlightedLine_Color.UseVisualStyleBackColor = False
        '
        'Label_HighlightedLine_Color
        '
        Me.Label_HighlightedLine_Color.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Label_HighlightedLine_Color.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_HighlightedLine_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_HighlightedLine_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_HighlightedLine_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_HighlightedLine_Color.Location = New System.Drawing.Point(274, 150)
        Me.Label_HighlightedLine_Color.Name = "Label_HighlightedLine_Color"
        Me.Label_HighlightedLine_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_HighlightedLine_Color.Size = New System.Drawing.Size(34, 30)
        Me.Label_HighlightedLine_Color.TabIndex = 11
        '
        'Command_background_color
        '
        Me.Command_background_color.BackColor = System.Drawing.SystemColors.Control
        Me.Command_background_color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_background_color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Command_background_color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_background_color.Location = New System.Drawing.Point(1, 1)
        Me.Command_background_color.Margin = New System.Windows.Forms.Padding(1)
        Me.Command_background_color.Name = "Command_background_color"
        Me.Command_background_color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_background_color.Size = New System.Drawing.Size(269, 28)
        Me.Command_background_color.TabIndex = 0
        Me.Command_background_color.Tag = "CMD2"
        Me.Command_background_color.Text = "COLbk"
        Me.Command_background_color.UseVisualStyleBackColor = False
        '
        'Command_Cursor_Color
        '
        Me.Command_Cursor_Color.BackColor = System.Drawing.SystemColors.Control
        Me.Command_Cursor_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_Cursor_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Command_Cursor_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_Cursor_Color.Location = New System.Drawing.Point(1, 61)
        Me.Command_Cursor_Color.Margin = New System.Windows.Forms.Padding(1)
        Me.Command_Cursor_Color.Name = "Command_Cursor_Color"
        Me.Command_Cursor_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_Cursor_Color.Size = New System.Drawing.Size(269, 28)
        Me.Command_Cursor_Color.TabIndex = 4
        Me.Command_Cursor_Color.Tag = "CMD6"
        Me.Command_Cursor_Color.Text = "COLcursor"
        Me.Command_Cursor_Color.UseVisualStyleBackColor = False
        '
        'Command_NormalLine_Color
        '
        Me.Command_NormalLine_Color.BackColor = System.Drawing.SystemColors.Control
        Me.Command_NormalLine_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_NormalLine_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Command_NormalLine_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_NormalLine_Color.Location = New System.Drawing.Point(1, 121)
        Me.Command_NormalLine_Color.Margin = New System.Windows.Forms.Padding(1)
        Me.Command_NormalLine_Color.Name = "Command_NormalLine_Color"
        Me.Command_NormalLine_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_NormalLine_Color.Size = New System.Drawing.Size(269, 28)
        Me.Command_NormalLine_Color.TabIndex = 8
        Me.Command_NormalLine_Color.Tag = "CMD4"
        Me.Command_NormalLine_Color.Text = "COLnorm"
        Me.Command_NormalLine_Color.UseVisualStyleBackColor = False
        '
        'Label_background_color
        '
        Me.Label_background_color.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Label_background_color.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_background_color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_background_color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_background_color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_background_color.Location = New System.Drawing.Point(274, 0)
        Me.Label_background_color.Name = "Label_background_color"
        Me.Label_background_color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_background_color.Size = New System.Drawing.Size(34, 30)
        Me.Label_background_color.TabIndex = 1
        Me.Label_background_color.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Command_Grid_color
        '
        Me.Command_Grid_color.BackColor = System.Drawing.SystemColors.Control
        Me.Command_Grid_color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_Grid_color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Command_Grid_color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_Grid_color.Location = New System.Drawing.Point(1, 31)
        Me.Command_Grid_color.Margin = New System.Windows.Forms.Padding(1)
        Me.Command_Grid_color.Name = "Command_Grid_color"
        Me.Command_Grid_color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_Grid_color.Size = New System.Drawing.Size(269, 28)
        Me.Command_Grid_color.TabIndex = 2
        Me.Command_Grid_color.Tag = "CMD3"
        Me.Command_Grid_color.Text = "COLGrid"
        Me.Command_Grid_color.UseVisualStyleBackColor = False
        Me.Command_Grid_color.Visible = False
        '
        'Label_Cursor_Color
        '
        Me.Label_Cursor_Color.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Label_Cursor_Color.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_Cursor_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Cursor_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Cursor_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Cursor_Color.Location = New System.Drawing.Point(274, 60)
        Me.Label_Cursor_Color.Name = "Label_Cursor_Color"
        Me.Label_Cursor_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Cursor_Color.Size = New System.Drawing.Size(34, 30)
        Me.Label_Cursor_Color.TabIndex = 5
        '
        'Label_Grid_color
        '
        Me.Label_Grid_color.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Label_Grid_color.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_Grid_color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Grid_color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Grid_color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Grid_color.Location = New System.Drawing.Point(274, 30)
        Me.Label_Grid_color.Name = "Label_Grid_color"
        Me.Label_Grid_color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Grid_color.Size = New System.Drawing.Size(34, 30)
        Me.Label_Grid_color.TabIndex = 3
        Me.Label_Grid_color.Visible = False
        '
        'Label_NormalLine_Color
        '
        Me.Label_NormalLine_Color.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Label_NormalLine_Color.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label_NormalLine_Color.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_NormalLine_Color.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_NormalLine_Color.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_NormalLine_Color.Location = New System.Drawing.Point(274, 120)
        Me.Label_NormalLine_Color.Name = "Label_NormalLine_Color"
        Me.Label_NormalLine_Color.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_NormalLine_Color.Size = New System.Drawing.Size(34, 30)
        Me.Label_NormalLine_Color.TabIndex = 9
        '
        'spessore
        '
        Me.spessore.AcceptsReturn = True
        Me.spessore.BackColor = System.Drawing.SystemColors.Window
        Me.spessore.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.spessore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spessore.ForeColor = System.Drawing.SystemColors.WindowText
        Me.spessore.Location = New System.Drawing.Point(274, 183)
        Me.spessore.MaxLength = 0
        Me.spessore.Name = "spessore"
        Me.spessore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.spessore.Size = New System.Drawing.Size(34, 26)
        Me.spessore.TabIndex = 13
        '
        'FrmGraphProp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(336, 293)
        Me.ControlBox = False
        Me.Controls.Add(Me.GrigliaComandi)
        Me.Controls.Add(Me._Command1_1)
        Me.Controls.Add(Me._Command1_0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmGraphProp"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GraphP"
        Me.GrigliaComandi.ResumeLayout(False)
        Me.GrigliaComandi.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public _toolTip As System.Windows.Forms.ToolTip
    Public _colorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GrigliaComandi As System.Windows.Forms.TableLayoutPanel
    Public WithEvents label_CurrentValue_Color As System.Windows.Forms.Label
    Public WithEvents Command_CurrentValue_Color As System.Windows.Forms.Button
    Public WithEvents thick As System.Windows.Forms.Label
    Public WithEvents Command_HighlightedLine_Color As System.Windows.Forms.Button
    Public WithEvents Label_HighlightedLine_Color As System.Windows.Forms.Label
    Public WithEvents Command_background_color As System.Windows.Forms.Button
    Public WithEvents Command_Cursor_Color As System.Windows.Forms.Button
    Public WithEvents Command_NormalLine_Color As System.Windows.Forms.Button
    Public WithEvents Label_background_color As System.Windows.Forms.Label
    Public WithEvents Command_Grid_color As System.Windows.Forms.Button
    Public WithEvents Label_Cursor_Color As System.Windows.Forms.Label
    Public WithEvents Label_Grid_color As System.Windows.Forms.Label
    Public WithEvents Label_NormalLine_Color As System.Windows.Forms.Label
    Public WithEvents spessore As System.Windows.Forms.TextBox
End Class
End Namespace
