Namespace IxneLor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmListaStringhePlain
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmListaStringhePlain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.annulla = New System.Windows.Forms.Button()
        Me.ok = New System.Windows.Forms.Button()
        Me.ListLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Ricercatostrip = New System.Windows.Forms.ToolStrip()
        Me.RicercatoIcon = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO = New System.Windows.Forms.ToolStripTextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.valori_discreti = New System.Windows.Forms.DataGridView()
        Me.ListLayout.SuspendLayout()
        Me.Ricercatostrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.valori_discreti, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'annulla
        '
        Me.annulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.annulla.BackColor = System.Drawing.SystemColors.Control
        Me.annulla.Cursor = System.Windows.Forms.Cursors.Default
        Me.annulla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.annulla.Location = New System.Drawing.Point(528, 3)
        Me.annulla.Name = "annulla"
        Me.annulla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.annulla.Size = New System.Drawing.Size(94, 28)
        Me.annulla.TabIndex = 1
        Me.annulla.Tag = "CMD1"
        Me.annulla.Text = "annulla"
        Me.annulla.UseVisualStyleBackColor = False
        '
        'ok
        '
        Me.ok.BackColor = System.Drawing.SystemColors.Control
        Me.ok.Cursor = System.Windows.Forms.Cursors.Default
        Me.ok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ok.Location = New System.Drawing.Point(3, 3)
        Me.ok.Name = "ok"
        Me.ok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ok.Size = New System.Drawing.Size(94, 28)
        Me.ok.TabIndex = 0
        Me.ok.Tag = "CMD0"
        Me.ok.Text = "ok"
        Me.ok.UseVisualStyleBackColor = False
        '
        'ListLayout
        '
        Me.ListLayout.ColumnCount = 1
        Me.ListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListLayout.Controls.Add(Me.Ricercatostrip, 0, 0)
        Me.ListLayout.Controls.Add(Me.Panel1, 0, 2)
        Me.ListLayout.Controls.Add(Me.valori_discreti, 0, 1)
        Me.ListLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListLayout.Location = New System.Drawing.Point(0, 0)
        Me.ListLayout.Name = "ListLayout"
        Me.ListLayout.RowCount = 3
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.ListLayout.Size = New System.Drawing.Size(631, 360)
        Me.ListLayout.TabIndex = 0
        '
        'Ricercatostrip
        '
        Me.Ricercatostrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Ricercatostrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Ricercatostrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RicercatoIcon, Me.RICERCATO})
        Me.Ricercatostrip.Location = New System.Drawing.Point(2, 2)
        Me.Ricercatostrip.Margin = New System.Windows.Forms.Padding(2)
        Me.Ricercatostrip.Name = "Ricercatostrip"
        Me.Ricercatostrip.Size = New System.Drawing.Size(627, 26)
        Me.Ricercatostrip.TabIndex = 0
        Me.Ricercatostrip.Text = "ToolStrip1"
        '
        'RicercatoIcon
        '
        Me.RicercatoIcon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RicercatoIcon.Image = My.Resources.Resources.find_1196_16
        Me.RicercatoIcon.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RicercatoIcon.Name = "RicercatoIcon"
        Me.RicercatoIcon.Size = New System.Drawing.Size(16, 23)
        '
        'RICERCATO
        '
        Me.RICERCATO.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO.Name = "RICERCATO"
        Me.RICERCATO.Size = New System.Drawing.Size(213, 26)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.annulla)
        Me.Panel1.Controls.Add(Me.ok)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 320)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(625, 37)
        Me.Panel1.TabIndex = 1
        '
        'valori_discreti
        '
        Me.valori_discreti.AllowUserToAddRows = False
        Me.valori_discreti.AllowUserToDeleteRows = False
        Me.valori_discreti.AllowUserToOrderColumns = True
        Me.valori_discreti.AllowUserToResizeRows = False
        Me.valori_discreti.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle22.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle22.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle22.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle22.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle22.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.valori_discreti.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle22
        Me.valori_discreti.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle23.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle23.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle23.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle23.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle23.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.valori_discreti.DefaultCellStyle = DataGridViewCellStyle23
        Me.valori_discreti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.valori_discreti.Location = New System.Drawing.Point(3, 33)
        Me.valori_discreti.MultiSelect = False
        Me.valori_discreti.Name = "valori_discreti"
        Me.valori_discreti.ReadOnly = True
        DataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle24.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle24.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle24.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle24.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle24.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.valori_discreti.RowHeadersDefaultCellStyle = DataGridViewCellStyle24
        Me.valori_discreti.RowHeadersVisible = False
        Me.valori_discreti.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.valori_discreti.Size = New System.Drawing.Size(625, 281)
        Me.valori_discreti.StandardTab = True
        Me.valori_discreti.TabIndex = 1
        '
        'frmListaStringhePlain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(631, 360)
        Me.Controls.Add(Me.ListLayout)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(638, 393)
        Me.Name = "frmListaStringhePlain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ListLayout.ResumeLayout(False)
        Me.ListLayout.PerformLayout()
        Me.Ricercatostrip.ResumeLayout(False)
        Me.Ricercatostrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.valori_discreti, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents annulla As System.Windows.Forms.Button
    Public WithEvents ok As System.Windows.Forms.Button
    Friend WithEvents ListLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents valori_discreti As System.Windows.Forms.DataGridView
    Friend WithEvents Ricercatostrip As System.Windows.Forms.ToolStrip
    Friend WithEvents RicercatoIcon As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO As System.Windows.Forms.ToolStripTextBox
End Class
End Namespace
