Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckNameFormat
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTitoloErrori = New System.Windows.Forms.Label()
        Me.LabelErrori = New System.Windows.Forms.Label()
        Me.BarErrori = New System.Windows.Forms.HScrollBar()
        Me.SymbolNames = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        CType(Me.SymbolNames, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.TableLayoutPanel10, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.SymbolNames, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(655, 374)
        Me.TableLayoutPanel6.TabIndex = 1
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.ColumnCount = 3
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel10.Controls.Add(Me.LabelTitoloErrori, 0, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.LabelErrori, 1, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.BarErrori, 2, 0)
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(3, 337)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(649, 34)
        Me.TableLayoutPanel10.TabIndex = 11
        '
        'LabelTitoloErrori
        '
        Me.LabelTitoloErrori.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTitoloErrori.Location = New System.Drawing.Point(3, 0)
        Me.LabelTitoloErrori.Name = "LabelTitoloErrori"
        Me.LabelTitoloErrori.Size = New System.Drawing.Size(253, 34)
        Me.LabelTitoloErrori.TabIndex = 9
        Me.LabelTitoloErrori.Tag = "LABEL_A2_errortitle"
        Me.LabelTitoloErrori.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelErrori
        '
        Me.LabelErrori.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelErrori.Location = New System.Drawing.Point(262, 0)
        Me.LabelErrori.Name = "LabelErrori"
        Me.LabelErrori.Size = New System.Drawing.Size(123, 34)
        Me.LabelErrori.TabIndex = 8
        Me.LabelErrori.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BarErrori
        '
        Me.BarErrori.Cursor = System.Windows.Forms.Cursors.Default
        Me.BarErrori.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BarErrori.Enabled = False
        Me.BarErrori.LargeChange = 1
        Me.BarErrori.Location = New System.Drawing.Point(391, 0)
        Me.BarErrori.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BarErrori.Maximum = 1
        Me.BarErrori.Minimum = 1
        Me.BarErrori.Name = "BarErrori"
        Me.BarErrori.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BarErrori.Size = New System.Drawing.Size(255, 34)
        Me.BarErrori.TabIndex = 7
        Me.BarErrori.TabStop = True
        Me.BarErrori.Value = 1
        '
        'SymbolNames
        '
        Me.SymbolNames.AllowUserToAddRows = False
        Me.SymbolNames.AllowUserToDeleteRows = False
        Me.SymbolNames.AllowUserToResizeRows = False
        Me.SymbolNames.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.SymbolNames.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SymbolNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SymbolNames.Location = New System.Drawing.Point(3, 3)
        Me.SymbolNames.Name = "SymbolNames"
        Me.SymbolNames.RowHeadersVisible = False
        Me.SymbolNames.RowTemplate.Height = 18
        Me.SymbolNames.Size = New System.Drawing.Size(649, 328)
        Me.SymbolNames.StandardTab = True
        Me.SymbolNames.TabIndex = 12
        '
        'CheckNameFormat
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.TableLayoutPanel6)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CheckNameFormat"
        Me.Size = New System.Drawing.Size(655, 374)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel10.ResumeLayout(False)
        CType(Me.SymbolNames, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel10 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelTitoloErrori As System.Windows.Forms.Label
    Friend WithEvents LabelErrori As System.Windows.Forms.Label
    Friend WithEvents BarErrori As System.Windows.Forms.HScrollBar
    Friend WithEvents SymbolNames As System.Windows.Forms.DataGridView

End Class
End Namespace
