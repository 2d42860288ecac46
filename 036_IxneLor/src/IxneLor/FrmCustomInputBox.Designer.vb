Namespace IxneLor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCustomInputBox
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		frmCustomInputBox_var = New FrmCustomInputBox_var_type
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents TestoMultiline As System.Windows.Forms.TextBox
	Public WithEvents _comandi_1 As System.Windows.Forms.Button
	Public WithEvents _comandi_0 As System.Windows.Forms.Button
	Public WithEvents Testo As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCustomInputBox))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.TestoMultiline = New System.Windows.Forms.TextBox
		Me._comandi_1 = New System.Windows.Forms.Button
		Me._comandi_0 = New System.Windows.Forms.Button
		Me.Testo = New System.Windows.Forms.TextBox
		Me.PromptLayout = New System.Windows.Forms.TableLayoutPanel
		Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
		Me.CommandLayout = New System.Windows.Forms.TableLayoutPanel
		Me.TextSplitter = New System.Windows.Forms.SplitContainer
		Me.bitEditGrid = New DevComponents.DotNetBar.SuperGrid.SuperGridControl
		Me.Description = New DevComponents.DotNetBar.SuperGrid.GridColumn
		Me.Bit = New DevComponents.DotNetBar.SuperGrid.GridColumn
		Me.Value = New DevComponents.DotNetBar.SuperGrid.GridColumn
		Me.myStatusStrip = New System.Windows.Forms.StatusStrip
		Me.MainLayout.SuspendLayout()
		Me.CommandLayout.SuspendLayout()
		CType(Me.TextSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TextSplitter.Panel1.SuspendLayout()
		Me.TextSplitter.Panel2.SuspendLayout()
		Me.TextSplitter.SuspendLayout()
		Me.SuspendLayout()
		'
		'TestoMultiline
		'
		Me.TestoMultiline.AcceptsReturn = True
		Me.TestoMultiline.BackColor = System.Drawing.Color.White
		Me.TestoMultiline.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TestoMultiline.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TestoMultiline.ForeColor = System.Drawing.Color.Black
		Me.TestoMultiline.Location = New System.Drawing.Point(0, 0)
		Me.TestoMultiline.MaxLength = 0
		Me.TestoMultiline.Multiline = True
		Me.TestoMultiline.Name = "TestoMultiline"
		Me.TestoMultiline.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TestoMultiline.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TestoMultiline.Size = New System.Drawing.Size(96, 100)
		Me.TestoMultiline.TabIndex = 0
		'
		'_comandi_1
		'
		Me._comandi_1.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
		Me._comandi_1.BackColor = System.Drawing.Color.White
		Me._comandi_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._comandi_1.ForeColor = System.Drawing.Color.Black
		Me._comandi_1.Location = New System.Drawing.Point(551, 7)
		Me._comandi_1.Name = "_comandi_1"
		Me._comandi_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._comandi_1.Size = New System.Drawing.Size(94, 26)
		Me._comandi_1.TabIndex = 1
		Me._comandi_1.Tag = "CMD1"
		Me._comandi_1.Text = "Cancel"
		Me._comandi_1.UseVisualStyleBackColor = False
		'
		'_comandi_0
		'
		Me._comandi_0.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
		Me._comandi_0.BackColor = System.Drawing.Color.White
		Me._comandi_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._comandi_0.ForeColor = System.Drawing.Color.Black
		Me._comandi_0.Location = New System.Drawing.Point(451, 7)
		Me._comandi_0.Name = "_comandi_0"
		Me._comandi_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._comandi_0.Size = New System.Drawing.Size(94, 26)
		Me._comandi_0.TabIndex = 0
		Me._comandi_0.Tag = "CMD0"
		Me._comandi_0.Text = "Ok"
		Me._comandi_0.UseVisualStyleBackColor = False
		'
		'Testo
		'
		Me.Testo.AcceptsReturn = True
		Me.Testo.BackColor = System.Drawing.Color.White
		Me.Testo.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Testo.Dock = System.Windows.Forms.DockStyle.Top
		Me.Testo.ForeColor = System.Drawing.Color.Black
		Me.Testo.Location = New System.Drawing.Point(0, 0)
		Me.Testo.MaxLength = 0
		Me.Testo.Name = "Testo"
		Me.Testo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Testo.Size = New System.Drawing.Size(668, 20)
		Me.Testo.TabIndex = 0
		'
		'PromptLayout
		'
		Me.PromptLayout.BackColor = System.Drawing.Color.Transparent
		Me.PromptLayout.ColumnCount = 1
		Me.PromptLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 578.0!))
		Me.PromptLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PromptLayout.ForeColor = System.Drawing.Color.Black
		Me.PromptLayout.Location = New System.Drawing.Point(3, 3)
		Me.PromptLayout.Name = "PromptLayout"
		Me.PromptLayout.RowCount = 1
		Me.PromptLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.PromptLayout.Size = New System.Drawing.Size(668, 234)
		Me.PromptLayout.TabIndex = 0
		'
		'MainLayout
		'
		Me.MainLayout.BackColor = System.Drawing.Color.Transparent
		Me.MainLayout.ColumnCount = 1
		Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainLayout.Controls.Add(Me.CommandLayout, 0, 3)
		Me.MainLayout.Controls.Add(Me.PromptLayout, 0, 0)
		Me.MainLayout.Controls.Add(Me.TextSplitter, 0, 1)
		Me.MainLayout.Controls.Add(Me.bitEditGrid, 0, 2)
		Me.MainLayout.Controls.Add(Me.myStatusStrip, 0, 4)
		Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainLayout.ForeColor = System.Drawing.Color.Black
		Me.MainLayout.Location = New System.Drawing.Point(0, 0)
		Me.MainLayout.Margin = New System.Windows.Forms.Padding(0)
		Me.MainLayout.Name = "MainLayout"
		Me.MainLayout.RowCount = 5
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.MainLayout.Size = New System.Drawing.Size(674, 390)
		Me.MainLayout.TabIndex = 0
		'
		'CommandLayout
		'
		Me.CommandLayout.BackColor = System.Drawing.Color.Transparent
		Me.CommandLayout.ColumnCount = 4
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.CommandLayout.Controls.Add(Me._comandi_1, 2, 1)
		Me.CommandLayout.Controls.Add(Me._comandi_0, 1, 1)
		Me.CommandLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CommandLayout.ForeColor = System.Drawing.Color.Black
		Me.CommandLayout.Location = New System.Drawing.Point(3, 327)
		Me.CommandLayout.Name = "CommandLayout"
		Me.CommandLayout.RowCount = 3
		Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
		Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.CommandLayout.Size = New System.Drawing.Size(668, 40)
		Me.CommandLayout.TabIndex = 3
		'
		'TextSplitter
		'
		Me.TextSplitter.BackColor = System.Drawing.Color.White
		Me.TextSplitter.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TextSplitter.ForeColor = System.Drawing.Color.Black
		Me.TextSplitter.Location = New System.Drawing.Point(3, 243)
		Me.TextSplitter.Name = "TextSplitter"
		'
		'TextSplitter.Panel1
		'
		Me.TextSplitter.Panel1.BackColor = System.Drawing.Color.Transparent
		Me.TextSplitter.Panel1.Controls.Add(Me.Testo)
		Me.TextSplitter.Panel1.ForeColor = System.Drawing.Color.Black
		'
		'TextSplitter.Panel2
		'
		Me.TextSplitter.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
		Me.TextSplitter.Panel2.Controls.Add(Me.TestoMultiline)
		Me.TextSplitter.Panel2.ForeColor = System.Drawing.Color.Black
		Me.TextSplitter.Panel2Collapsed = True
		Me.TextSplitter.Size = New System.Drawing.Size(668, 34)
		Me.TextSplitter.SplitterDistance = 155
		Me.TextSplitter.TabIndex = 1
		'
		'bitEditGrid
		'
		Me.bitEditGrid.Dock = System.Windows.Forms.DockStyle.Fill
		Me.bitEditGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
		'
		'
		'
		Me.bitEditGrid.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.bitEditGrid.Location = New System.Drawing.Point(3, 283)
		Me.bitEditGrid.Name = "bitEditGrid"
		'
		'
		'
		Me.bitEditGrid.PrimaryGrid.AllowNullCellMerge = False
		Me.bitEditGrid.PrimaryGrid.AutoHideDeletedRows = False
		Me.bitEditGrid.PrimaryGrid.Columns.Add(Me.Description)
		Me.bitEditGrid.PrimaryGrid.Columns.Add(Me.Bit)
		Me.bitEditGrid.PrimaryGrid.Columns.Add(Me.Value)
		Me.bitEditGrid.PrimaryGrid.ShowRowHeaders = False
		Me.bitEditGrid.Size = New System.Drawing.Size(668, 38)
		Me.bitEditGrid.TabIndex = 2
		Me.bitEditGrid.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.CurrentElement
		Me.bitEditGrid.Visible = False
		'
		'Description
		'
		Me.Description.AllowEdit = False
		Me.Description.AllowSelection = False
		Me.Description.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
		Me.Description.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
		Me.Description.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridLabelXEditControl)
		Me.Description.HeaderText = "Description"
		Me.Description.Name = "Description"
		'
		'Bit
		'
		Me.Bit.AllowEdit = False
		Me.Bit.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.ColumnHeader
		Me.Bit.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridLabelXEditControl)
		Me.Bit.HeaderText = "Bit"
		Me.Bit.Name = "Bit"
		'
		'Value
		'
		Me.Value.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.ColumnHeader
		Me.Value.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
		Me.Value.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridNumericUpDownEditControl)
		Me.Value.HeaderText = "Value"
		Me.Value.Name = "Value"
		Me.Value.RenderType = GetType(DevComponents.DotNetBar.SuperGrid.GridNumericUpDownEditControl)
		'
		'myStatusStrip
		'
		Me.myStatusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
		Me.myStatusStrip.Location = New System.Drawing.Point(0, 370)
		Me.myStatusStrip.Name = "myStatusStrip"
		Me.myStatusStrip.Size = New System.Drawing.Size(674, 20)
		Me.myStatusStrip.TabIndex = 4
		Me.myStatusStrip.Text = "StatusStrip1"
		'
		'FrmCustomInputBox
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.AutoSize = False
		Me.BackColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(674, 390)
		Me.ControlBox = False
		Me.Controls.Add(Me.MainLayout)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmCustomInputBox"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Input Box"
		Me.TopMost = True
		Me.MainLayout.ResumeLayout(False)
		Me.MainLayout.PerformLayout()
		Me.CommandLayout.ResumeLayout(False)
		Me.TextSplitter.Panel1.ResumeLayout(False)
		Me.TextSplitter.Panel1.PerformLayout()
		Me.TextSplitter.Panel2.ResumeLayout(False)
		Me.TextSplitter.Panel2.PerformLayout()
		CType(Me.TextSplitter, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TextSplitter.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents PromptLayout As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents TextSplitter As System.Windows.Forms.SplitContainer
	Friend WithEvents CommandLayout As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents bitEditGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl
	Friend WithEvents Description As DevComponents.DotNetBar.SuperGrid.GridColumn
	Friend WithEvents Bit As DevComponents.DotNetBar.SuperGrid.GridColumn
	Friend WithEvents Value As DevComponents.DotNetBar.SuperGrid.GridColumn
	Friend WithEvents myStatusStrip As System.Windows.Forms.StatusStrip
#End Region 
End Class
End Namespace
