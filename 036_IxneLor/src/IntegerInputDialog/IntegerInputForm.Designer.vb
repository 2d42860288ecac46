Namespace IntegerInputDialog

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class IntegerInputForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public HelpToolTip As System.Windows.Forms.ToolTip
    Public WithEvents ButtonCancel As System.Windows.Forms.Button
    Public WithEvents ButtonOk As System.Windows.Forms.Button
    Public WithEvents Prompt As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IntegerInputForm))
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.Prompt = New System.Windows.Forms.Label()
        Me.IntegerInput1 = New DevComponents.Editors.IntegerInput()
        CType(Me.IntegerInput1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonCancel.Location = New System.Drawing.Point(256, 40)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonCancel.Size = New System.Drawing.Size(89, 25)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Tag = "CMD1"
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'ButtonOk
        '
        Me.ButtonOk.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonOk.Location = New System.Drawing.Point(256, 8)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonOk.Size = New System.Drawing.Size(89, 25)
        Me.ButtonOk.TabIndex = 2
        Me.ButtonOk.Tag = "CMD0"
        Me.ButtonOk.Text = "Ok"
        Me.ButtonOk.UseVisualStyleBackColor = False
        '
        'Prompt
        '
        Me.Prompt.BackColor = System.Drawing.SystemColors.Control
        Me.Prompt.Cursor = System.Windows.Forms.Cursors.Default
        Me.Prompt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Prompt.Location = New System.Drawing.Point(8, 8)
        Me.Prompt.Name = "Prompt"
        Me.Prompt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Prompt.Size = New System.Drawing.Size(233, 57)
        Me.Prompt.TabIndex = 3
        Me.Prompt.Text = "PROMPT"
        '
        'IntegerInput1
        '
        '
        '
        '
        Me.IntegerInput1.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.IntegerInput1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.IntegerInput1.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.IntegerInput1.Location = New System.Drawing.Point(11, 85)
        Me.IntegerInput1.Name = "IntegerInput1"
        Me.IntegerInput1.Size = New System.Drawing.Size(334, 20)
        Me.IntegerInput1.TabIndex = 4
        '
        'integerinputform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(353, 132)
        Me.ControlBox = False
        Me.Controls.Add(Me.IntegerInput1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.Prompt)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "integerinputform"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Input Box"
        CType(Me.IntegerInput1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents IntegerInput1 As DevComponents.Editors.IntegerInput
End Class

End Namespace
