Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpecialFunctionControl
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SpecialFunctionDataGrid = New DevComponents.DotNetBar.Controls.DataGridViewX()
        Me.ID = New DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn()
        Me.ValueName = New DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn()
        Me.Description = New DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn()
        Me.Value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Type = New DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn()
        Me.Format = New DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.SpecialFunctionDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SpecialFunctionDataGrid
        '
        Me.SpecialFunctionDataGrid.AllowUserToAddRows = False
        Me.SpecialFunctionDataGrid.AllowUserToDeleteRows = False
        Me.SpecialFunctionDataGrid.AllowUserToResizeColumns = False
        Me.SpecialFunctionDataGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        Me.SpecialFunctionDataGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.SpecialFunctionDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SpecialFunctionDataGrid.ColumnHeadersVisible = False
        Me.SpecialFunctionDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.ValueName, Me.Description, Me.Value, Me.Type, Me.Format})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SpecialFunctionDataGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.SpecialFunctionDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpecialFunctionDataGrid.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.SpecialFunctionDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.SpecialFunctionDataGrid.Name = "SpecialFunctionDataGrid"
        Me.SpecialFunctionDataGrid.RowHeadersVisible = False
        Me.SpecialFunctionDataGrid.Size = New System.Drawing.Size(688, 530)
        Me.SpecialFunctionDataGrid.TabIndex = 0
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Visible = False
        '
        'ValueName
        '
        Me.ValueName.HeaderText = "ValueName"
        Me.ValueName.Name = "ValueName"
        Me.ValueName.ReadOnly = True
        Me.ValueName.Visible = False
        '
        'Description
        '
        Me.Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        Me.Description.TextAlignment = System.Drawing.StringAlignment.Center
        Me.Description.Width = 5
        '
        'Value
        '
        Me.Value.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Value.HeaderText = "Value"
        Me.Value.Name = "Value"
        '
        'Type
        '
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        Me.Type.ReadOnly = True
        Me.Type.Visible = False
        '
        'Format
        '
        Me.Format.HeaderText = "Format"
        Me.Format.Name = "Format"
        Me.Format.ReadOnly = True
        Me.Format.Visible = False
        '
        'SpecialFunctionControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.SpecialFunctionDataGrid)
        Me.Name = "SpecialFunctionControl"
        Me.Size = New System.Drawing.Size(688, 530)
        CType(Me.SpecialFunctionDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SpecialFunctionDataGrid As DevComponents.DotNetBar.Controls.DataGridViewX
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ID As DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn
    Friend WithEvents ValueName As DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn
    Friend WithEvents Description As DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn
    Friend WithEvents Value As DataGridViewTextBoxColumn
    Friend WithEvents Type As DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn
    Friend WithEvents Format As DevComponents.DotNetBar.Controls.DataGridViewLabelXColumn
End Class
End Namespace
