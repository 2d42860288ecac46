Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_tipo_memorydump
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MyDump = New MelriZa.DBDataGridView()
        Me.MyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MyMemoryDumpTitle = New DevComponents.DotNetBar.LabelX()
        CType(Me.MyDump, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MyLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'MyDump
        '
        Me.MyDump.AllowUserToAddRows = False
        Me.MyDump.AllowUserToDeleteRows = False
        Me.MyDump.AllowUserToResizeColumns = False
        Me.MyDump.AllowUserToResizeRows = False
        Me.MyDump.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.MyDump.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MyDump.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.MyDump.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MyDump.DefaultCellStyle = DataGridViewCellStyle12
        Me.MyDump.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyDump.Location = New System.Drawing.Point(0, 13)
        Me.MyDump.Margin = New System.Windows.Forms.Padding(0)
        Me.MyDump.Name = "MyDump"
        Me.MyDump.ReadOnly = True
        Me.MyDump.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MyDump.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.MyDump.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.MyDump.Size = New System.Drawing.Size(309, 167)
        Me.MyDump.TabIndex = 1
        '
        'MyLayout
        '
        Me.MyLayout.AutoSize = True
        Me.MyLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.MyLayout.ColumnCount = 1
        Me.MyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyLayout.Controls.Add(Me.MyMemoryDumpTitle, 0, 0)
        Me.MyLayout.Controls.Add(Me.MyDump, 0, 1)
        Me.MyLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyLayout.Location = New System.Drawing.Point(0, 0)
        Me.MyLayout.Name = "MyLayout"
        Me.MyLayout.RowCount = 2
        Me.MyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyLayout.Size = New System.Drawing.Size(309, 180)
        Me.MyLayout.TabIndex = 3
        '
        'MyMemoryDumpTitle
        '
        Me.MyMemoryDumpTitle.BackColor = System.Drawing.Color.White
        Me.MyMemoryDumpTitle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MyMemoryDumpTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.MyMemoryDumpTitle.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyMemoryDumpTitle.Location = New System.Drawing.Point(0, 0)
        Me.MyMemoryDumpTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.MyMemoryDumpTitle.Name = "MyMemoryDumpTitle"
        Me.MyMemoryDumpTitle.Size = New System.Drawing.Size(309, 13)
        Me.MyMemoryDumpTitle.TabIndex = 2
        Me.MyMemoryDumpTitle.Text = "Title"
        Me.MyMemoryDumpTitle.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'Controllo_tipo_memorydump
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.MyLayout)
        Me.DoubleBuffered = True
        Me.Name = "Controllo_tipo_memorydump"
        Me.Size = New System.Drawing.Size(309, 180)
        CType(Me.MyDump, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MyLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MyDump As MelriZa.DBDataGridView
    Friend WithEvents MyLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MyMemoryDumpTitle As DevComponents.DotNetBar.LabelX

End Class
End Namespace
