Imports System.ComponentModel
Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCustomTools
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCustomTools))
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Info = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ListaDevice = New System.Windows.Forms.DataGridView()
        Me.DeviceIndexColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ELF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ExecuteCommand = New System.Windows.Forms.Button()
        Me.Tools = New System.Windows.Forms.ListBox()
        Me._Testo_3 = New System.Windows.Forms.Label()
        Me.Info.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 2500
        '
        'Info
        '
        Me.Info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.Info.Location = New System.Drawing.Point(0, 664)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.Info.ShowItemToolTips = True
        Me.Info.Size = New System.Drawing.Size(736, 22)
        Me.Info.SizingGrip = False
        Me.Info.TabIndex = 13
        Me.Info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(736, 664)
        Me.TableLayoutPanel1.TabIndex = 14
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(4, 5)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListaDevice)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer1.Panel2.Controls.Add(Me._Testo_3)
        Me.SplitContainer1.Panel2MinSize = 120
        Me.SplitContainer1.Size = New System.Drawing.Size(728, 623)
        Me.SplitContainer1.SplitterDistance = 385
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 1
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DeviceIndexColumn, Me.ValueColumn, Me.ELF, Me.DeviceDescription})
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaDevice.Name = "ListaDevice"
        Me.ListaDevice.ReadOnly = True
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.RowHeadersWidth = 62
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(726, 383)
        Me.ListaDevice.TabIndex = 11
        '
        'DeviceIndexColumn
        '
        Me.DeviceIndexColumn.HeaderText = "ID"
        Me.DeviceIndexColumn.MinimumWidth = 8
        Me.DeviceIndexColumn.Name = "DeviceIndexColumn"
        Me.DeviceIndexColumn.ReadOnly = True
        Me.DeviceIndexColumn.Visible = False
        '
        'ValueColumn
        '
        Me.ValueColumn.HeaderText = "name"
        Me.ValueColumn.MinimumWidth = 8
        Me.ValueColumn.Name = "ValueColumn"
        Me.ValueColumn.ReadOnly = True
        '
        'ELF
        '
        Me.ELF.HeaderText = "ELF"
        Me.ELF.MinimumWidth = 8
        Me.ELF.Name = "ELF"
        Me.ELF.ReadOnly = True
        '
        'DeviceDescription
        '
        Me.DeviceDescription.HeaderText = "description"
        Me.DeviceDescription.MinimumWidth = 8
        Me.DeviceDescription.Name = "DeviceDescription"
        Me.DeviceDescription.ReadOnly = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ExecuteCommand, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Tools, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(726, 230)
        Me.TableLayoutPanel2.TabIndex = 10
        '
        'ExecuteCommand
        '
        Me.ExecuteCommand.BackColor = System.Drawing.SystemColors.Control
        Me.ExecuteCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.ExecuteCommand.Enabled = False
        Me.ExecuteCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ExecuteCommand.Image = CType(resources.GetObject("ExecuteCommand.Image"), System.Drawing.Image)
        Me.ExecuteCommand.Location = New System.Drawing.Point(560, 5)
        Me.ExecuteCommand.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ExecuteCommand.Name = "ExecuteCommand"
        Me.ExecuteCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ExecuteCommand.Size = New System.Drawing.Size(160, 112)
        Me.ExecuteCommand.TabIndex = 3
        Me.ExecuteCommand.Tag = "CMD2"
        Me.ExecuteCommand.Text = "ESEGUI"
        Me.ExecuteCommand.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ExecuteCommand.UseVisualStyleBackColor = False
        '
        'Tools
        '
        Me.Tools.BackColor = System.Drawing.SystemColors.Window
        Me.Tools.Cursor = System.Windows.Forms.Cursors.Default
        Me.Tools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tools.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Tools.ItemHeight = 20
        Me.Tools.Location = New System.Drawing.Point(4, 5)
        Me.Tools.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tools.Name = "Tools"
        Me.Tools.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Tools.Size = New System.Drawing.Size(548, 220)
        Me.Tools.TabIndex = 2
        '
        '_Testo_3
        '
        Me._Testo_3.AutoSize = True
        Me._Testo_3.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_3.Location = New System.Drawing.Point(4, 0)
        Me._Testo_3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_3.Name = "_Testo_3"
        Me._Testo_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_3.Size = New System.Drawing.Size(58, 20)
        Me._Testo_3.TabIndex = 8
        Me._Testo_3.Tag = "TEXT3"
        Me._Testo_3.Text = "TEXT3"
        '
        'FrmCustomTools
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Info)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "FrmCustomTools"
        Me.Size = New System.Drawing.Size(736, 686)
        Me.Info.ResumeLayout(False)
        Me.Info.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MyTimer As Timer
    Friend WithEvents Info As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Public WithEvents ExecuteCommand As Button
    Public WithEvents Tools As ListBox
    Public WithEvents _Testo_3 As Label
    Friend WithEvents ListaDevice As DataGridView
    Friend WithEvents DeviceIndexColumn As DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As DataGridViewTextBoxColumn
    Friend WithEvents ELF As DataGridViewTextBoxColumn
    Friend WithEvents DeviceDescription As DataGridViewTextBoxColumn
End Class
End Namespace
