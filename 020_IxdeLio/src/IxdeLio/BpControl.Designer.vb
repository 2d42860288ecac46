Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BpControl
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
        Me.Panel165 = New System.Windows.Forms.Panel()
        Me.ToolTipTool = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BpBar = New ValnoTix.PropertyControl()
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel165
        '
        Me.Panel165.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel165.Location = New System.Drawing.Point(48, 0)
        Me.Panel165.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel165.Name = "Panel165"
        Me.Panel165.Size = New System.Drawing.Size(8, 14)
        Me.Panel165.TabIndex = 6
        '
        'BpBar
        '
        Me.BpBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BpBar.Location = New System.Drawing.Point(4, 5)
        Me.BpBar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BpBar.Name = "BpBar"
        Me.BpBar.Size = New System.Drawing.Size(664, 771)
        Me.BpBar.TabIndex = 1
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.BpBar, 0, 0)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 1
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainLayout.Size = New System.Drawing.Size(672, 781)
        Me.MainLayout.TabIndex = 2
        '
        'BpControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.MainLayout)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "BpControl"
        Me.Size = New System.Drawing.Size(672, 781)
        Me.MainLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel165 As System.Windows.Forms.Panel
    Friend WithEvents ToolTipTool As System.Windows.Forms.ToolTip
    Friend WithEvents BpBar As ValnoTix.PropertyControl
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MainLayout As TableLayoutPanel
End Class
End Namespace
