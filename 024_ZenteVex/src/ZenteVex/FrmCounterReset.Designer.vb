Imports System.ComponentModel

Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCounterReset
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
    Private components As IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.GoCommand = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.CurrValue = New System.Windows.Forms.TextBox
        Me.Panel4 = New System.Windows.Forms.Panel
        Me._Testo_2 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.TipoDiReset = New System.Windows.Forms.ComboBox
        Me._Testo_1 = New System.Windows.Forms.Label
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView
        Me._Testo_0 = New System.Windows.Forms.Label
        Me.Info = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.CurrValueTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.MainLayout.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Info.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainLayout
        '
        Me.MainLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.TableLayoutPanel2, 0, 1)
        Me.MainLayout.Controls.Add(Me.Panel6, 0, 0)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.MainLayout.Size = New System.Drawing.Size(678, 608)
        Me.MainLayout.TabIndex = 0
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel5, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(5, 431)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(668, 172)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 29.69697!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.30303!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Panel2, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel3, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel4, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(4, 98)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(660, 70)
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GoCommand)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(453, 4)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(203, 62)
        Me.Panel2.TabIndex = 2
        '
        'GoCommand
        '
        Me.GoCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GoCommand.BackColor = System.Drawing.SystemColors.Control
        Me.GoCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.GoCommand.Enabled = False
        Me.GoCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GoCommand.Location = New System.Drawing.Point(4, 15)
        Me.GoCommand.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GoCommand.Name = "GoCommand"
        Me.GoCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GoCommand.Size = New System.Drawing.Size(194, 42)
        Me.GoCommand.TabIndex = 0
        Me.GoCommand.Tag = "CMD1"
        Me.GoCommand.Text = "CMD1"
        Me.GoCommand.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CurrValue)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(137, 4)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(308, 62)
        Me.Panel3.TabIndex = 1
        '
        'CurrValue
        '
        Me.CurrValue.AcceptsReturn = True
        Me.CurrValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrValue.BackColor = System.Drawing.SystemColors.Window
        Me.CurrValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CurrValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CurrValue.Location = New System.Drawing.Point(0, 17)
        Me.CurrValue.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CurrValue.MaxLength = 0
        Me.CurrValue.Name = "CurrValue"
        Me.CurrValue.ReadOnly = True
        Me.CurrValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrValue.Size = New System.Drawing.Size(304, 26)
        Me.CurrValue.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me._Testo_2)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(4, 4)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(125, 62)
        Me.Panel4.TabIndex = 0
        '
        '_Testo_2
        '
        Me._Testo_2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._Testo_2.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_2.Location = New System.Drawing.Point(4, 25)
        Me._Testo_2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_2.Name = "_Testo_2"
        Me._Testo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_2.Size = New System.Drawing.Size(118, 24)
        Me._Testo_2.TabIndex = 0
        Me._Testo_2.Tag = "TXT2"
        Me._Testo_2.Text = "curr"
        Me._Testo_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TipoDiReset)
        Me.Panel5.Controls.Add(Me._Testo_1)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(4, 4)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(660, 86)
        Me.Panel5.TabIndex = 0
        '
        'TipoDiReset
        '
        Me.TipoDiReset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TipoDiReset.BackColor = System.Drawing.SystemColors.Window
        Me.TipoDiReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.TipoDiReset.Enabled = False
        Me.TipoDiReset.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TipoDiReset.Location = New System.Drawing.Point(9, 42)
        Me.TipoDiReset.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TipoDiReset.Name = "TipoDiReset"
        Me.TipoDiReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TipoDiReset.Size = New System.Drawing.Size(640, 28)
        Me.TipoDiReset.TabIndex = 1
        '
        '_Testo_1
        '
        Me._Testo_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._Testo_1.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_1.Location = New System.Drawing.Point(4, 0)
        Me._Testo_1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_1.Name = "_Testo_1"
        Me._Testo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_1.Size = New System.Drawing.Size(649, 24)
        Me._Testo_1.TabIndex = 0
        Me._Testo_1.Tag = "TXT1"
        Me._Testo_1.Text = "TXT1"
        Me._Testo_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ListaDevice)
        Me.Panel6.Controls.Add(Me._Testo_0)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(5, 5)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(668, 417)
        Me.Panel6.TabIndex = 0
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle9
        Me.ListaDevice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle11
        Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDevice.ImageList = Nothing
        Me.ListaDevice.Location = New System.Drawing.Point(0, 32)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ListaDevice.MultiSelect = False
        Me.ListaDevice.Name = "ListaDevice"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.RowHeadersWidth = 62
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(668, 383)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 1
        '
        '_Testo_0
        '
        Me._Testo_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._Testo_0.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_0.Location = New System.Drawing.Point(3, 0)
        Me._Testo_0.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_0.Name = "_Testo_0"
        Me._Testo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_0.Size = New System.Drawing.Size(665, 27)
        Me._Testo_0.TabIndex = 0
        Me._Testo_0.Tag = "TXT0"
        Me._Testo_0.Text = "TXT0"
        Me._Testo_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Info
        '
        Me.Info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.Info.Location = New System.Drawing.Point(0, 608)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.Info.ShowItemToolTips = True
        Me.Info.Size = New System.Drawing.Size(678, 22)
        Me.Info.SizingGrip = False
        Me.Info.TabIndex = 1
        Me.Info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
        '
        'CurrValueTimer
        '
        Me.CurrValueTimer.Enabled = True
        Me.CurrValueTimer.Interval = 250
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 2500
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.MainLayout)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(678, 608)
        Me.MainPanel.TabIndex = 11
        '
        'FrmCounterReset
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.Info)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "FrmCounterReset"
        Me.Size = New System.Drawing.Size(678, 630)
        Me.MainLayout.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Info.ResumeLayout(False)
        Me.Info.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents GoCommand As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Public WithEvents CurrValue As System.Windows.Forms.TextBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Public WithEvents _Testo_2 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Public WithEvents TipoDiReset As System.Windows.Forms.ComboBox
    Public WithEvents _Testo_1 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Public WithEvents _Testo_0 As System.Windows.Forms.Label
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents CurrValueTimer As System.Windows.Forms.Timer
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents MainPanel As System.Windows.Forms.Panel

End Class
End Namespace
