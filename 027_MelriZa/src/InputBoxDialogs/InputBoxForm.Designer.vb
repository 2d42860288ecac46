Namespace InputBoxDialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class InputBoxForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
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
	Public _toolTip As System.Windows.Forms.ToolTip
	Public WithEvents TestoMultiline As System.Windows.Forms.TextBox
    Public WithEvents _comandi_1 As System.Windows.Forms.Button
    Public WithEvents _comandi_0 As System.Windows.Forms.Button
    Public WithEvents Testo As System.Windows.Forms.TextBox
	Public WithEvents Prompt As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InputBoxForm))
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TestoMultiline = New System.Windows.Forms.TextBox()
        Me._comandi_1 = New System.Windows.Forms.Button()
        Me._comandi_0 = New System.Windows.Forms.Button()
        Me.Testo = New System.Windows.Forms.TextBox()
        Me.Prompt = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TestoMultiline
        '
        Me.TestoMultiline.AcceptsReturn = True
        Me.TestoMultiline.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestoMultiline.BackColor = System.Drawing.SystemColors.Window
        Me.TestoMultiline.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TestoMultiline.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TestoMultiline.Location = New System.Drawing.Point(9, 135)
        Me.TestoMultiline.MaxLength = 0
        Me.TestoMultiline.Multiline = True
        Me.TestoMultiline.Name = "TestoMultiline"
        Me.TestoMultiline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TestoMultiline.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TestoMultiline.Size = New System.Drawing.Size(404, 18)
        Me.TestoMultiline.TabIndex = 0
        Me.TestoMultiline.Visible = False
        '
        '_comandi_1
        '
        Me._comandi_1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._comandi_1.BackColor = System.Drawing.SystemColors.Control
        Me._comandi_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._comandi_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._comandi_1.Location = New System.Drawing.Point(419, 39)
        Me._comandi_1.Name = "_comandi_1"
        Me._comandi_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._comandi_1.Size = New System.Drawing.Size(95, 28)
        Me._comandi_1.TabIndex = 2
        Me._comandi_1.Tag = "CMD1"
        Me._comandi_1.Text = "CANC"
        Me._comandi_1.UseVisualStyleBackColor = False
        '
        '_comandi_0
        '
        Me._comandi_0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._comandi_0.BackColor = System.Drawing.SystemColors.Control
        Me._comandi_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._comandi_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._comandi_0.Location = New System.Drawing.Point(419, 8)
        Me._comandi_0.Name = "_comandi_0"
        Me._comandi_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._comandi_0.Size = New System.Drawing.Size(95, 28)
        Me._comandi_0.TabIndex = 1
        Me._comandi_0.Tag = "CMD0"
        Me._comandi_0.Text = "OK"
        Me._comandi_0.UseVisualStyleBackColor = False
        '
        'Testo
        '
        Me.Testo.AcceptsReturn = True
        Me.Testo.BackColor = System.Drawing.SystemColors.Window
        Me.Testo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Testo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Testo.Location = New System.Drawing.Point(9, 134)
        Me.Testo.MaxLength = 0
        Me.Testo.Name = "Testo"
        Me.Testo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Testo.Size = New System.Drawing.Size(404, 20)
        Me.Testo.TabIndex = 0
        '
        'Prompt
        '
        Me.Prompt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Prompt.BackColor = System.Drawing.SystemColors.Control
        Me.Prompt.Cursor = System.Windows.Forms.Cursors.Default
        Me.Prompt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Prompt.Location = New System.Drawing.Point(9, 8)
        Me.Prompt.Name = "Prompt"
        Me.Prompt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Prompt.Size = New System.Drawing.Size(404, 123)
        Me.Prompt.TabIndex = 3
        Me.Prompt.Text = "PROMPT"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'frmCustomInputBox
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(527, 166)
        Me.ControlBox = False
        Me.Controls.Add(Me.TestoMultiline)
        Me.Controls.Add(Me._comandi_1)
        Me.Controls.Add(Me._comandi_0)
        Me.Controls.Add(Me.Testo)
        Me.Controls.Add(Me.Prompt)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustomInputBox"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Input Box"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
#End Region
End Class
End Namespace
