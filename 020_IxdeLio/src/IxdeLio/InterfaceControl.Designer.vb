Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InterfaceControl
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
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ColorGroupBox = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupValueCol = New System.Windows.Forms.GroupBox()
        Me.valuetxt = New System.Windows.Forms.Label()
        Me.ColoreValoreFore = New System.Windows.Forms.Button()
        Me.ColoreValoreBack = New System.Windows.Forms.Button()
        Me.GroupTitleCol = New System.Windows.Forms.GroupBox()
        Me.ColoreNomeFore = New System.Windows.Forms.Button()
        Me.nametxt = New System.Windows.Forms.Label()
        Me.ColoreNomeBack = New System.Windows.Forms.Button()
        Me.dlgColor = New System.Windows.Forms.ColorDialog()
        Me.MainLayout.SuspendLayout()
        Me.ColorGroupBox.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupValueCol.SuspendLayout()
        Me.GroupTitleCol.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.ColorGroupBox, 0, 0)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 129.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Size = New System.Drawing.Size(619, 466)
        Me.MainLayout.TabIndex = 0
        '
        'ColorGroupBox
        '
        Me.ColorGroupBox.Controls.Add(Me.TableLayoutPanel1)
        Me.ColorGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.ColorGroupBox.Name = "ColorGroupBox"
        Me.ColorGroupBox.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.ColorGroupBox.Size = New System.Drawing.Size(613, 123)
        Me.ColorGroupBox.TabIndex = 0
        Me.ColorGroupBox.TabStop = False
        Me.ColorGroupBox.Tag = "COLORS"
        Me.ColorGroupBox.Text = "colore"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupValueCol, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupTitleCol, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(607, 101)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'GroupValueCol
        '
        Me.GroupValueCol.Controls.Add(Me.valuetxt)
        Me.GroupValueCol.Controls.Add(Me.ColoreValoreFore)
        Me.GroupValueCol.Controls.Add(Me.ColoreValoreBack)
        Me.GroupValueCol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupValueCol.Location = New System.Drawing.Point(306, 0)
        Me.GroupValueCol.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.GroupValueCol.Name = "GroupValueCol"
        Me.GroupValueCol.Size = New System.Drawing.Size(298, 101)
        Me.GroupValueCol.TabIndex = 5
        Me.GroupValueCol.TabStop = False
        Me.GroupValueCol.Tag = "GROUP_VALUECOLOR"
        Me.GroupValueCol.Text = "vc"
        '
        'valuetxt
        '
        Me.valuetxt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.valuetxt.BackColor = System.Drawing.Color.White
        Me.valuetxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.valuetxt.Cursor = System.Windows.Forms.Cursors.Default
        Me.valuetxt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.valuetxt.Location = New System.Drawing.Point(6, 60)
        Me.valuetxt.Name = "valuetxt"
        Me.valuetxt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.valuetxt.Size = New System.Drawing.Size(286, 30)
        Me.valuetxt.TabIndex = 5
        Me.valuetxt.Tag = "TXT101"
        Me.valuetxt.Text = "valuetxt"
        Me.valuetxt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ColoreValoreFore
        '
        Me.ColoreValoreFore.BackColor = System.Drawing.Color.Transparent
        Me.ColoreValoreFore.Cursor = System.Windows.Forms.Cursors.Default
        Me.ColoreValoreFore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ColoreValoreFore.Location = New System.Drawing.Point(6, 27)
        Me.ColoreValoreFore.Name = "ColoreValoreFore"
        Me.ColoreValoreFore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ColoreValoreFore.Size = New System.Drawing.Size(130, 30)
        Me.ColoreValoreFore.TabIndex = 6
        Me.ColoreValoreFore.Tag = "CMD18"
        Me.ColoreValoreFore.Text = "CMD18"
        Me.ColoreValoreFore.UseVisualStyleBackColor = False
        '
        'ColoreValoreBack
        '
        Me.ColoreValoreBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColoreValoreBack.BackColor = System.Drawing.Color.Transparent
        Me.ColoreValoreBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.ColoreValoreBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ColoreValoreBack.Location = New System.Drawing.Point(162, 27)
        Me.ColoreValoreBack.Name = "ColoreValoreBack"
        Me.ColoreValoreBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ColoreValoreBack.Size = New System.Drawing.Size(130, 30)
        Me.ColoreValoreBack.TabIndex = 7
        Me.ColoreValoreBack.Tag = "CMD19"
        Me.ColoreValoreBack.Text = "CMD19"
        Me.ColoreValoreBack.UseVisualStyleBackColor = False
        '
        'GroupTitleCol
        '
        Me.GroupTitleCol.Controls.Add(Me.ColoreNomeFore)
        Me.GroupTitleCol.Controls.Add(Me.nametxt)
        Me.GroupTitleCol.Controls.Add(Me.ColoreNomeBack)
        Me.GroupTitleCol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupTitleCol.Location = New System.Drawing.Point(3, 0)
        Me.GroupTitleCol.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.GroupTitleCol.Name = "GroupTitleCol"
        Me.GroupTitleCol.Size = New System.Drawing.Size(297, 101)
        Me.GroupTitleCol.TabIndex = 4
        Me.GroupTitleCol.TabStop = False
        Me.GroupTitleCol.Tag = "GROUP_TITLECOLOR"
        Me.GroupTitleCol.Text = "mc"
        '
        'ColoreNomeFore
        '
        Me.ColoreNomeFore.BackColor = System.Drawing.Color.Transparent
        Me.ColoreNomeFore.Cursor = System.Windows.Forms.Cursors.Default
        Me.ColoreNomeFore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ColoreNomeFore.Location = New System.Drawing.Point(6, 27)
        Me.ColoreNomeFore.Name = "ColoreNomeFore"
        Me.ColoreNomeFore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ColoreNomeFore.Size = New System.Drawing.Size(130, 30)
        Me.ColoreNomeFore.TabIndex = 3
        Me.ColoreNomeFore.Tag = "CMD16"
        Me.ColoreNomeFore.Text = "CMD16"
        Me.ColoreNomeFore.UseVisualStyleBackColor = False
        '
        'nametxt
        '
        Me.nametxt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nametxt.BackColor = System.Drawing.Color.White
        Me.nametxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nametxt.Cursor = System.Windows.Forms.Cursors.Default
        Me.nametxt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.nametxt.Location = New System.Drawing.Point(6, 60)
        Me.nametxt.Name = "nametxt"
        Me.nametxt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.nametxt.Size = New System.Drawing.Size(285, 30)
        Me.nametxt.TabIndex = 2
        Me.nametxt.Tag = "TXT100"
        Me.nametxt.Text = "nametxt"
        Me.nametxt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ColoreNomeBack
        '
        Me.ColoreNomeBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColoreNomeBack.BackColor = System.Drawing.Color.Transparent
        Me.ColoreNomeBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.ColoreNomeBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ColoreNomeBack.Location = New System.Drawing.Point(161, 27)
        Me.ColoreNomeBack.Name = "ColoreNomeBack"
        Me.ColoreNomeBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ColoreNomeBack.Size = New System.Drawing.Size(130, 30)
        Me.ColoreNomeBack.TabIndex = 4
        Me.ColoreNomeBack.Tag = "CMD17"
        Me.ColoreNomeBack.Text = "CMD17"
        Me.ColoreNomeBack.UseVisualStyleBackColor = False
        '
        'InterfaceControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.MainLayout)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "InterfaceControl"
        Me.Size = New System.Drawing.Size(619, 466)
        Me.MainLayout.ResumeLayout(False)
        Me.ColorGroupBox.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupValueCol.ResumeLayout(False)
        Me.GroupTitleCol.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ColorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupTitleCol As System.Windows.Forms.GroupBox
    Public WithEvents ColoreNomeFore As Button
    Public WithEvents nametxt As Label
    Public WithEvents ColoreNomeBack As Button
    Friend WithEvents GroupValueCol As System.Windows.Forms.GroupBox
    Public WithEvents valuetxt As Label
    Public WithEvents ColoreValoreFore As Button
    Public WithEvents ColoreValoreBack As Button
    Public WithEvents dlgColor As System.Windows.Forms.ColorDialog
End Class
End Namespace
