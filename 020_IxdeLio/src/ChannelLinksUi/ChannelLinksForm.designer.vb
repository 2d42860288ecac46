Namespace ChannelLinksUi
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChannelLinksForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public HelpToolTip As System.Windows.Forms.ToolTip
    Public WithEvents cancel As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents DaFrame As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChannelLinksForm))
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cancel = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.DaFrame = New System.Windows.Forms.GroupBox()
        Me.MappaCollegamentiCanali = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CommandLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.cdne_Label = New System.Windows.Forms.Label()
        Me.ChannelMissingIcon = New System.Windows.Forms.PictureBox()
        Me.ce_Label = New System.Windows.Forms.Label()
        Me.ChannelExistsIcon = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.MainTimerAsTimersTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DaFrame.SuspendLayout()
        CType(Me.MappaCollegamentiCanali, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.CommandLayout.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.ChannelMissingIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChannelExistsIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel
        '
        Me.cancel.BackColor = System.Drawing.SystemColors.Control
        Me.cancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cancel.Location = New System.Drawing.Point(117, 3)
        Me.cancel.Name = "cancel"
        Me.cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cancel.Size = New System.Drawing.Size(109, 61)
        Me.cancel.TabIndex = 0
        Me.cancel.Tag = "CMD1"
        Me.cancel.Text = "cancel"
        Me.cancel.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OkButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "ok"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(108, 61)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Tag = "CMD0"
        Me.OkButton.Text = "ok"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'DaFrame
        '
        Me.DaFrame.BackColor = System.Drawing.SystemColors.Control
        Me.DaFrame.Controls.Add(Me.MappaCollegamentiCanali)
        Me.DaFrame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DaFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DaFrame.Location = New System.Drawing.Point(0, 0)
        Me.DaFrame.Name = "DaFrame"
        Me.DaFrame.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.DaFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DaFrame.Size = New System.Drawing.Size(594, 361)
        Me.DaFrame.TabIndex = 0
        Me.DaFrame.TabStop = False
        Me.DaFrame.Tag = "CHANNELLINKS"
        Me.DaFrame.Text = "da"
        '
        'MappaCollegamentiCanali
        '
        Me.MappaCollegamentiCanali.AllowDrop = True
        Me.MappaCollegamentiCanali.AllowUserToAddRows = False
        Me.MappaCollegamentiCanali.AllowUserToDeleteRows = False
        Me.MappaCollegamentiCanali.AllowUserToOrderColumns = True
        Me.MappaCollegamentiCanali.AllowUserToResizeRows = False
        Me.MappaCollegamentiCanali.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.MappaCollegamentiCanali.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.MappaCollegamentiCanali.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MappaCollegamentiCanali.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.MappaCollegamentiCanali.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MappaCollegamentiCanali.Location = New System.Drawing.Point(3, 23)
        Me.MappaCollegamentiCanali.Name = "MappaCollegamentiCanali"
        Me.MappaCollegamentiCanali.RowHeadersVisible = False
        Me.MappaCollegamentiCanali.Size = New System.Drawing.Size(588, 335)
        Me.MappaCollegamentiCanali.StandardTab = True
        Me.MappaCollegamentiCanali.TabIndex = 0
        '
        'Column1
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle1
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        '
        'Column2
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle2
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.StatusStrip1, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 6)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 77.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(594, 462)
        Me.TableLayoutPanel1.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CommandLayout)
        Me.Panel1.Controls.Add(Me.TableLayoutPanel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 364)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(588, 71)
        Me.Panel1.TabIndex = 1
        '
        'CommandLayout
        '
        Me.CommandLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandLayout.ColumnCount = 2
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CommandLayout.Controls.Add(Me.OkButton, 0, 0)
        Me.CommandLayout.Controls.Add(Me.cancel, 1, 0)
        Me.CommandLayout.Location = New System.Drawing.Point(356, 3)
        Me.CommandLayout.Name = "CommandLayout"
        Me.CommandLayout.RowCount = 1
        Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CommandLayout.Size = New System.Drawing.Size(229, 67)
        Me.CommandLayout.TabIndex = 7
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 6.285714!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 93.71429!))
        Me.TableLayoutPanel2.Controls.Add(Me.cdne_Label, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ChannelMissingIcon, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ce_Label, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ChannelExistsIcon, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(350, 66)
        Me.TableLayoutPanel2.TabIndex = 6
        '
        'cdne_Label
        '
        Me.cdne_Label.AutoSize = True
        Me.cdne_Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cdne_Label.Location = New System.Drawing.Point(29, 33)
        Me.cdne_Label.Name = "cdne_Label"
        Me.cdne_Label.Size = New System.Drawing.Size(318, 33)
        Me.cdne_Label.TabIndex = 5
        Me.cdne_Label.Tag = "CHANNELDOESNOTEXIST"
        Me.cdne_Label.Text = "cdne"
        Me.cdne_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChannelMissingIcon
        '
        Me.ChannelMissingIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChannelMissingIcon.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ChannelMissingIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChannelMissingIcon.Location = New System.Drawing.Point(8, 42)
        Me.ChannelMissingIcon.Name = "fdne"
        Me.ChannelMissingIcon.Size = New System.Drawing.Size(15, 14)
        Me.ChannelMissingIcon.TabIndex = 2
        Me.ChannelMissingIcon.TabStop = False
        '
        'ce_Label
        '
        Me.ce_Label.AutoSize = True
        Me.ce_Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ce_Label.Location = New System.Drawing.Point(29, 0)
        Me.ce_Label.Name = "ce_Label"
        Me.ce_Label.Size = New System.Drawing.Size(318, 33)
        Me.ce_Label.TabIndex = 4
        Me.ce_Label.Tag = "CHANNELEXISTS"
        Me.ce_Label.Text = "ce"
        Me.ce_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChannelExistsIcon
        '
        Me.ChannelExistsIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChannelExistsIcon.BackColor = System.Drawing.Color.White
        Me.ChannelExistsIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChannelExistsIcon.Location = New System.Drawing.Point(8, 9)
        Me.ChannelExistsIcon.Name = "fe"
        Me.ChannelExistsIcon.Size = New System.Drawing.Size(15, 14)
        Me.ChannelExistsIcon.TabIndex = 3
        Me.ChannelExistsIcon.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.DaFrame)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(594, 361)
        Me.Panel2.TabIndex = 1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 440)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(594, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'MainTimerAsTimersTimer
        '
        Me.MainTimerAsTimersTimer.Interval = 500
        '
        'ChannelLinks
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(594, 468)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(598, 495)
        Me.Name = "ChannelLinks"
        Me.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "-"
        Me.DaFrame.ResumeLayout(False)
        CType(Me.MappaCollegamentiCanali, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.CommandLayout.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.ChannelMissingIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChannelExistsIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MappaCollegamentiCanali As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ce_Label As System.Windows.Forms.Label
    Friend WithEvents ChannelExistsIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ChannelMissingIcon As System.Windows.Forms.PictureBox
    Friend WithEvents cdne_Label As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents MainTimerAsTimersTimer As System.Windows.Forms.Timer
    Friend WithEvents CommandLayout As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
