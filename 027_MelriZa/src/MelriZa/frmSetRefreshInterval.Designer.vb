Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetRefreshInterval
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TimeInput = New DevComponents.Editors.DoubleInput()
        Me.disabled = New System.Windows.Forms.RadioButton()
        Me.customspeed = New System.Windows.Forms.RadioButton()
        Me.maxspeed = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TimeInput, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(186, 138)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(156, 37)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(71, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "BUTTON_OK"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(81, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(71, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "BUTTON_CANCEL"
        Me.Cancel_Button.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.TimeInput)
        Me.GroupBox1.Controls.Add(Me.disabled)
        Me.GroupBox1.Controls.Add(Me.customspeed)
        Me.GroupBox1.Controls.Add(Me.maxspeed)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(327, 119)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'TimeInput
        '
        '
        '
        '
        Me.TimeInput.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.TimeInput.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TimeInput.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.TimeInput.Increment = 0.05R
        Me.TimeInput.Location = New System.Drawing.Point(44, 57)
        Me.TimeInput.MaxValue = 5.0R
        Me.TimeInput.MinValue = 0.05R
        Me.TimeInput.Name = "TimeInput"
        Me.TimeInput.ShowUpDown = True
        Me.TimeInput.Size = New System.Drawing.Size(278, 20)
        Me.TimeInput.TabIndex = 3
        Me.TimeInput.Value = 5.0R
        '
        'disabled
        '
        Me.disabled.AutoSize = True
        Me.disabled.Location = New System.Drawing.Point(22, 76)
        Me.disabled.Name = "disabled"
        Me.disabled.Size = New System.Drawing.Size(37, 17)
        Me.disabled.TabIndex = 2
        Me.disabled.TabStop = True
        Me.disabled.Tag = "DISABLED"
        Me.disabled.Text = "da"
        Me.disabled.UseVisualStyleBackColor = True
        '
        'customspeed
        '
        Me.customspeed.AutoSize = True
        Me.customspeed.Location = New System.Drawing.Point(22, 57)
        Me.customspeed.Name = "customspeed"
        Me.customspeed.Size = New System.Drawing.Size(14, 13)
        Me.customspeed.TabIndex = 1
        Me.customspeed.TabStop = True
        Me.customspeed.UseVisualStyleBackColor = True
        '
        'maxspeed
        '
        Me.maxspeed.AutoSize = True
        Me.maxspeed.Location = New System.Drawing.Point(22, 34)
        Me.maxspeed.Name = "maxspeed"
        Me.maxspeed.Size = New System.Drawing.Size(38, 17)
        Me.maxspeed.TabIndex = 0
        Me.maxspeed.TabStop = True
        Me.maxspeed.Tag = "MAXSPEED"
        Me.maxspeed.Text = "ms"
        Me.maxspeed.UseVisualStyleBackColor = True
        '
        'frmSetRefreshInterval
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(354, 186)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetRefreshInterval"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "-"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TimeInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents disabled As System.Windows.Forms.RadioButton
    Friend WithEvents customspeed As System.Windows.Forms.RadioButton
    Friend WithEvents maxspeed As System.Windows.Forms.RadioButton
    Friend WithEvents TimeInput As DevComponents.Editors.DoubleInput
End Class
End Namespace
