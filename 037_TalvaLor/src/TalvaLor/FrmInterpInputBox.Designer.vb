Namespace TalvaLor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInterpInputBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents TestoRC2 As System.Windows.Forms.TextBox
    Public WithEvents TestoRC1 As System.Windows.Forms.TextBox
    Public WithEvents _comandi_1 As System.Windows.Forms.Button
    Public WithEvents _comandi_0 As System.Windows.Forms.Button
    Public WithEvents _ValoreBP1RC1_1 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP2RC1_1 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP2RC2_1 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP1RC2_1 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP1RC2_0 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP2RC2_0 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP2RC1_0 As System.Windows.Forms.Label
    Public WithEvents _ValoreBP1RC1_0 As System.Windows.Forms.Label
    Public WithEvents Prompt As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInterpInputBox))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TestoRC2 = New System.Windows.Forms.TextBox()
        Me.TestoRC1 = New System.Windows.Forms.TextBox()
        Me._comandi_1 = New System.Windows.Forms.Button()
        Me._comandi_0 = New System.Windows.Forms.Button()
        Me._ValoreBP1RC1_1 = New System.Windows.Forms.Label()
        Me._ValoreBP2RC1_1 = New System.Windows.Forms.Label()
        Me._ValoreBP2RC2_1 = New System.Windows.Forms.Label()
        Me._ValoreBP1RC2_1 = New System.Windows.Forms.Label()
        Me._ValoreBP1RC2_0 = New System.Windows.Forms.Label()
        Me._ValoreBP2RC2_0 = New System.Windows.Forms.Label()
        Me._ValoreBP2RC1_0 = New System.Windows.Forms.Label()
        Me._ValoreBP1RC1_0 = New System.Windows.Forms.Label()
        Me.Prompt = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TestoRC2
        '
        Me.TestoRC2.AcceptsReturn = True
        Me.TestoRC2.BackColor = System.Drawing.Color.Yellow
        Me.TestoRC2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TestoRC2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TestoRC2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TestoRC2.Location = New System.Drawing.Point(174, 173)
        Me.TestoRC2.MaxLength = 0
        Me.TestoRC2.Name = "TestoRC2"
        Me.TestoRC2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TestoRC2.Size = New System.Drawing.Size(91, 20)
        Me.TestoRC2.TabIndex = 3
        Me.TestoRC2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TestoRC1
        '
        Me.TestoRC1.AcceptsReturn = True
        Me.TestoRC1.BackColor = System.Drawing.Color.Yellow
        Me.TestoRC1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TestoRC1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TestoRC1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TestoRC1.Location = New System.Drawing.Point(174, 105)
        Me.TestoRC1.MaxLength = 0
        Me.TestoRC1.Name = "TestoRC1"
        Me.TestoRC1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TestoRC1.Size = New System.Drawing.Size(91, 20)
        Me.TestoRC1.TabIndex = 4
        Me.TestoRC1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        '_comandi_1
        '
        Me._comandi_1.BackColor = System.Drawing.SystemColors.Control
        Me._comandi_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._comandi_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._comandi_1.Location = New System.Drawing.Point(265, 39)
        Me._comandi_1.Name = "_comandi_1"
        Me._comandi_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._comandi_1.Size = New System.Drawing.Size(95, 28)
        Me._comandi_1.TabIndex = 1
        Me._comandi_1.Tag = "CMD1"
        Me._comandi_1.Text = "CANC"
        Me._comandi_1.UseVisualStyleBackColor = False
        '
        '_comandi_0
        '
        Me._comandi_0.BackColor = System.Drawing.SystemColors.Control
        Me._comandi_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._comandi_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._comandi_0.Location = New System.Drawing.Point(265, 8)
        Me._comandi_0.Name = "_comandi_0"
        Me._comandi_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._comandi_0.Size = New System.Drawing.Size(95, 28)
        Me._comandi_0.TabIndex = 0
        Me._comandi_0.Tag = "CMD0"
        Me._comandi_0.Text = "OK"
        Me._comandi_0.UseVisualStyleBackColor = False
        '
        '_ValoreBP1RC1_1
        '
        Me._ValoreBP1RC1_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ValoreBP1RC1_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP1RC1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP1RC1_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP1RC1_1.Location = New System.Drawing.Point(102, 105)
        Me._ValoreBP1RC1_1.Name = "_ValoreBP1RC1_1"
        Me._ValoreBP1RC1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP1RC1_1.Size = New System.Drawing.Size(69, 20)
        Me._ValoreBP1RC1_1.TabIndex = 12
        Me._ValoreBP1RC1_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP2RC1_1
        '
        Me._ValoreBP2RC1_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ValoreBP2RC1_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP2RC1_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP2RC1_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP2RC1_1.Location = New System.Drawing.Point(102, 131)
        Me._ValoreBP2RC1_1.Name = "_ValoreBP2RC1_1"
        Me._ValoreBP2RC1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP2RC1_1.Size = New System.Drawing.Size(69, 20)
        Me._ValoreBP2RC1_1.TabIndex = 11
        Me._ValoreBP2RC1_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP2RC2_1
        '
        Me._ValoreBP2RC2_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ValoreBP2RC2_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP2RC2_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP2RC2_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP2RC2_1.Location = New System.Drawing.Point(102, 201)
        Me._ValoreBP2RC2_1.Name = "_ValoreBP2RC2_1"
        Me._ValoreBP2RC2_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP2RC2_1.Size = New System.Drawing.Size(69, 19)
        Me._ValoreBP2RC2_1.TabIndex = 10
        Me._ValoreBP2RC2_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP1RC2_1
        '
        Me._ValoreBP1RC2_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ValoreBP1RC2_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP1RC2_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP1RC2_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP1RC2_1.Location = New System.Drawing.Point(102, 174)
        Me._ValoreBP1RC2_1.Name = "_ValoreBP1RC2_1"
        Me._ValoreBP1RC2_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP1RC2_1.Size = New System.Drawing.Size(69, 19)
        Me._ValoreBP1RC2_1.TabIndex = 9
        Me._ValoreBP1RC2_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP1RC2_0
        '
        Me._ValoreBP1RC2_0.BackColor = System.Drawing.Color.White
        Me._ValoreBP1RC2_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP1RC2_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP1RC2_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP1RC2_0.Location = New System.Drawing.Point(12, 174)
        Me._ValoreBP1RC2_0.Name = "_ValoreBP1RC2_0"
        Me._ValoreBP1RC2_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP1RC2_0.Size = New System.Drawing.Size(86, 19)
        Me._ValoreBP1RC2_0.TabIndex = 8
        Me._ValoreBP1RC2_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP2RC2_0
        '
        Me._ValoreBP2RC2_0.BackColor = System.Drawing.Color.White
        Me._ValoreBP2RC2_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP2RC2_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP2RC2_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP2RC2_0.Location = New System.Drawing.Point(12, 201)
        Me._ValoreBP2RC2_0.Name = "_ValoreBP2RC2_0"
        Me._ValoreBP2RC2_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP2RC2_0.Size = New System.Drawing.Size(86, 19)
        Me._ValoreBP2RC2_0.TabIndex = 7
        Me._ValoreBP2RC2_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP2RC1_0
        '
        Me._ValoreBP2RC1_0.BackColor = System.Drawing.Color.White
        Me._ValoreBP2RC1_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP2RC1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP2RC1_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP2RC1_0.Location = New System.Drawing.Point(12, 131)
        Me._ValoreBP2RC1_0.Name = "_ValoreBP2RC1_0"
        Me._ValoreBP2RC1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP2RC1_0.Size = New System.Drawing.Size(86, 20)
        Me._ValoreBP2RC1_0.TabIndex = 6
        Me._ValoreBP2RC1_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_ValoreBP1RC1_0
        '
        Me._ValoreBP1RC1_0.BackColor = System.Drawing.Color.White
        Me._ValoreBP1RC1_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._ValoreBP1RC1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._ValoreBP1RC1_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._ValoreBP1RC1_0.Location = New System.Drawing.Point(12, 105)
        Me._ValoreBP1RC1_0.Name = "_ValoreBP1RC1_0"
        Me._ValoreBP1RC1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ValoreBP1RC1_0.Size = New System.Drawing.Size(86, 20)
        Me._ValoreBP1RC1_0.TabIndex = 5
        Me._ValoreBP1RC1_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Prompt
        '
        Me.Prompt.BackColor = System.Drawing.SystemColors.Control
        Me.Prompt.Cursor = System.Windows.Forms.Cursors.Default
        Me.Prompt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Prompt.Location = New System.Drawing.Point(9, 8)
        Me.Prompt.Name = "Prompt"
        Me.Prompt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Prompt.Size = New System.Drawing.Size(244, 56)
        Me.Prompt.TabIndex = 2
        Me.Prompt.Text = "PROMPT"
        Me.Prompt.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'frmInterpInputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(365, 271)
        Me.ControlBox = False
        Me.Controls.Add(Me.TestoRC2)
        Me.Controls.Add(Me.TestoRC1)
        Me.Controls.Add(Me._comandi_1)
        Me.Controls.Add(Me._comandi_0)
        Me.Controls.Add(Me._ValoreBP1RC1_1)
        Me.Controls.Add(Me._ValoreBP2RC1_1)
        Me.Controls.Add(Me._ValoreBP2RC2_1)
        Me.Controls.Add(Me._ValoreBP1RC2_1)
        Me.Controls.Add(Me._ValoreBP1RC2_0)
        Me.Controls.Add(Me._ValoreBP2RC2_0)
        Me.Controls.Add(Me._ValoreBP2RC1_0)
        Me.Controls.Add(Me._ValoreBP1RC1_0)
        Me.Controls.Add(Me.Prompt)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInterpInputBox"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Input Box"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
End Namespace
