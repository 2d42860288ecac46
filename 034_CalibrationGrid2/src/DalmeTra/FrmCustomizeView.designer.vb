Namespace DalmeTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCustomizeView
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCustomizeView))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ColumnsResize = New System.Windows.Forms.GroupBox()
        Me.GrowAndShrinkTree = New System.Windows.Forms.CheckBox()
        Me.ColumnSizeBestFitMode_Option = New System.Windows.Forms.RadioButton()
        Me.ColumnSizeFillMode_Option = New System.Windows.Forms.RadioButton()
        Me.ColumnsVisibility = New System.Windows.Forms.GroupBox()
        Me.DisplayID_And_Description_Option = New System.Windows.Forms.RadioButton()
        Me.Description_Option = New System.Windows.Forms.RadioButton()
        Me.DisplayID_Option = New System.Windows.Forms.RadioButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ColumnsResize.SuspendLayout()
        Me.ColumnsVisibility.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(600, 297)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(225, 46)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(106, 40)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "OK_Button"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cancel_Button.Location = New System.Drawing.Point(115, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(107, 40)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "Cancel_Button"
        Me.Cancel_Button.Text = "Cancel"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.ColumnsResize)
        Me.Panel1.Controls.Add(Me.ColumnsVisibility)
        Me.Panel1.Location = New System.Drawing.Point(13, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(816, 282)
        Me.Panel1.TabIndex = 1
        '
        'ColumnsResize
        '
        Me.ColumnsResize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColumnsResize.Controls.Add(Me.GrowAndShrinkTree)
        Me.ColumnsResize.Controls.Add(Me.ColumnSizeBestFitMode_Option)
        Me.ColumnsResize.Controls.Add(Me.ColumnSizeFillMode_Option)
        Me.ColumnsResize.Location = New System.Drawing.Point(4, 139)
        Me.ColumnsResize.Name = "ColumnsResize"
        Me.ColumnsResize.Size = New System.Drawing.Size(805, 120)
        Me.ColumnsResize.TabIndex = 1
        Me.ColumnsResize.TabStop = False
        Me.ColumnsResize.Tag = "ColumnsResize"
        Me.ColumnsResize.Text = "ColumnsResize"
        '
        'GrowAndShrinkTree
        '
        Me.GrowAndShrinkTree.AutoSize = True
        Me.GrowAndShrinkTree.Enabled = False
        Me.GrowAndShrinkTree.Location = New System.Drawing.Point(36, 85)
        Me.GrowAndShrinkTree.Name = "GrowAndShrinkTree"
        Me.GrowAndShrinkTree.Size = New System.Drawing.Size(185, 24)
        Me.GrowAndShrinkTree.TabIndex = 2
        Me.GrowAndShrinkTree.Tag = "GrowAndShrinkTree"
        Me.GrowAndShrinkTree.Text = "GrowAndShrinkTree"
        Me.GrowAndShrinkTree.UseVisualStyleBackColor = True
        '
        'ColumnSizeBestFitMode_Option
        '
        Me.ColumnSizeBestFitMode_Option.AutoSize = True
        Me.ColumnSizeBestFitMode_Option.Location = New System.Drawing.Point(6, 55)
        Me.ColumnSizeBestFitMode_Option.Name = "ColumnSizeBestFitMode_Option"
        Me.ColumnSizeBestFitMode_Option.Size = New System.Drawing.Size(277, 24)
        Me.ColumnSizeBestFitMode_Option.TabIndex = 1
        Me.ColumnSizeBestFitMode_Option.TabStop = True
        Me.ColumnSizeBestFitMode_Option.Tag = "ColumnSizeBestFitMode_Option"
        Me.ColumnSizeBestFitMode_Option.Text = "ColumnSizeBestFitMode_Option"
        Me.ColumnSizeBestFitMode_Option.UseVisualStyleBackColor = True
        '
        'ColumnSizeFillMode_Option
        '
        Me.ColumnSizeFillMode_Option.AutoSize = True
        Me.ColumnSizeFillMode_Option.Location = New System.Drawing.Point(6, 25)
        Me.ColumnSizeFillMode_Option.Name = "ColumnSizeFillMode_Option"
        Me.ColumnSizeFillMode_Option.Size = New System.Drawing.Size(245, 24)
        Me.ColumnSizeFillMode_Option.TabIndex = 0
        Me.ColumnSizeFillMode_Option.TabStop = True
        Me.ColumnSizeFillMode_Option.Tag = "ColumnSizeFillMode_Option"
        Me.ColumnSizeFillMode_Option.Text = "ColumnSizeFillMode_Option"
        Me.ColumnSizeFillMode_Option.UseVisualStyleBackColor = True
        '
        'ColumnsVisibility
        '
        Me.ColumnsVisibility.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColumnsVisibility.Controls.Add(Me.DisplayID_And_Description_Option)
        Me.ColumnsVisibility.Controls.Add(Me.Description_Option)
        Me.ColumnsVisibility.Controls.Add(Me.DisplayID_Option)
        Me.ColumnsVisibility.Location = New System.Drawing.Point(4, 6)
        Me.ColumnsVisibility.Name = "ColumnsVisibility"
        Me.ColumnsVisibility.Size = New System.Drawing.Size(805, 127)
        Me.ColumnsVisibility.TabIndex = 0
        Me.ColumnsVisibility.TabStop = False
        Me.ColumnsVisibility.Tag = "ColumnsVisibility"
        Me.ColumnsVisibility.Text = "ColumnsVisibility"
        '
        'DisplayID_And_Description_Option
        '
        Me.DisplayID_And_Description_Option.AutoSize = True
        Me.DisplayID_And_Description_Option.Location = New System.Drawing.Point(6, 85)
        Me.DisplayID_And_Description_Option.Name = "DisplayID_And_Description_Option"
        Me.DisplayID_And_Description_Option.Size = New System.Drawing.Size(298, 24)
        Me.DisplayID_And_Description_Option.TabIndex = 2
        Me.DisplayID_And_Description_Option.TabStop = True
        Me.DisplayID_And_Description_Option.Tag = "DisplayID_And_Description_Option"
        Me.DisplayID_And_Description_Option.Text = "DisplayID_And_Description_Option"
        Me.DisplayID_And_Description_Option.UseVisualStyleBackColor = True
        '
        'Description_Option
        '
        Me.Description_Option.AutoSize = True
        Me.Description_Option.Location = New System.Drawing.Point(6, 55)
        Me.Description_Option.Name = "Description_Option"
        Me.Description_Option.Size = New System.Drawing.Size(178, 24)
        Me.Description_Option.TabIndex = 1
        Me.Description_Option.TabStop = True
        Me.Description_Option.Tag = "Description_Option"
        Me.Description_Option.Text = "Description_Option"
        Me.Description_Option.UseVisualStyleBackColor = True
        '
        'DisplayID_Option
        '
        Me.DisplayID_Option.AutoSize = True
        Me.DisplayID_Option.Location = New System.Drawing.Point(6, 25)
        Me.DisplayID_Option.Name = "DisplayID_Option"
        Me.DisplayID_Option.Size = New System.Drawing.Size(165, 24)
        Me.DisplayID_Option.TabIndex = 0
        Me.DisplayID_Option.TabStop = True
        Me.DisplayID_Option.Tag = "DisplayID_Option"
        Me.DisplayID_Option.Text = "DisplayID_Option"
        Me.DisplayID_Option.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'FrmCustomizeView
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(842, 355)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCustomizeView"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmCustomizeView"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ColumnsResize.ResumeLayout(False)
        Me.ColumnsResize.PerformLayout()
        Me.ColumnsVisibility.ResumeLayout(False)
        Me.ColumnsVisibility.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ColumnsVisibility As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnsResize As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnSizeBestFitMode_Option As System.Windows.Forms.RadioButton
    Friend WithEvents ColumnSizeFillMode_Option As System.Windows.Forms.RadioButton
    Friend WithEvents DisplayID_And_Description_Option As System.Windows.Forms.RadioButton
    Friend WithEvents Description_Option As System.Windows.Forms.RadioButton
    Friend WithEvents DisplayID_Option As System.Windows.Forms.RadioButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GrowAndShrinkTree As System.Windows.Forms.CheckBox
End Class
End Namespace
