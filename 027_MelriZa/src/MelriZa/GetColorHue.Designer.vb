Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GetColorHue
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GetColorHue))
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.MYOkButton = New System.Windows.Forms.Button()
        Me.MYCancelButton = New System.Windows.Forms.Button()
        Me.hueValue = New DevComponents.Editors.IntegerInput()
        Me.Preview = New System.Windows.Forms.PictureBox()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.hueValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrackBar1
        '
        Me.TrackBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBar1.Location = New System.Drawing.Point(131, 12)
        Me.TrackBar1.Maximum = 360
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(352, 45)
        Me.TrackBar1.TabIndex = 1
        '
        'MYOkButton
        '
        Me.MYOkButton.Location = New System.Drawing.Point(12, 153)
        Me.MYOkButton.Name = "MYOkButton"
        Me.MYOkButton.Size = New System.Drawing.Size(96, 35)
        Me.MYOkButton.TabIndex = 2
        Me.MYOkButton.Text = "Ok"
        Me.MYOkButton.UseVisualStyleBackColor = True
        '
        'MYCancelButton
        '
        Me.MYCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MYCancelButton.Location = New System.Drawing.Point(387, 153)
        Me.MYCancelButton.Name = "MYCancelButton"
        Me.MYCancelButton.Size = New System.Drawing.Size(96, 35)
        Me.MYCancelButton.TabIndex = 3
        Me.MYCancelButton.Text = "Cancel"
        Me.MYCancelButton.UseVisualStyleBackColor = True
        '
        'hueValue
        '
        '
        '
        '
        Me.hueValue.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.hueValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.hueValue.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.hueValue.Location = New System.Drawing.Point(12, 12)
        Me.hueValue.MaxValue = 360
        Me.hueValue.MinValue = 0
        Me.hueValue.Name = "hueValue"
        Me.hueValue.ShowUpDown = True
        Me.hueValue.Size = New System.Drawing.Size(80, 20)
        Me.hueValue.TabIndex = 0
        '
        'Preview
        '
        Me.Preview.Location = New System.Drawing.Point(220, 63)
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(65, 61)
        Me.Preview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Preview.TabIndex = 4
        Me.Preview.TabStop = False
        '
        'GetColorHue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(495, 200)
        Me.Controls.Add(Me.Preview)
        Me.Controls.Add(Me.hueValue)
        Me.Controls.Add(Me.MYCancelButton)
        Me.Controls.Add(Me.MYOkButton)
        Me.Controls.Add(Me.TrackBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GetColorHue"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.hueValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents MYOkButton As System.Windows.Forms.Button
    Friend WithEvents MYCancelButton As System.Windows.Forms.Button
    Friend WithEvents hueValue As DevComponents.Editors.IntegerInput
    Friend WithEvents Preview As System.Windows.Forms.PictureBox
End Class
End Namespace
