Namespace InputBox
Partial Class InputBoxForm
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
	Public Hints As System.Windows.Forms.ToolTip
    Public WithEvents TestoMultiline As System.Windows.Forms.TextBox
    Public WithEvents ButtonCancel As System.Windows.Forms.Button
    Public WithEvents ButtonOk As System.Windows.Forms.Button
    Public WithEvents Testo As System.Windows.Forms.TextBox
    Public WithEvents Prompt As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InputBoxForm))
        Hints = New System.Windows.Forms.ToolTip(components)
        TestoMultiline = New System.Windows.Forms.TextBox()
        ButtonCancel = New System.Windows.Forms.Button()
        ButtonOk = New System.Windows.Forms.Button()
        Testo = New System.Windows.Forms.TextBox()
        Prompt = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TestoMultiline
        '
        TestoMultiline.AcceptsReturn = True
        TestoMultiline.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        TestoMultiline.BackColor = System.Drawing.SystemColors.Window
        TestoMultiline.Cursor = System.Windows.Forms.Cursors.IBeam
        TestoMultiline.ForeColor = System.Drawing.SystemColors.WindowText
        TestoMultiline.Location = New System.Drawing.Point(8, 86)
        TestoMultiline.MaxLength = 0
        TestoMultiline.Multiline = True
        TestoMultiline.Name = "TestoMultiline"
        TestoMultiline.RightToLeft = System.Windows.Forms.RightToLeft.No
        TestoMultiline.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        TestoMultiline.Size = New System.Drawing.Size(337, 19)
        TestoMultiline.TabIndex = 1
        TestoMultiline.Visible = False
        '
        'ButtonCancel
        '
        ButtonCancel.BackColor = System.Drawing.SystemColors.Control
        ButtonCancel.Cursor = System.Windows.Forms.Cursors.Default
        ButtonCancel.ForeColor = System.Drawing.SystemColors.ControlText
        ButtonCancel.Location = New System.Drawing.Point(256, 40)
        ButtonCancel.Name = "ButtonCancel"
        ButtonCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        ButtonCancel.Size = New System.Drawing.Size(89, 25)
        ButtonCancel.TabIndex = 3
        ButtonCancel.Tag = "CMD1"
        ButtonCancel.Text = "Cancel"
        ButtonCancel.UseVisualStyleBackColor = False
        '
        'ButtonOk
        '
        ButtonOk.BackColor = System.Drawing.SystemColors.Control
        ButtonOk.Cursor = System.Windows.Forms.Cursors.Default
        ButtonOk.ForeColor = System.Drawing.SystemColors.ControlText
        ButtonOk.Location = New System.Drawing.Point(256, 8)
        ButtonOk.Name = "ButtonOk"
        ButtonOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        ButtonOk.Size = New System.Drawing.Size(89, 25)
        ButtonOk.TabIndex = 2
        ButtonOk.Tag = "CMD0"
        ButtonOk.Text = "Ok"
        ButtonOk.UseVisualStyleBackColor = False
        '
        'Testo
        '
        Testo.AcceptsReturn = True
        Testo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Testo.BackColor = System.Drawing.SystemColors.Window
        Testo.Cursor = System.Windows.Forms.Cursors.IBeam
        Testo.ForeColor = System.Drawing.SystemColors.WindowText
        Testo.Location = New System.Drawing.Point(8, 86)
        Testo.MaxLength = 0
        Testo.Name = "Testo"
        Testo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Testo.Size = New System.Drawing.Size(337, 20)
        Testo.TabIndex = 0
        '
        'Prompt
        '
        Prompt.BackColor = System.Drawing.SystemColors.Control
        Prompt.Cursor = System.Windows.Forms.Cursors.Default
        Prompt.ForeColor = System.Drawing.SystemColors.ControlText
        Prompt.Location = New System.Drawing.Point(8, 8)
        Prompt.Name = "Prompt"
        Prompt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Prompt.Size = New System.Drawing.Size(233, 57)
        Prompt.TabIndex = 3
        Prompt.Text = "PROMPT"
        '
        'custominputform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(353, 132)
        Me.ControlBox = False
        Me.Controls.Add(TestoMultiline)
        Me.Controls.Add(ButtonCancel)
        Me.Controls.Add(ButtonOk)
        Me.Controls.Add(Testo)
        Me.Controls.Add(Prompt)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "custominputform"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Input Box"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
End Namespace
