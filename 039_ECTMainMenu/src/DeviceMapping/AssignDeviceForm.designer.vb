Namespace DeviceMapping
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssignDeviceForm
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

    Public _toolTip As System.Windows.Forms.ToolTip
    Public WithEvents cancel As System.Windows.Forms.Button
    Public WithEvents OkBtn As System.Windows.Forms.Button
    Public WithEvents DaFrame As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container

        'Nota: la procedura che segue è richiesta da Progettazione Windows Form
        'Può essere modificata in Progettazione Windows Form.  
        'Non modificarla mediante l'editor del codice.
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AssignDeviceForm))
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cancel = New System.Windows.Forms.Button
        Me.OkBtn = New System.Windows.Forms.Button
        Me.DaFrame = New System.Windows.Forms.GroupBox
        Me.MappaDevice = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.fdne_Label = New System.Windows.Forms.Label
        Me.fe_Label = New System.Windows.Forms.Label
        Me.FeIcon = New System.Windows.Forms.PictureBox
        Me.FdneIcon = New System.Windows.Forms.PictureBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.DaFrame.SuspendLayout()
        CType(Me.MappaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.FeIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FdneIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel
        '
        Me.cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel.BackColor = System.Drawing.SystemColors.Control
        Me.cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cancel.Location = New System.Drawing.Point(484, 4)
        Me.cancel.Name = "cancel"
        Me.cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cancel.Size = New System.Drawing.Size(101, 29)
        Me.cancel.TabIndex = 0
        Me.cancel.Tag = "CMD1"
        Me.cancel.Text = "cancel"
        Me.cancel.UseVisualStyleBackColor = False
        '
        'ok
        '
        Me.OkBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkBtn.BackColor = System.Drawing.SystemColors.Control
        Me.OkBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkBtn.Location = New System.Drawing.Point(377, 4)
        Me.OkBtn.Name = "ok"
        Me.OkBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkBtn.Size = New System.Drawing.Size(101, 29)
        Me.OkBtn.TabIndex = 1
        Me.OkBtn.Tag = "CMD0"
        Me.OkBtn.Text = "ok"
        Me.OkBtn.UseVisualStyleBackColor = False
        '
        'DaFrame
        '
        Me.DaFrame.BackColor = System.Drawing.SystemColors.Control
        Me.DaFrame.Controls.Add(Me.MappaDevice)
        Me.DaFrame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DaFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DaFrame.Location = New System.Drawing.Point(0, 0)
        Me.DaFrame.Name = "DaFrame"
        Me.DaFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DaFrame.Size = New System.Drawing.Size(594, 418)
        Me.DaFrame.TabIndex = 0
        Me.DaFrame.TabStop = False
        Me.DaFrame.Tag = "USERDDB"
        Me.DaFrame.Text = "da"
        '
        'MappaDevice
        '
        Me.MappaDevice.AllowDrop = True
        Me.MappaDevice.AllowUserToAddRows = False
        Me.MappaDevice.AllowUserToDeleteRows = False
        Me.MappaDevice.AllowUserToOrderColumns = True
        Me.MappaDevice.AllowUserToResizeRows = False
        Me.MappaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.MappaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.MappaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MappaDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.MappaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MappaDevice.Location = New System.Drawing.Point(3, 16)
        Me.MappaDevice.Name = "MappaDevice"
        Me.MappaDevice.RowHeadersVisible = False
        Me.MappaDevice.Size = New System.Drawing.Size(588, 399)
        Me.MappaDevice.StandardTab = True
        Me.MappaDevice.TabIndex = 0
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
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(594, 468)
        Me.TableLayoutPanel1.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.fdne_Label)
        Me.Panel1.Controls.Add(Me.fe_Label)
        Me.Panel1.Controls.Add(Me.FeIcon)
        Me.Panel1.Controls.Add(Me.FdneIcon)
        Me.Panel1.Controls.Add(Me.OkBtn)
        Me.Panel1.Controls.Add(Me.cancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 421)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(588, 44)
        Me.Panel1.TabIndex = 1
        '
        'fdne_Label
        '
        Me.fdne_Label.AutoSize = True
        Me.fdne_Label.Location = New System.Drawing.Point(26, 28)
        Me.fdne_Label.Name = "fdne_Label"
        Me.fdne_Label.Size = New System.Drawing.Size(28, 13)
        Me.fdne_Label.TabIndex = 5
        Me.fdne_Label.Tag = "FILEDOESNOTEXIST"
        Me.fdne_Label.Text = "fdne"
        '
        'fe_Label
        '
        Me.fe_Label.AutoSize = True
        Me.fe_Label.Location = New System.Drawing.Point(26, 6)
        Me.fe_Label.Name = "fe_Label"
        Me.fe_Label.Size = New System.Drawing.Size(16, 13)
        Me.fe_Label.TabIndex = 4
        Me.fe_Label.Tag = "FILEEXISTS"
        Me.fe_Label.Text = "fe"
        '
        'fe
        '
        Me.FeIcon.BackColor = System.Drawing.Color.White
        Me.FeIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FeIcon.Location = New System.Drawing.Point(3, 4)
        Me.FeIcon.Name = "fe"
        Me.FeIcon.Size = New System.Drawing.Size(14, 14)
        Me.FeIcon.TabIndex = 3
        Me.FeIcon.TabStop = False
        '
        'fdne
        '
        Me.FdneIcon.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FdneIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FdneIcon.Location = New System.Drawing.Point(3, 27)
        Me.FdneIcon.Name = "fdne"
        Me.FdneIcon.Size = New System.Drawing.Size(14, 14)
        Me.FdneIcon.TabIndex = 2
        Me.FdneIcon.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.DaFrame)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(594, 418)
        Me.Panel2.TabIndex = 1
        '
        'AssignDevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(594, 468)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(598, 495)
        Me.Name = "AssignDevice"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "-"
        Me.DaFrame.ResumeLayout(False)
        CType(Me.MappaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.FeIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FdneIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MappaDevice As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents fe_Label As System.Windows.Forms.Label
    Friend WithEvents FeIcon As System.Windows.Forms.PictureBox
    Friend WithEvents FdneIcon As System.Windows.Forms.PictureBox
    Friend WithEvents fdne_Label As System.Windows.Forms.Label
End Class
End Namespace
