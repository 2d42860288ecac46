Namespace DalmeTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmExport))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Export_BP1 = New System.Windows.Forms.CheckBox()
        Me.Export_BP2 = New System.Windows.Forms.CheckBox()
        Me.Export_Values = New System.Windows.Forms.CheckBox()
        Me.TargetFrame = New System.Windows.Forms.GroupBox()
        Me.Target_Option_Clipboard = New System.Windows.Forms.RadioButton()
        Me.Target_Option_Calibration = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TargetFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(384, 256)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(156, 38)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(71, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "OK"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(81, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(71, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "CANCEL"
        Me.Cancel_Button.Text = "Cancel"
        '
        'Export_BP1
        '
        Me.Export_BP1.AutoSize = True
        Me.Export_BP1.Location = New System.Drawing.Point(13, 25)
        Me.Export_BP1.Name = "Export_BP1"
        Me.Export_BP1.Size = New System.Drawing.Size(81, 17)
        Me.Export_BP1.TabIndex = 1
        Me.Export_BP1.Tag = "EXPORTBP1"
        Me.Export_BP1.Text = "CheckBox1"
        Me.Export_BP1.UseVisualStyleBackColor = True
        '
        'Export_BP2
        '
        Me.Export_BP2.AutoSize = True
        Me.Export_BP2.Location = New System.Drawing.Point(13, 60)
        Me.Export_BP2.Name = "Export_BP2"
        Me.Export_BP2.Size = New System.Drawing.Size(81, 17)
        Me.Export_BP2.TabIndex = 2
        Me.Export_BP2.Tag = "EXPORTBP2"
        Me.Export_BP2.Text = "CheckBox2"
        Me.Export_BP2.UseVisualStyleBackColor = True
        '
        'Export_Values
        '
        Me.Export_Values.AutoSize = True
        Me.Export_Values.Location = New System.Drawing.Point(12, 95)
        Me.Export_Values.Name = "Export_Values"
        Me.Export_Values.Size = New System.Drawing.Size(81, 17)
        Me.Export_Values.TabIndex = 3
        Me.Export_Values.Tag = "EXPORTVALUES"
        Me.Export_Values.Text = "CheckBox3"
        Me.Export_Values.UseVisualStyleBackColor = True
        '
        'TargetFrame
        '
        Me.TargetFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TargetFrame.Controls.Add(Me.Target_Option_Clipboard)
        Me.TargetFrame.Controls.Add(Me.Target_Option_Calibration)
        Me.TargetFrame.Location = New System.Drawing.Point(9, 131)
        Me.TargetFrame.Name = "TargetFrame"
        Me.TargetFrame.Size = New System.Drawing.Size(532, 109)
        Me.TargetFrame.TabIndex = 4
        Me.TargetFrame.TabStop = False
        Me.TargetFrame.Tag = "TARGETFRAME"
        Me.TargetFrame.Text = "destinazione"
        '
        'Target_Option_Clipboard
        '
        Me.Target_Option_Clipboard.AutoSize = True
        Me.Target_Option_Clipboard.Location = New System.Drawing.Point(12, 64)
        Me.Target_Option_Clipboard.Name = "Target_Option_Clipboard"
        Me.Target_Option_Clipboard.Size = New System.Drawing.Size(68, 17)
        Me.Target_Option_Clipboard.TabIndex = 1
        Me.Target_Option_Clipboard.Tag = "TARGET_CLIPBOARD"
        Me.Target_Option_Clipboard.Text = "clipboard"
        Me.Target_Option_Clipboard.UseVisualStyleBackColor = True
        AddHandler Me.Target_Option_Clipboard.CheckedChanged, AddressOf Me.Target_Option_Clipboard_CheckedChanged_1
        '
        'Target_Option_Calibration
        '
        Me.Target_Option_Calibration.AutoSize = True
        Me.Target_Option_Calibration.Checked = True
        Me.Target_Option_Calibration.Location = New System.Drawing.Point(12, 31)
        Me.Target_Option_Calibration.Name = "Target_Option_Calibration"
        Me.Target_Option_Calibration.Size = New System.Drawing.Size(105, 17)
        Me.Target_Option_Calibration.TabIndex = 0
        Me.Target_Option_Calibration.TabStop = True
        Me.Target_Option_Calibration.Tag = "TARGET_CALIBRATION"
        Me.Target_Option_Calibration.Text = "comp. calibration"
        Me.Target_Option_Calibration.UseVisualStyleBackColor = True
        '
        'FrmExport
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(553, 306)
        Me.Controls.Add(Me.TargetFrame)
        Me.Controls.Add(Me.Export_Values)
        Me.Controls.Add(Me.Export_BP2)
        Me.Controls.Add(Me.Export_BP1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "export"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TargetFrame.ResumeLayout(False)
        Me.TargetFrame.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Export_BP1 As System.Windows.Forms.CheckBox
    Friend WithEvents Export_BP2 As System.Windows.Forms.CheckBox
    Friend WithEvents Export_Values As System.Windows.Forms.CheckBox
    Friend WithEvents TargetFrame As System.Windows.Forms.GroupBox
    Friend WithEvents Target_Option_Clipboard As System.Windows.Forms.RadioButton
    Friend WithEvents Target_Option_Calibration As System.Windows.Forms.RadioButton

End Class
End Namespace
