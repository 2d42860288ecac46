Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmListaOggettiDaEreditare
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Public WithEvents Comando_annulla As System.Windows.Forms.Button
    Public WithEvents Comando_Ok As System.Windows.Forms.Button

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmListaOggettiDaEreditare))
        Me.Comando_annulla = New System.Windows.Forms.Button()
        Me.Comando_Ok = New System.Windows.Forms.Button()
        Me.TableLayoutPanelEsterno = New System.Windows.Forms.TableLayoutPanel()
        Me.CommandPanel = New System.Windows.Forms.Panel()
        Me.Sfondo = New System.Windows.Forms.Panel()
        Me.TableLayoutPanelSecondoLivello = New System.Windows.Forms.TableLayoutPanel()
        Me.CanaliAttributi = New System.Windows.Forms.SplitContainer()
        Me.ListaIDVariabiliDataGrid = New System.Windows.Forms.DataGridView()
        Me.ListaCampiDataGrid = New System.Windows.Forms.DataGridView()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Ricercatostrip = New System.Windows.Forms.ToolStrip()
        Me.RicercatoIcon = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO = New System.Windows.Forms.ToolStripTextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.MainTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanelEsterno.SuspendLayout()
        Me.CommandPanel.SuspendLayout()
        Me.Sfondo.SuspendLayout()
        Me.TableLayoutPanelSecondoLivello.SuspendLayout()
        CType(Me.CanaliAttributi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CanaliAttributi.Panel1.SuspendLayout()
        Me.CanaliAttributi.Panel2.SuspendLayout()
        Me.CanaliAttributi.SuspendLayout()
        CType(Me.ListaIDVariabiliDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListaCampiDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Ricercatostrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Comando_annulla
        '
        Me.Comando_annulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Comando_annulla.BackColor = System.Drawing.SystemColors.Control
        Me.Comando_annulla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Comando_annulla.Location = New System.Drawing.Point(593, 3)
        Me.Comando_annulla.Name = "Comando_annulla"
        Me.Comando_annulla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Comando_annulla.Size = New System.Drawing.Size(100, 30)
        Me.Comando_annulla.TabIndex = 1
        Me.Comando_annulla.Tag = "CMD1"
        Me.Comando_annulla.Text = "Annulla"
        Me.Comando_annulla.UseVisualStyleBackColor = False
        '
        'Comando_Ok
        '
        Me.Comando_Ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Comando_Ok.BackColor = System.Drawing.SystemColors.Control
        Me.Comando_Ok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Comando_Ok.Location = New System.Drawing.Point(487, 3)
        Me.Comando_Ok.Name = "Comando_Ok"
        Me.Comando_Ok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Comando_Ok.Size = New System.Drawing.Size(100, 30)
        Me.Comando_Ok.TabIndex = 0
        Me.Comando_Ok.Tag = "CMD0"
        Me.Comando_Ok.Text = "Ok"
        Me.Comando_Ok.UseVisualStyleBackColor = False
        '
        'TableLayoutPanelEsterno
        '
        Me.TableLayoutPanelEsterno.ColumnCount = 1
        Me.TableLayoutPanelEsterno.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelEsterno.Controls.Add(Me.CommandPanel, 0, 1)
        Me.TableLayoutPanelEsterno.Controls.Add(Me.Sfondo, 0, 0)
        Me.TableLayoutPanelEsterno.Controls.Add(Me.StatusStrip1, 0, 2)
        Me.TableLayoutPanelEsterno.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelEsterno.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelEsterno.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelEsterno.Name = "TableLayoutPanelEsterno"
        Me.TableLayoutPanelEsterno.RowCount = 3
        Me.TableLayoutPanelEsterno.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelEsterno.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.TableLayoutPanelEsterno.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanelEsterno.Size = New System.Drawing.Size(702, 636)
        Me.TableLayoutPanelEsterno.TabIndex = 0
        '
        'CommandPanel
        '
        Me.CommandPanel.Controls.Add(Me.Comando_annulla)
        Me.CommandPanel.Controls.Add(Me.Comando_Ok)
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommandPanel.Location = New System.Drawing.Point(3, 573)
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Size = New System.Drawing.Size(696, 36)
        Me.CommandPanel.TabIndex = 0
        '
        'Sfondo
        '
        Me.Sfondo.Controls.Add(Me.TableLayoutPanelSecondoLivello)
        Me.Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Me.Sfondo.Name = "Sfondo"
        Me.Sfondo.Size = New System.Drawing.Size(702, 570)
        Me.Sfondo.TabIndex = 1
        '
        'TableLayoutPanelSecondoLivello
        '
        Me.TableLayoutPanelSecondoLivello.ColumnCount = 1
        Me.TableLayoutPanelSecondoLivello.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelSecondoLivello.Controls.Add(Me.CanaliAttributi, 0, 1)
        Me.TableLayoutPanelSecondoLivello.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanelSecondoLivello.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelSecondoLivello.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelSecondoLivello.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelSecondoLivello.Name = "TableLayoutPanelSecondoLivello"
        Me.TableLayoutPanelSecondoLivello.RowCount = 2
        Me.TableLayoutPanelSecondoLivello.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelSecondoLivello.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelSecondoLivello.Size = New System.Drawing.Size(702, 570)
        Me.TableLayoutPanelSecondoLivello.TabIndex = 0
        '
        'CanaliAttributi
        '
        Me.CanaliAttributi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CanaliAttributi.Location = New System.Drawing.Point(3, 28)
        Me.CanaliAttributi.Name = "CanaliAttributi"
        Me.CanaliAttributi.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'CanaliAttributi.Panel1
        '
        Me.CanaliAttributi.Panel1.Controls.Add(Me.ListaIDVariabiliDataGrid)
        '
        'CanaliAttributi.Panel2
        '
        Me.CanaliAttributi.Panel2.Controls.Add(Me.ListaCampiDataGrid)
        Me.CanaliAttributi.Size = New System.Drawing.Size(696, 539)
        Me.CanaliAttributi.SplitterDistance = 206
        Me.CanaliAttributi.TabIndex = 1
        '
        'ListaIDVariabiliDataGrid
        '
        Me.ListaIDVariabiliDataGrid.AllowUserToAddRows = False
        Me.ListaIDVariabiliDataGrid.AllowUserToDeleteRows = False
        Me.ListaIDVariabiliDataGrid.AllowUserToOrderColumns = True
        Me.ListaIDVariabiliDataGrid.AllowUserToResizeRows = False
        Me.ListaIDVariabiliDataGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaIDVariabiliDataGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaIDVariabiliDataGrid.BackgroundColor = System.Drawing.Color.White
        Me.ListaIDVariabiliDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaIDVariabiliDataGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.ListaIDVariabiliDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaIDVariabiliDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.ListaIDVariabiliDataGrid.MultiSelect = False
        Me.ListaIDVariabiliDataGrid.Name = "ListaIDVariabiliDataGrid"
        Me.ListaIDVariabiliDataGrid.ReadOnly = True
        Me.ListaIDVariabiliDataGrid.RowHeadersVisible = False
        Me.ListaIDVariabiliDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaIDVariabiliDataGrid.Size = New System.Drawing.Size(696, 206)
        Me.ListaIDVariabiliDataGrid.StandardTab = True
        Me.ListaIDVariabiliDataGrid.TabIndex = 0
        '
        'ListaCampiDataGrid
        '
        Me.ListaCampiDataGrid.AllowUserToAddRows = False
        Me.ListaCampiDataGrid.AllowUserToDeleteRows = False
        Me.ListaCampiDataGrid.AllowUserToResizeRows = False
        Me.ListaCampiDataGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaCampiDataGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaCampiDataGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ListaCampiDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaCampiDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaCampiDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.ListaCampiDataGrid.MultiSelect = False
        Me.ListaCampiDataGrid.Name = "ListaCampiDataGrid"
        Me.ListaCampiDataGrid.RowHeadersVisible = False
        Me.ListaCampiDataGrid.Size = New System.Drawing.Size(696, 329)
        Me.ListaCampiDataGrid.StandardTab = True
        Me.ListaCampiDataGrid.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Ricercatostrip)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(702, 25)
        Me.Panel2.TabIndex = 0
        '
        'Ricercatostrip
        '
        Me.Ricercatostrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Ricercatostrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Ricercatostrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RicercatoIcon, Me.RICERCATO})
        Me.Ricercatostrip.Location = New System.Drawing.Point(0, 0)
        Me.Ricercatostrip.Name = "Ricercatostrip"
        Me.Ricercatostrip.Size = New System.Drawing.Size(702, 25)
        Me.Ricercatostrip.TabIndex = 0
        Me.Ricercatostrip.Text = "ToolStrip1"
        '
        'RicercatoIcon
        '
        Me.RicercatoIcon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RicercatoIcon.Image = My.Resources.Resources.find_1196_16
        Me.RicercatoIcon.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RicercatoIcon.Name = "RicercatoIcon"
        Me.RicercatoIcon.Size = New System.Drawing.Size(16, 22)
        '
        'RICERCATO
        '
        Me.RICERCATO.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO.Name = "RICERCATO"
        Me.RICERCATO.Size = New System.Drawing.Size(300, 25)
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 614)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(702, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'MainTimer
        '
        Me.MainTimer.Interval = 500
        '
        'FrmListaOggettiDaEreditare
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(702, 636)
        Me.Controls.Add(Me.TableLayoutPanelEsterno)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(398, 394)
        Me.Name = "FrmListaOggettiDaEreditare"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TableLayoutPanelEsterno.ResumeLayout(False)
        Me.TableLayoutPanelEsterno.PerformLayout()
        Me.CommandPanel.ResumeLayout(False)
        Me.Sfondo.ResumeLayout(False)
        Me.TableLayoutPanelSecondoLivello.ResumeLayout(False)
        Me.CanaliAttributi.Panel1.ResumeLayout(False)
        Me.CanaliAttributi.Panel2.ResumeLayout(False)
        CType(Me.CanaliAttributi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CanaliAttributi.ResumeLayout(False)
        CType(Me.ListaIDVariabiliDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListaCampiDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Ricercatostrip.ResumeLayout(False)
        Me.Ricercatostrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanelEsterno As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CommandPanel As System.Windows.Forms.Panel
    Friend WithEvents ListaIDVariabiliDataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents CanaliAttributi As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaCampiDataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanelSecondoLivello As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Ricercatostrip As System.Windows.Forms.ToolStrip
    Friend WithEvents RicercatoIcon As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents MainTimer As System.Windows.Forms.Timer
End Class
End Namespace
