Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmReceive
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
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GridColumn1 = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.MainLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.TopSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView()
        Me.PathContainer = New System.Windows.Forms.GroupBox()
        Me.LayoutPercorso = New System.Windows.Forms.TableLayoutPanel()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.TreeDirectoryControl = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.indirizzo = New System.Windows.Forms.ComboBox()
        Me.LowContainer = New System.Windows.Forms.TableLayoutPanel()
        Me.Executepanel = New System.Windows.Forms.Panel()
        Me.Read_MD5_Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckMD5Command = New DevComponents.DotNetBar.ButtonX()
        Me.ReceiveCommand = New DevComponents.DotNetBar.ButtonX()
        Me.T4 = New System.Windows.Forms.Label()
        Me.ListePanel = New System.Windows.Forms.Panel()
        Me.ListeSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.DescriptorContainer = New System.Windows.Forms.GroupBox()
        Me.DescriptorsList = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ListaSourcetab = New System.Windows.Forms.CheckedListBox()
        Me.Progresso = New System.Windows.Forms.ProgressBar()
        Me.SfondoTestoStato = New System.Windows.Forms.Panel()
        Me.TestoStato = New System.Windows.Forms.Label()
        Me.info = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainLayOut.SuspendLayout()
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        CType(Me.TopSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TopSplitContainer.Panel1.SuspendLayout()
        Me.TopSplitContainer.Panel2.SuspendLayout()
        Me.TopSplitContainer.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PathContainer.SuspendLayout()
        Me.LayoutPercorso.SuspendLayout()
        Me.LowContainer.SuspendLayout()
        Me.Executepanel.SuspendLayout()
        Me.Read_MD5_Layout.SuspendLayout()
        Me.ListePanel.SuspendLayout()
        CType(Me.ListeSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListeSplitContainer.Panel1.SuspendLayout()
        Me.ListeSplitContainer.Panel2.SuspendLayout()
        Me.ListeSplitContainer.SuspendLayout()
        Me.DescriptorContainer.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SfondoTestoStato.SuspendLayout()
        Me.info.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridColumn1
        '
        Me.GridColumn1.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.GridColumn1.Name = "Column1"
        '
        'MainLayOut
        '
        Me.MainLayOut.ColumnCount = 1
        Me.MainLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.Controls.Add(Me.MainSplitContainer, 0, 0)
        Me.MainLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayOut.Location = New System.Drawing.Point(0, 0)
        Me.MainLayOut.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MainLayOut.Name = "MainLayOut"
        Me.MainLayOut.RowCount = 2
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.MainLayOut.Size = New System.Drawing.Size(900, 615)
        Me.MainLayOut.TabIndex = 21
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(4, 5)
        Me.MainSplitContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        Me.MainSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.TopSplitContainer)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.LowContainer)
        Me.MainSplitContainer.Size = New System.Drawing.Size(892, 574)
        Me.MainSplitContainer.SplitterDistance = 287
        Me.MainSplitContainer.SplitterWidth = 6
        Me.MainSplitContainer.TabIndex = 15
        '
        'TopSplitContainer
        '
        Me.TopSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.TopSplitContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TopSplitContainer.Name = "TopSplitContainer"
        '
        'TopSplitContainer.Panel1
        '
        Me.TopSplitContainer.Panel1.Controls.Add(Me.ListaDevice)
        '
        'TopSplitContainer.Panel2
        '
        Me.TopSplitContainer.Panel2.Controls.Add(Me.PathContainer)
        Me.TopSplitContainer.Size = New System.Drawing.Size(892, 287)
        Me.TopSplitContainer.SplitterDistance = 447
        Me.TopSplitContainer.SplitterWidth = 6
        Me.TopSplitContainer.TabIndex = 0
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle7
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle9
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDevice.ImageList = Nothing
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaDevice.MultiSelect = False
        Me.ListaDevice.Name = "ListaDevice"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.RowHeadersWidth = 62
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(445, 285)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 11
        '
        'PathContainer
        '
        Me.PathContainer.Controls.Add(Me.LayoutPercorso)
        Me.PathContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PathContainer.Location = New System.Drawing.Point(0, 0)
        Me.PathContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PathContainer.Name = "PathContainer"
        Me.PathContainer.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PathContainer.Size = New System.Drawing.Size(437, 285)
        Me.PathContainer.TabIndex = 0
        Me.PathContainer.TabStop = False
        Me.PathContainer.Tag = "TEXT1"
        Me.PathContainer.Text = "sp"
        '
        'LayoutPercorso
        '
        Me.LayoutPercorso.ColumnCount = 1
        Me.LayoutPercorso.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.Controls.Add(Me.InfoLabel, 0, 2)
        Me.LayoutPercorso.Controls.Add(Me.TreeDirectoryControl, 0, 1)
        Me.LayoutPercorso.Controls.Add(Me.indirizzo, 0, 0)
        Me.LayoutPercorso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutPercorso.Location = New System.Drawing.Point(4, 24)
        Me.LayoutPercorso.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.LayoutPercorso.Name = "LayoutPercorso"
        Me.LayoutPercorso.RowCount = 3
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.LayoutPercorso.Size = New System.Drawing.Size(429, 256)
        Me.LayoutPercorso.TabIndex = 13
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.Info
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoLabel.Location = New System.Drawing.Point(4, 218)
        Me.InfoLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(421, 38)
        Me.InfoLabel.TabIndex = 5
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TreeDirectoryControl
        '
        Me.TreeDirectoryControl.BackColor = System.Drawing.Color.White
        Me.TreeDirectoryControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDirectoryControl.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.TreeDirectoryControl.ForeColor = System.Drawing.Color.Black
        Me.TreeDirectoryControl.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.TreeDirectoryControl.Location = New System.Drawing.Point(4, 43)
        Me.TreeDirectoryControl.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TreeDirectoryControl.Name = "TreeDirectoryControl"
        '
        '
        '
        Me.TreeDirectoryControl.PrimaryGrid.AllowEdit = False
        Me.TreeDirectoryControl.PrimaryGrid.AllowNullCellMerge = False
        Me.TreeDirectoryControl.PrimaryGrid.ColumnHeader.Visible = False
        Me.TreeDirectoryControl.PrimaryGrid.Columns.Add(Me.GridColumn1)
        Me.TreeDirectoryControl.PrimaryGrid.EnableSelectionBuffering = False
        Me.TreeDirectoryControl.PrimaryGrid.EnterKeySelectsNextRow = False
        Me.TreeDirectoryControl.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.[Nothing]
        Me.TreeDirectoryControl.PrimaryGrid.MultiSelect = False
        Me.TreeDirectoryControl.PrimaryGrid.ReadOnly = True
        Me.TreeDirectoryControl.PrimaryGrid.RowDoubleClickBehavior = DevComponents.DotNetBar.SuperGrid.RowDoubleClickBehavior.[Nothing]
        Me.TreeDirectoryControl.PrimaryGrid.RowDragBehavior = DevComponents.DotNetBar.SuperGrid.RowDragBehavior.[Nothing]
        Me.TreeDirectoryControl.PrimaryGrid.ShowColumnHeader = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowRowHeaders = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeButtons = True
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeLines = True
        Me.TreeDirectoryControl.PrimaryGrid.UseAlternateColumnStyle = True
        Me.TreeDirectoryControl.Size = New System.Drawing.Size(421, 170)
        Me.TreeDirectoryControl.TabIndex = 4
        Me.TreeDirectoryControl.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Grid
        '
        'indirizzo
        '
        Me.indirizzo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.indirizzo.Location = New System.Drawing.Point(4, 5)
        Me.indirizzo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.indirizzo.Name = "indirizzo"
        Me.indirizzo.Size = New System.Drawing.Size(421, 28)
        Me.indirizzo.TabIndex = 2
        '
        'LowContainer
        '
        Me.LowContainer.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.LowContainer.ColumnCount = 2
        Me.LowContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LowContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 364.0!))
        Me.LowContainer.Controls.Add(Me.Executepanel, 1, 0)
        Me.LowContainer.Controls.Add(Me.ListePanel, 0, 0)
        Me.LowContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LowContainer.Location = New System.Drawing.Point(0, 0)
        Me.LowContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.LowContainer.Name = "LowContainer"
        Me.LowContainer.RowCount = 1
        Me.LowContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LowContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 277.0!))
        Me.LowContainer.Size = New System.Drawing.Size(890, 279)
        Me.LowContainer.TabIndex = 0
        '
        'Executepanel
        '
        Me.Executepanel.Controls.Add(Me.Read_MD5_Layout)
        Me.Executepanel.Controls.Add(Me.T4)
        Me.Executepanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Executepanel.Location = New System.Drawing.Point(529, 6)
        Me.Executepanel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Executepanel.Name = "Executepanel"
        Me.Executepanel.Size = New System.Drawing.Size(356, 267)
        Me.Executepanel.TabIndex = 1
        '
        'Read_MD5_Layout
        '
        Me.Read_MD5_Layout.ColumnCount = 1
        Me.Read_MD5_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Read_MD5_Layout.Controls.Add(Me.CheckMD5Command, 0, 1)
        Me.Read_MD5_Layout.Controls.Add(Me.ReceiveCommand, 0, 0)
        Me.Read_MD5_Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Read_MD5_Layout.Location = New System.Drawing.Point(0, 0)
        Me.Read_MD5_Layout.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Read_MD5_Layout.Name = "Read_MD5_Layout"
        Me.Read_MD5_Layout.RowCount = 2
        Me.Read_MD5_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Read_MD5_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Read_MD5_Layout.Size = New System.Drawing.Size(356, 267)
        Me.Read_MD5_Layout.TabIndex = 17
        '
        'CheckMD5Command
        '
        Me.CheckMD5Command.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.CheckMD5Command.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb
        Me.CheckMD5Command.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckMD5Command.Location = New System.Drawing.Point(4, 172)
        Me.CheckMD5Command.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CheckMD5Command.Name = "CheckMD5Command"
        Me.CheckMD5Command.Size = New System.Drawing.Size(348, 90)
        Me.CheckMD5Command.TabIndex = 7
        Me.CheckMD5Command.Tag = "CMD2"
        Me.CheckMD5Command.Text = "CMD2"
        '
        'ReceiveCommand
        '
        Me.ReceiveCommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ReceiveCommand.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb
        Me.ReceiveCommand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiveCommand.Location = New System.Drawing.Point(4, 5)
        Me.ReceiveCommand.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ReceiveCommand.Name = "ReceiveCommand"
        Me.ReceiveCommand.Size = New System.Drawing.Size(348, 157)
        Me.ReceiveCommand.TabIndex = 6
        Me.ReceiveCommand.Tag = "CMD1"
        Me.ReceiveCommand.Text = "CMD1"
        '
        'T4
        '
        Me.T4.AutoSize = True
        Me.T4.Location = New System.Drawing.Point(44, 122)
        Me.T4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.T4.Name = "T4"
        Me.T4.Size = New System.Drawing.Size(58, 20)
        Me.T4.TabIndex = 16
        Me.T4.Tag = "TEXT4"
        Me.T4.Text = "TEXT4"
        Me.T4.Visible = False
        '
        'ListePanel
        '
        Me.ListePanel.Controls.Add(Me.ListeSplitContainer)
        Me.ListePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListePanel.Location = New System.Drawing.Point(5, 6)
        Me.ListePanel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListePanel.Name = "ListePanel"
        Me.ListePanel.Size = New System.Drawing.Size(515, 267)
        Me.ListePanel.TabIndex = 0
        '
        'ListeSplitContainer
        '
        Me.ListeSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListeSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ListeSplitContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListeSplitContainer.Name = "ListeSplitContainer"
        '
        'ListeSplitContainer.Panel1
        '
        Me.ListeSplitContainer.Panel1.Controls.Add(Me.DescriptorContainer)
        '
        'ListeSplitContainer.Panel2
        '
        Me.ListeSplitContainer.Panel2.Controls.Add(Me.GroupBox1)
        Me.ListeSplitContainer.Size = New System.Drawing.Size(515, 267)
        Me.ListeSplitContainer.SplitterDistance = 166
        Me.ListeSplitContainer.SplitterWidth = 6
        Me.ListeSplitContainer.TabIndex = 0
        '
        'DescriptorContainer
        '
        Me.DescriptorContainer.Controls.Add(Me.DescriptorsList)
        Me.DescriptorContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorContainer.Location = New System.Drawing.Point(0, 0)
        Me.DescriptorContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DescriptorContainer.Name = "DescriptorContainer"
        Me.DescriptorContainer.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DescriptorContainer.Size = New System.Drawing.Size(164, 265)
        Me.DescriptorContainer.TabIndex = 5
        Me.DescriptorContainer.TabStop = False
        Me.DescriptorContainer.Tag = "TEXT3"
        Me.DescriptorContainer.Text = "sd"
        '
        'DescriptorsList
        '
        Me.DescriptorsList.CheckOnClick = True
        Me.DescriptorsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorsList.FormattingEnabled = True
        Me.DescriptorsList.Location = New System.Drawing.Point(4, 24)
        Me.DescriptorsList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DescriptorsList.Name = "DescriptorsList"
        Me.DescriptorsList.Size = New System.Drawing.Size(156, 236)
        Me.DescriptorsList.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ListaSourcetab)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(341, 265)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "TEXT2"
        Me.GroupBox1.Text = "ssc"
        '
        'ListaSourcetab
        '
        Me.ListaSourcetab.CheckOnClick = True
        Me.ListaSourcetab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaSourcetab.FormattingEnabled = True
        Me.ListaSourcetab.Location = New System.Drawing.Point(4, 24)
        Me.ListaSourcetab.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaSourcetab.Name = "ListaSourcetab"
        Me.ListaSourcetab.Size = New System.Drawing.Size(333, 236)
        Me.ListaSourcetab.TabIndex = 5
        '
        'Progresso
        '
        Me.Progresso.Location = New System.Drawing.Point(1040, 463)
        Me.Progresso.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Progresso.Name = "Progresso"
        Me.Progresso.Size = New System.Drawing.Size(170, 32)
        Me.Progresso.TabIndex = 23
        Me.Progresso.Visible = False
        '
        'SfondoTestoStato
        '
        Me.SfondoTestoStato.BackColor = System.Drawing.Color.White
        Me.SfondoTestoStato.Controls.Add(Me.TestoStato)
        Me.SfondoTestoStato.Cursor = System.Windows.Forms.Cursors.Default
        Me.SfondoTestoStato.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SfondoTestoStato.Location = New System.Drawing.Point(1028, 397)
        Me.SfondoTestoStato.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SfondoTestoStato.Name = "SfondoTestoStato"
        Me.SfondoTestoStato.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SfondoTestoStato.Size = New System.Drawing.Size(278, 57)
        Me.SfondoTestoStato.TabIndex = 22
        Me.SfondoTestoStato.Text = "SfondoTestoStato"
        Me.SfondoTestoStato.Visible = False
        '
        'TestoStato
        '
        Me.TestoStato.AutoSize = True
        Me.TestoStato.BackColor = System.Drawing.Color.White
        Me.TestoStato.Cursor = System.Windows.Forms.Cursors.Default
        Me.TestoStato.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TestoStato.Location = New System.Drawing.Point(93, 22)
        Me.TestoStato.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TestoStato.Name = "TestoStato"
        Me.TestoStato.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TestoStato.Size = New System.Drawing.Size(88, 20)
        Me.TestoStato.TabIndex = 13
        Me.TestoStato.Text = "TestoStato"
        Me.TestoStato.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.TestoStato.Visible = False
        '
        'info
        '
        Me.info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.info.Location = New System.Drawing.Point(0, 593)
        Me.info.Name = "info"
        Me.info.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.info.ShowItemToolTips = True
        Me.info.Size = New System.Drawing.Size(900, 22)
        Me.info.SizingGrip = False
        Me.info.TabIndex = 24
        Me.info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 2500
        '
        'FrmReceive
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.info)
        Me.Controls.Add(Me.Progresso)
        Me.Controls.Add(Me.SfondoTestoStato)
        Me.Controls.Add(Me.MainLayOut)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "FrmReceive"
        Me.Size = New System.Drawing.Size(900, 615)
        Me.MainLayOut.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.TopSplitContainer.Panel1.ResumeLayout(False)
        Me.TopSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.TopSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TopSplitContainer.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PathContainer.ResumeLayout(False)
        Me.LayoutPercorso.ResumeLayout(False)
        Me.LayoutPercorso.PerformLayout()
        Me.LowContainer.ResumeLayout(False)
        Me.Executepanel.ResumeLayout(False)
        Me.Executepanel.PerformLayout()
        Me.Read_MD5_Layout.ResumeLayout(False)
        Me.ListePanel.ResumeLayout(False)
        Me.ListeSplitContainer.Panel1.ResumeLayout(False)
        Me.ListeSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.ListeSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListeSplitContainer.ResumeLayout(False)
        Me.DescriptorContainer.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.SfondoTestoStato.ResumeLayout(False)
        Me.SfondoTestoStato.PerformLayout()
        Me.info.ResumeLayout(False)
        Me.info.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents TopSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents LowContainer As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Executepanel As System.Windows.Forms.Panel
    Friend WithEvents ReceiveCommand As DevComponents.DotNetBar.ButtonX
    Friend WithEvents T4 As System.Windows.Forms.Label
    Friend WithEvents ListePanel As System.Windows.Forms.Panel
    Friend WithEvents ListeSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents DescriptorsList As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListaSourcetab As System.Windows.Forms.CheckedListBox
    Public WithEvents Progresso As System.Windows.Forms.ProgressBar
    Public WithEvents SfondoTestoStato As System.Windows.Forms.Panel
    Public WithEvents TestoStato As System.Windows.Forms.Label
    Friend WithEvents info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents LayoutPercorso As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents indirizzo As System.Windows.Forms.ComboBox
    Friend WithEvents PathContainer As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptorContainer As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TreeDirectoryControl As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Read_MD5_Layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckMD5Command As DevComponents.DotNetBar.ButtonX
    Friend WithEvents GridColumn1 As DevComponents.DotNetBar.SuperGrid.GridColumn
End Class
End Namespace
