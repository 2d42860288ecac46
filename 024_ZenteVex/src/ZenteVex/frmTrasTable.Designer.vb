Namespace ZenteVex
Partial Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SetGridColumn(New DevComponents.DotNetBar.SuperGrid.GridColumn())
        Me.SetRefreshTimer(New System.Windows.Forms.Timer(Me._components))
        Me.MainContainer = New System.Windows.Forms.SplitContainer()
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView()
        Me.SplitFiles = New System.Windows.Forms.SplitContainer()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LayoutPercorso = New System.Windows.Forms.TableLayoutPanel()
        Me.indirizzo = New System.Windows.Forms.ComboBox()
        Me.TreeDirectoryControl = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.BinariETabelleSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GroupBoxFirmware = New System.Windows.Forms.GroupBox()
        Me.ContenitoreBinari = New System.Windows.Forms.TableLayoutPanel()
        Me.ComandiBInari = New System.Windows.Forms.Panel()
        Me.ComandiBINLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.TrasmettiFirmware = New DevComponents.DotNetBar.ButtonX()
        Me.TrasmettiEntrambi = New DevComponents.DotNetBar.ButtonX()
        Me.SalvaSRecord_B = New DevComponents.DotNetBar.ButtonX()
        Me.SalvaBinNk = New DevComponents.DotNetBar.ButtonX()
        Me.TrasmettiBinario = New DevComponents.DotNetBar.ButtonX()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ListaBin = New System.Windows.Forms.DataGridView()
        Me.CalibrationSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GeneralCalibrationGroupBox = New System.Windows.Forms.GroupBox()
        Me.ContenitoreTabelleGenerale = New System.Windows.Forms.TableLayoutPanel()
        Me.ComandiTabelle = New System.Windows.Forms.Panel()
        Me.ComandiTabLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SendGeneralCalibration = New DevComponents.DotNetBar.ButtonX()
        Me.SaveGeneralCalibrationSRecord = New DevComponents.DotNetBar.ButtonX()
        Me.SaveGeneralCalibrationNK = New DevComponents.DotNetBar.ButtonX()
        Me.TabelleEDestinazioni = New System.Windows.Forms.SplitContainer()
        Me.GeneralTargetCalibrationListGroupBox = New System.Windows.Forms.GroupBox()
        Me.GeneralTargetCalibrationList = New System.Windows.Forms.CheckedListBox()
        Me.GeneralCalibrationList = New System.Windows.Forms.DataGridView()
        Me.SetupCalibrationGroupBox = New System.Windows.Forms.GroupBox()
        Me.ContenitoreCalibrazioniSetup = New System.Windows.Forms.TableLayoutPanel()
        Me.SetupCalibrationList = New System.Windows.Forms.DataGridView()
        Me.ComandiSetupTab = New System.Windows.Forms.Panel()
        Me.ComandiSetupTabLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SendSetupCalibration = New DevComponents.DotNetBar.ButtonX()
        Me.SaveSetupCalibrationSRecord = New DevComponents.DotNetBar.ButtonX()
        Me.SaveSetupCalibrationNK = New DevComponents.DotNetBar.ButtonX()
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.info = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SetSecondTimer(New System.Windows.Forms.Timer(Me._components))
        Me.SetToolTip2(New System.Windows.Forms.ToolTip(Me._components))
        CType(Me.MainContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainContainer.Panel1.SuspendLayout()
        Me.MainContainer.Panel2.SuspendLayout()
        Me.MainContainer.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitFiles.Panel1.SuspendLayout()
        Me.SplitFiles.Panel2.SuspendLayout()
        Me.SplitFiles.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.LayoutPercorso.SuspendLayout()
        CType(Me.BinariETabelleSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BinariETabelleSplitContainer.Panel1.SuspendLayout()
        Me.BinariETabelleSplitContainer.Panel2.SuspendLayout()
        Me.BinariETabelleSplitContainer.SuspendLayout()
        Me.GroupBoxFirmware.SuspendLayout()
        Me.ContenitoreBinari.SuspendLayout()
        Me.ComandiBInari.SuspendLayout()
        Me.ComandiBINLayout.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.ListaBin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CalibrationSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CalibrationSplitContainer.Panel1.SuspendLayout()
        Me.CalibrationSplitContainer.Panel2.SuspendLayout()
        Me.CalibrationSplitContainer.SuspendLayout()
        Me.GeneralCalibrationGroupBox.SuspendLayout()
        Me.ContenitoreTabelleGenerale.SuspendLayout()
        Me.ComandiTabelle.SuspendLayout()
        Me.ComandiTabLayout.SuspendLayout()
        CType(Me.TabelleEDestinazioni, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabelleEDestinazioni.Panel1.SuspendLayout()
        Me.TabelleEDestinazioni.Panel2.SuspendLayout()
        Me.TabelleEDestinazioni.SuspendLayout()
        Me.GeneralTargetCalibrationListGroupBox.SuspendLayout()
        CType(Me.GeneralCalibrationList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SetupCalibrationGroupBox.SuspendLayout()
        Me.ContenitoreCalibrazioniSetup.SuspendLayout()
        CType(Me.SetupCalibrationList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ComandiSetupTab.SuspendLayout()
        Me.ComandiSetupTabLayout.SuspendLayout()
        Me.MainLayout.SuspendLayout()
        Me.info.SuspendLayout()
        Me.SuspendLayout()
        '
        'Column1
        '
        Me.GetGridColumn().AutoSizeMode = CType(2, DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode)
        Me.GetGridColumn().Name = "Column1"
        Me.GetRefreshTimer().Interval = 2500
        '
        'MainContainer
        '
        Me.MainContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainContainer.Location = New System.Drawing.Point(4, 5)
        Me.MainContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MainContainer.Name = "MainContainer"
        Me.MainContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainContainer.Panel1
        '
        Me.MainContainer.Panel1.Controls.Add(Me.ListaDevice)
        '
        'MainContainer.Panel2
        '
        Me.MainContainer.Panel2.Controls.Add(Me.SplitFiles)
        Me.MainContainer.Size = New System.Drawing.Size(1182, 802)
        Me.MainContainer.SplitterDistance = 130
        Me.MainContainer.SplitterWidth = 6
        Me.MainContainer.TabIndex = 14
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle3
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDevice.ImageList = Nothing
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaDevice.MultiSelect = False
        Me.ListaDevice.Name = "ListaDevice"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.RowHeadersWidth = 51
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(1182, 130)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 0
        '
        'SplitFiles
        '
        Me.SplitFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitFiles.Location = New System.Drawing.Point(0, 0)
        Me.SplitFiles.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitFiles.Name = "SplitFiles"
        '
        'SplitFiles.Panel1
        '
        Me.SplitFiles.Panel1.Controls.Add(Me.GroupBox2)
        '
        'SplitFiles.Panel2
        '
        Me.SplitFiles.Panel2.Controls.Add(Me.BinariETabelleSplitContainer)
        Me.SplitFiles.Size = New System.Drawing.Size(1182, 666)
        Me.SplitFiles.SplitterDistance = 384
        Me.SplitFiles.SplitterWidth = 6
        Me.SplitFiles.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LayoutPercorso)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(384, 666)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "TEXT1"
        Me.GroupBox2.Text = "percorso"
        '
        'LayoutPercorso
        '
        Me.LayoutPercorso.ColumnCount = 1
        Me.LayoutPercorso.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.Controls.Add(Me.indirizzo, 0, 0)
        Me.LayoutPercorso.Controls.Add(Me.TreeDirectoryControl, 0, 1)
        Me.LayoutPercorso.Controls.Add(Me.InfoLabel, 0, 2)
        Me.LayoutPercorso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutPercorso.Location = New System.Drawing.Point(4, 24)
        Me.LayoutPercorso.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.LayoutPercorso.Name = "LayoutPercorso"
        Me.LayoutPercorso.RowCount = 3
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.LayoutPercorso.Size = New System.Drawing.Size(376, 637)
        Me.LayoutPercorso.TabIndex = 0
        '
        'indirizzo
        '
        Me.indirizzo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.indirizzo.Location = New System.Drawing.Point(4, 5)
        Me.indirizzo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.indirizzo.Name = "indirizzo"
        Me.indirizzo.Size = New System.Drawing.Size(368, 28)
        Me.indirizzo.TabIndex = 2
        '
        'TreeDirectoryControl
        '
        Me.TreeDirectoryControl.BackColor = System.Drawing.Color.White
        Me.TreeDirectoryControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDirectoryControl.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.TreeDirectoryControl.ForeColor = System.Drawing.Color.Black
        Me.TreeDirectoryControl.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"
        Me.TreeDirectoryControl.Location = New System.Drawing.Point(4, 43)
        Me.TreeDirectoryControl.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TreeDirectoryControl.Name = "TreeDirectoryControl"
        '
        '
        '
        Me.TreeDirectoryControl.PrimaryGrid.AllowEdit = False
        Me.TreeDirectoryControl.PrimaryGrid.AllowNullCellMerge = False
        Me.TreeDirectoryControl.PrimaryGrid.ColumnHeader.Visible = False
        Me.TreeDirectoryControl.PrimaryGrid.Columns.Add(Me.GetGridColumn())
        Me.TreeDirectoryControl.PrimaryGrid.EnableSelectionBuffering = False
        Me.TreeDirectoryControl.PrimaryGrid.EnterKeySelectsNextRow = False
        Me.TreeDirectoryControl.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.None
        Me.TreeDirectoryControl.PrimaryGrid.KeyboardEditMode = CType(0, DevComponents.DotNetBar.SuperGrid.KeyboardEditMode)
        Me.TreeDirectoryControl.PrimaryGrid.MultiSelect = False
        Me.TreeDirectoryControl.PrimaryGrid.ReadOnly = True
        Me.TreeDirectoryControl.PrimaryGrid.RowDoubleClickBehavior = CType(1, DevComponents.DotNetBar.SuperGrid.RowDoubleClickBehavior)
        Me.TreeDirectoryControl.PrimaryGrid.RowDragBehavior = DevComponents.DotNetBar.SuperGrid.RowDragBehavior.None
        Me.TreeDirectoryControl.PrimaryGrid.ShowColumnHeader = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowRowHeaders = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeButtons = True
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeLines = True
        Me.TreeDirectoryControl.PrimaryGrid.UseAlternateRowStyle = True
        Me.TreeDirectoryControl.Size = New System.Drawing.Size(368, 551)
        Me.TreeDirectoryControl.TabIndex = 3
        Me.TreeDirectoryControl.TabSelection = CType(2, DevComponents.DotNetBar.SuperGrid.TabSelection)
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.Info
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoLabel.Location = New System.Drawing.Point(4, 599)
        Me.InfoLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(368, 38)
        Me.InfoLabel.TabIndex = 4
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BinariETabelleSplitContainer
        '
        Me.BinariETabelleSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BinariETabelleSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.BinariETabelleSplitContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BinariETabelleSplitContainer.Name = "BinariETabelleSplitContainer"
        Me.BinariETabelleSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'BinariETabelleSplitContainer.Panel1
        '
        Me.BinariETabelleSplitContainer.Panel1.Controls.Add(Me.GroupBoxFirmware)
        Me.BinariETabelleSplitContainer.Panel1MinSize = 125
        '
        'BinariETabelleSplitContainer.Panel2
        '
        Me.BinariETabelleSplitContainer.Panel2.Controls.Add(Me.CalibrationSplitContainer)
        Me.BinariETabelleSplitContainer.Size = New System.Drawing.Size(792, 666)
        Me.BinariETabelleSplitContainer.SplitterDistance = 209
        Me.BinariETabelleSplitContainer.SplitterWidth = 6
        Me.BinariETabelleSplitContainer.TabIndex = 0
        '
        'GroupBoxFirmware
        '
        Me.GroupBoxFirmware.Controls.Add(Me.ContenitoreBinari)
        Me.GroupBoxFirmware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxFirmware.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxFirmware.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxFirmware.Name = "GroupBoxFirmware"
        Me.GroupBoxFirmware.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxFirmware.Size = New System.Drawing.Size(792, 209)
        Me.GroupBoxFirmware.TabIndex = 0
        Me.GroupBoxFirmware.TabStop = False
        Me.GroupBoxFirmware.Tag = "TEXT2"
        Me.GroupBoxFirmware.Text = "firmware"
        '
        'ContenitoreBinari
        '
        Me.ContenitoreBinari.ColumnCount = 2
        Me.ContenitoreBinari.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreBinari.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 270.0!))
        Me.ContenitoreBinari.Controls.Add(Me.ComandiBInari, 1, 0)
        Me.ContenitoreBinari.Controls.Add(Me.Panel1, 0, 0)
        Me.ContenitoreBinari.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreBinari.Location = New System.Drawing.Point(4, 24)
        Me.ContenitoreBinari.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ContenitoreBinari.Name = "ContenitoreBinari"
        Me.ContenitoreBinari.RowCount = 1
        Me.ContenitoreBinari.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreBinari.Size = New System.Drawing.Size(784, 180)
        Me.ContenitoreBinari.TabIndex = 0
        '
        'ComandiBInari
        '
        Me.ComandiBInari.Controls.Add(Me.ComandiBINLayout)
        Me.ComandiBInari.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiBInari.Location = New System.Drawing.Point(514, 5)
        Me.ComandiBInari.Margin = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ComandiBInari.Name = "ComandiBInari"
        Me.ComandiBInari.Size = New System.Drawing.Size(270, 170)
        Me.ComandiBInari.TabIndex = 1
        '
        'ComandiBINLayout
        '
        Me.ComandiBINLayout.ColumnCount = 1
        Me.ComandiBINLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ComandiBINLayout.Controls.Add(Me.TrasmettiFirmware, 0, 0)
        Me.ComandiBINLayout.Controls.Add(Me.TrasmettiEntrambi, 0, 2)
        Me.ComandiBINLayout.Controls.Add(Me.SalvaSRecord_B, 0, 4)
        Me.ComandiBINLayout.Controls.Add(Me.SalvaBinNk, 0, 3)
        Me.ComandiBINLayout.Controls.Add(Me.TrasmettiBinario, 0, 1)
        Me.ComandiBINLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiBINLayout.Location = New System.Drawing.Point(0, 0)
        Me.ComandiBINLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ComandiBINLayout.Name = "ComandiBINLayout"
        Me.ComandiBINLayout.RowCount = 5
        Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ComandiBINLayout.Size = New System.Drawing.Size(270, 170)
        Me.ComandiBINLayout.TabIndex = 5
        '
        'TrasmettiFirmware
        '
        Me.TrasmettiFirmware.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.TrasmettiFirmware.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.TrasmettiFirmware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrasmettiFirmware.Location = New System.Drawing.Point(0, 0)
        Me.TrasmettiFirmware.Margin = New System.Windows.Forms.Padding(0)
        Me.TrasmettiFirmware.Name = "TrasmettiFirmware"
        Me.TrasmettiFirmware.Shortcuts.Add(CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F1), DevComponents.DotNetBar.eShortcut))
        Me.TrasmettiFirmware.Size = New System.Drawing.Size(270, 34)
        Me.TrasmettiFirmware.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.TrasmettiFirmware.TabIndex = 0
        Me.TrasmettiFirmware.Tag = "CMD0"
        Me.TrasmettiFirmware.Text = "TrasmettiFirmware"
        '
        'TrasmettiEntrambi
        '
        Me.TrasmettiEntrambi.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.TrasmettiEntrambi.BackColor = System.Drawing.SystemColors.Control
        Me.TrasmettiEntrambi.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.TrasmettiEntrambi.Cursor = System.Windows.Forms.Cursors.Default
        Me.TrasmettiEntrambi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrasmettiEntrambi.Location = New System.Drawing.Point(0, 68)
        Me.TrasmettiEntrambi.Margin = New System.Windows.Forms.Padding(0)
        Me.TrasmettiEntrambi.Name = "TrasmettiEntrambi"
        Me.TrasmettiEntrambi.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TrasmettiEntrambi.Shortcuts.Add(CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F3), DevComponents.DotNetBar.eShortcut))
        Me.TrasmettiEntrambi.Size = New System.Drawing.Size(270, 34)
        Me.TrasmettiEntrambi.TabIndex = 2
        Me.TrasmettiEntrambi.Tag = "CMD2"
        Me.TrasmettiEntrambi.Text = "TrasmettiBinMap"
        '
        'SalvaSRecord_B
        '
        Me.SalvaSRecord_B.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SalvaSRecord_B.BackColor = System.Drawing.SystemColors.Control
        Me.SalvaSRecord_B.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SalvaSRecord_B.Cursor = System.Windows.Forms.Cursors.Default
        Me.SalvaSRecord_B.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SalvaSRecord_B.Location = New System.Drawing.Point(0, 136)
        Me.SalvaSRecord_B.Margin = New System.Windows.Forms.Padding(0)
        Me.SalvaSRecord_B.Name = "SalvaSRecord_B"
        Me.SalvaSRecord_B.Size = New System.Drawing.Size(270, 34)
        Me.SalvaSRecord_B.TabIndex = 4
        Me.SalvaSRecord_B.Tag = "CMD7"
        Me.SalvaSRecord_B.Text = "srb"
        Me.SalvaSRecord_B.Visible = False
        '
        'SalvaBinNk
        '
        Me.SalvaBinNk.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SalvaBinNk.BackColor = System.Drawing.SystemColors.Control
        Me.SalvaBinNk.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SalvaBinNk.Cursor = System.Windows.Forms.Cursors.Default
        Me.SalvaBinNk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SalvaBinNk.Location = New System.Drawing.Point(0, 102)
        Me.SalvaBinNk.Margin = New System.Windows.Forms.Padding(0)
        Me.SalvaBinNk.Name = "SalvaBinNk"
        Me.SalvaBinNk.Size = New System.Drawing.Size(270, 34)
        Me.SalvaBinNk.TabIndex = 3
        Me.SalvaBinNk.Tag = "CMD4"
        Me.SalvaBinNk.Text = "SalvaBinNk"
        Me.SalvaBinNk.Visible = False
        '
        'TrasmettiBinario
        '
        Me.TrasmettiBinario.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.TrasmettiBinario.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.TrasmettiBinario.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrasmettiBinario.Location = New System.Drawing.Point(0, 34)
        Me.TrasmettiBinario.Margin = New System.Windows.Forms.Padding(0)
        Me.TrasmettiBinario.Name = "TrasmettiBinario"
        Me.TrasmettiBinario.Shortcuts.Add(CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F2), DevComponents.DotNetBar.eShortcut))
        Me.TrasmettiBinario.Size = New System.Drawing.Size(270, 34)
        Me.TrasmettiBinario.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.TrasmettiBinario.TabIndex = 1
        Me.TrasmettiBinario.Tag = "CMD6"
        Me.TrasmettiBinario.Text = "TrasmettiBinario"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ListaBin)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(4, 5)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(506, 170)
        Me.Panel1.TabIndex = 0
        '
        'ListaBin
        '
        Me.ListaBin.AllowUserToAddRows = False
        Me.ListaBin.AllowUserToDeleteRows = False
        Me.ListaBin.AllowUserToResizeRows = False
        Me.ListaBin.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaBin.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaBin.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ListaBin.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaBin.Location = New System.Drawing.Point(0, 0)
        Me.ListaBin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaBin.Name = "ListaBin"
        Me.ListaBin.ReadOnly = True
        Me.ListaBin.RowHeadersVisible = False
        Me.ListaBin.RowHeadersWidth = 51
        Me.ListaBin.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaBin.Size = New System.Drawing.Size(506, 170)
        Me.ListaBin.StandardTab = True
        Me.ListaBin.TabIndex = 0
        Me.ListaBin.Tag = "MI_BinaryFiles_T"
        '
        'CalibrationSplitContainer
        '
        Me.CalibrationSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.CalibrationSplitContainer.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CalibrationSplitContainer.Name = "CalibrationSplitContainer"
        Me.CalibrationSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'CalibrationSplitContainer.Panel1
        '
        Me.CalibrationSplitContainer.Panel1.Controls.Add(Me.GeneralCalibrationGroupBox)
        '
        'CalibrationSplitContainer.Panel2
        '
        Me.CalibrationSplitContainer.Panel2.Controls.Add(Me.SetupCalibrationGroupBox)
        Me.CalibrationSplitContainer.Size = New System.Drawing.Size(792, 451)
        Me.CalibrationSplitContainer.SplitterDistance = 261
        Me.CalibrationSplitContainer.SplitterWidth = 6
        Me.CalibrationSplitContainer.TabIndex = 1
        '
        'GeneralCalibrationGroupBox
        '
        Me.GeneralCalibrationGroupBox.Controls.Add(Me.ContenitoreTabelleGenerale)
        Me.GeneralCalibrationGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneralCalibrationGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.GeneralCalibrationGroupBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GeneralCalibrationGroupBox.Name = "GeneralCalibrationGroupBox"
        Me.GeneralCalibrationGroupBox.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GeneralCalibrationGroupBox.Size = New System.Drawing.Size(792, 261)
        Me.GeneralCalibrationGroupBox.TabIndex = 0
        Me.GeneralCalibrationGroupBox.TabStop = False
        Me.GeneralCalibrationGroupBox.Tag = "TEXT3"
        Me.GeneralCalibrationGroupBox.Text = "calibrazioni"
        '
        'ContenitoreTabelleGenerale
        '
        Me.ContenitoreTabelleGenerale.ColumnCount = 2
        Me.ContenitoreTabelleGenerale.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreTabelleGenerale.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 270.0!))
        Me.ContenitoreTabelleGenerale.Controls.Add(Me.ComandiTabelle, 1, 0)
        Me.ContenitoreTabelleGenerale.Controls.Add(Me.TabelleEDestinazioni, 0, 0)
        Me.ContenitoreTabelleGenerale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreTabelleGenerale.Location = New System.Drawing.Point(4, 24)
        Me.ContenitoreTabelleGenerale.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ContenitoreTabelleGenerale.Name = "ContenitoreTabelleGenerale"
        Me.ContenitoreTabelleGenerale.RowCount = 1
        Me.ContenitoreTabelleGenerale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreTabelleGenerale.Size = New System.Drawing.Size(784, 232)
        Me.ContenitoreTabelleGenerale.TabIndex = 0
        '
        'ComandiTabelle
        '
        Me.ComandiTabelle.Controls.Add(Me.ComandiTabLayout)
        Me.ComandiTabelle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiTabelle.Location = New System.Drawing.Point(514, 5)
        Me.ComandiTabelle.Margin = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ComandiTabelle.Name = "ComandiTabelle"
        Me.ComandiTabelle.Size = New System.Drawing.Size(270, 222)
        Me.ComandiTabelle.TabIndex = 1
        '
        'ComandiTabLayout
        '
        Me.ComandiTabLayout.ColumnCount = 1
        Me.ComandiTabLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ComandiTabLayout.Controls.Add(Me.SendGeneralCalibration, 0, 0)
        Me.ComandiTabLayout.Controls.Add(Me.SaveGeneralCalibrationSRecord, 0, 2)
        Me.ComandiTabLayout.Controls.Add(Me.SaveGeneralCalibrationNK, 0, 1)
        Me.ComandiTabLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiTabLayout.Location = New System.Drawing.Point(0, 0)
        Me.ComandiTabLayout.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComandiTabLayout.Name = "ComandiTabLayout"
        Me.ComandiTabLayout.RowCount = 3
        Me.ComandiTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ComandiTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ComandiTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ComandiTabLayout.Size = New System.Drawing.Size(270, 222)
        Me.ComandiTabLayout.TabIndex = 3
        '
        'SendGeneralCalibration
        '
        Me.SendGeneralCalibration.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SendGeneralCalibration.BackColor = System.Drawing.SystemColors.Control
        Me.SendGeneralCalibration.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SendGeneralCalibration.Cursor = System.Windows.Forms.Cursors.Default
        Me.SendGeneralCalibration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendGeneralCalibration.Location = New System.Drawing.Point(0, 0)
        Me.SendGeneralCalibration.Margin = New System.Windows.Forms.Padding(0)
        Me.SendGeneralCalibration.Name = "SendGeneralCalibration"
        Me.SendGeneralCalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SendGeneralCalibration.Shortcuts.Add(CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), DevComponents.DotNetBar.eShortcut))
        Me.SendGeneralCalibration.Size = New System.Drawing.Size(270, 74)
        Me.SendGeneralCalibration.TabIndex = 0
        Me.SendGeneralCalibration.Tag = "CMD1"
        Me.SendGeneralCalibration.Text = "Trasmetti cal main"
        Me.SendGeneralCalibration.Visible = False
        '
        'SaveGeneralCalibrationSRecord
        '
        Me.SaveGeneralCalibrationSRecord.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveGeneralCalibrationSRecord.BackColor = System.Drawing.SystemColors.Control
        Me.SaveGeneralCalibrationSRecord.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SaveGeneralCalibrationSRecord.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveGeneralCalibrationSRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveGeneralCalibrationSRecord.Location = New System.Drawing.Point(0, 148)
        Me.SaveGeneralCalibrationSRecord.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveGeneralCalibrationSRecord.Name = "SaveGeneralCalibrationSRecord"
        Me.SaveGeneralCalibrationSRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveGeneralCalibrationSRecord.Size = New System.Drawing.Size(270, 74)
        Me.SaveGeneralCalibrationSRecord.TabIndex = 2
        Me.SaveGeneralCalibrationSRecord.Tag = "CMD8"
        Me.SaveGeneralCalibrationSRecord.Text = "src"
        Me.SaveGeneralCalibrationSRecord.Visible = False
        '
        'SaveGeneralCalibrationNK
        '
        Me.SaveGeneralCalibrationNK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveGeneralCalibrationNK.BackColor = System.Drawing.SystemColors.Control
        Me.SaveGeneralCalibrationNK.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SaveGeneralCalibrationNK.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveGeneralCalibrationNK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveGeneralCalibrationNK.Location = New System.Drawing.Point(0, 74)
        Me.SaveGeneralCalibrationNK.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveGeneralCalibrationNK.Name = "SaveGeneralCalibrationNK"
        Me.SaveGeneralCalibrationNK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveGeneralCalibrationNK.Size = New System.Drawing.Size(270, 74)
        Me.SaveGeneralCalibrationNK.TabIndex = 1
        Me.SaveGeneralCalibrationNK.Tag = "CMD5"
        Me.SaveGeneralCalibrationNK.Text = "Save cal Nk"
        Me.SaveGeneralCalibrationNK.Visible = False
        '
        'TabelleEDestinazioni
        '
        Me.TabelleEDestinazioni.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabelleEDestinazioni.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.TabelleEDestinazioni.Location = New System.Drawing.Point(4, 5)
        Me.TabelleEDestinazioni.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabelleEDestinazioni.Name = "TabelleEDestinazioni"
        Me.TabelleEDestinazioni.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'TabelleEDestinazioni.Panel1
        '
        Me.TabelleEDestinazioni.Panel1.Controls.Add(Me.GeneralTargetCalibrationListGroupBox)
        Me.TabelleEDestinazioni.Panel1MinSize = 70
        '
        'TabelleEDestinazioni.Panel2
        '
        Me.TabelleEDestinazioni.Panel2.Controls.Add(Me.GeneralCalibrationList)
        Me.TabelleEDestinazioni.Size = New System.Drawing.Size(506, 222)
        Me.TabelleEDestinazioni.SplitterDistance = 70
        Me.TabelleEDestinazioni.SplitterWidth = 6
        Me.TabelleEDestinazioni.TabIndex = 0
        '
        'GeneralTargetCalibrationListGroupBox
        '
        Me.GeneralTargetCalibrationListGroupBox.Controls.Add(Me.GeneralTargetCalibrationList)
        Me.GeneralTargetCalibrationListGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneralTargetCalibrationListGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.GeneralTargetCalibrationListGroupBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GeneralTargetCalibrationListGroupBox.Name = "GeneralTargetCalibrationListGroupBox"
        Me.GeneralTargetCalibrationListGroupBox.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GeneralTargetCalibrationListGroupBox.Size = New System.Drawing.Size(506, 70)
        Me.GeneralTargetCalibrationListGroupBox.TabIndex = 0
        Me.GeneralTargetCalibrationListGroupBox.TabStop = False
        Me.GeneralTargetCalibrationListGroupBox.Tag = "TEXT4"
        Me.GeneralTargetCalibrationListGroupBox.Text = "listadesttab"
        '
        'GeneralTargetCalibrationList
        '
        Me.GeneralTargetCalibrationList.BackColor = System.Drawing.SystemColors.Window
        Me.GeneralTargetCalibrationList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GeneralTargetCalibrationList.CheckOnClick = True
        Me.GeneralTargetCalibrationList.Cursor = System.Windows.Forms.Cursors.Default
        Me.GeneralTargetCalibrationList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneralTargetCalibrationList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GeneralTargetCalibrationList.Location = New System.Drawing.Point(4, 24)
        Me.GeneralTargetCalibrationList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GeneralTargetCalibrationList.Name = "GeneralTargetCalibrationList"
        Me.GeneralTargetCalibrationList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GeneralTargetCalibrationList.Size = New System.Drawing.Size(498, 41)
        Me.GeneralTargetCalibrationList.TabIndex = 0
        '
        'GeneralCalibrationList
        '
        Me.GeneralCalibrationList.AllowUserToAddRows = False
        Me.GeneralCalibrationList.AllowUserToDeleteRows = False
        Me.GeneralCalibrationList.AllowUserToResizeRows = False
        Me.GeneralCalibrationList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GeneralCalibrationList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.GeneralCalibrationList.BackgroundColor = System.Drawing.SystemColors.Window
        Me.GeneralCalibrationList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GeneralCalibrationList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneralCalibrationList.Location = New System.Drawing.Point(0, 0)
        Me.GeneralCalibrationList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GeneralCalibrationList.Name = "GeneralCalibrationList"
        Me.GeneralCalibrationList.ReadOnly = True
        Me.GeneralCalibrationList.RowHeadersVisible = False
        Me.GeneralCalibrationList.RowHeadersWidth = 51
        Me.GeneralCalibrationList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GeneralCalibrationList.Size = New System.Drawing.Size(506, 146)
        Me.GeneralCalibrationList.StandardTab = True
        Me.GeneralCalibrationList.TabIndex = 0
        Me.GeneralCalibrationList.Tag = "0"
        '
        'SetupCalibrationGroupBox
        '
        Me.SetupCalibrationGroupBox.Controls.Add(Me.ContenitoreCalibrazioniSetup)
        Me.SetupCalibrationGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SetupCalibrationGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.SetupCalibrationGroupBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SetupCalibrationGroupBox.Name = "SetupCalibrationGroupBox"
        Me.SetupCalibrationGroupBox.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SetupCalibrationGroupBox.Size = New System.Drawing.Size(792, 184)
        Me.SetupCalibrationGroupBox.TabIndex = 1
        Me.SetupCalibrationGroupBox.TabStop = False
        Me.SetupCalibrationGroupBox.Tag = "TEXT31"
        Me.SetupCalibrationGroupBox.Text = "calibrazioni configurazione"
        '
        'ContenitoreCalibrazioniSetup
        '
        Me.ContenitoreCalibrazioniSetup.ColumnCount = 2
        Me.ContenitoreCalibrazioniSetup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCalibrazioniSetup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 270.0!))
        Me.ContenitoreCalibrazioniSetup.Controls.Add(Me.SetupCalibrationList, 0, 0)
        Me.ContenitoreCalibrazioniSetup.Controls.Add(Me.ComandiSetupTab, 1, 0)
        Me.ContenitoreCalibrazioniSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreCalibrazioniSetup.Location = New System.Drawing.Point(4, 24)
        Me.ContenitoreCalibrazioniSetup.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ContenitoreCalibrazioniSetup.Name = "ContenitoreCalibrazioniSetup"
        Me.ContenitoreCalibrazioniSetup.RowCount = 1
        Me.ContenitoreCalibrazioniSetup.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCalibrazioniSetup.Size = New System.Drawing.Size(784, 155)
        Me.ContenitoreCalibrazioniSetup.TabIndex = 0
        '
        'SetupCalibrationList
        '
        Me.SetupCalibrationList.AllowUserToAddRows = False
        Me.SetupCalibrationList.AllowUserToDeleteRows = False
        Me.SetupCalibrationList.AllowUserToResizeRows = False
        Me.SetupCalibrationList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SetupCalibrationList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.SetupCalibrationList.BackgroundColor = System.Drawing.SystemColors.Window
        Me.SetupCalibrationList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SetupCalibrationList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SetupCalibrationList.Location = New System.Drawing.Point(4, 5)
        Me.SetupCalibrationList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SetupCalibrationList.Name = "SetupCalibrationList"
        Me.SetupCalibrationList.ReadOnly = True
        Me.SetupCalibrationList.RowHeadersVisible = False
        Me.SetupCalibrationList.RowHeadersWidth = 51
        Me.SetupCalibrationList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SetupCalibrationList.Size = New System.Drawing.Size(506, 145)
        Me.SetupCalibrationList.StandardTab = True
        Me.SetupCalibrationList.TabIndex = 0
        Me.SetupCalibrationList.Tag = "0"
        '
        'ComandiSetupTab
        '
        Me.ComandiSetupTab.Controls.Add(Me.ComandiSetupTabLayout)
        Me.ComandiSetupTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiSetupTab.Location = New System.Drawing.Point(514, 5)
        Me.ComandiSetupTab.Margin = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ComandiSetupTab.Name = "ComandiSetupTab"
        Me.ComandiSetupTab.Size = New System.Drawing.Size(270, 145)
        Me.ComandiSetupTab.TabIndex = 1
        '
        'ComandiSetupTabLayout
        '
        Me.ComandiSetupTabLayout.ColumnCount = 1
        Me.ComandiSetupTabLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ComandiSetupTabLayout.Controls.Add(Me.SendSetupCalibration, 0, 0)
        Me.ComandiSetupTabLayout.Controls.Add(Me.SaveSetupCalibrationSRecord, 0, 2)
        Me.ComandiSetupTabLayout.Controls.Add(Me.SaveSetupCalibrationNK, 0, 1)
        Me.ComandiSetupTabLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiSetupTabLayout.Location = New System.Drawing.Point(0, 0)
        Me.ComandiSetupTabLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ComandiSetupTabLayout.Name = "ComandiSetupTabLayout"
        Me.ComandiSetupTabLayout.RowCount = 3
        Me.ComandiSetupTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ComandiSetupTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ComandiSetupTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ComandiSetupTabLayout.Size = New System.Drawing.Size(270, 145)
        Me.ComandiSetupTabLayout.TabIndex = 3
        '
        'SendSetupCalibration
        '
        Me.SendSetupCalibration.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SendSetupCalibration.BackColor = System.Drawing.SystemColors.Control
        Me.SendSetupCalibration.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SendSetupCalibration.Cursor = System.Windows.Forms.Cursors.Default
        Me.SendSetupCalibration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendSetupCalibration.Location = New System.Drawing.Point(0, 0)
        Me.SendSetupCalibration.Margin = New System.Windows.Forms.Padding(0)
        Me.SendSetupCalibration.Name = "SendSetupCalibration"
        Me.SendSetupCalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SendSetupCalibration.Shortcuts.Add(CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F5), DevComponents.DotNetBar.eShortcut))
        Me.SendSetupCalibration.Size = New System.Drawing.Size(270, 48)
        Me.SendSetupCalibration.TabIndex = 0
        Me.SendSetupCalibration.Tag = "CMD1"
        Me.SendSetupCalibration.Text = "Trasmetti cal setup"
        Me.SendSetupCalibration.Visible = False
        '
        'SaveSetupCalibrationSRecord
        '
        Me.SaveSetupCalibrationSRecord.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveSetupCalibrationSRecord.BackColor = System.Drawing.SystemColors.Control
        Me.SaveSetupCalibrationSRecord.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SaveSetupCalibrationSRecord.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveSetupCalibrationSRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveSetupCalibrationSRecord.Location = New System.Drawing.Point(0, 96)
        Me.SaveSetupCalibrationSRecord.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveSetupCalibrationSRecord.Name = "SaveSetupCalibrationSRecord"
        Me.SaveSetupCalibrationSRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveSetupCalibrationSRecord.Size = New System.Drawing.Size(270, 49)
        Me.SaveSetupCalibrationSRecord.TabIndex = 2
        Me.SaveSetupCalibrationSRecord.Tag = "CMD8"
        Me.SaveSetupCalibrationSRecord.Text = "src"
        Me.SaveSetupCalibrationSRecord.Visible = False
        '
        'SaveSetupCalibrationNK
        '
        Me.SaveSetupCalibrationNK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveSetupCalibrationNK.BackColor = System.Drawing.SystemColors.Control
        Me.SaveSetupCalibrationNK.ColorTable = CType(3, DevComponents.DotNetBar.eButtonColor)
        Me.SaveSetupCalibrationNK.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveSetupCalibrationNK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveSetupCalibrationNK.Location = New System.Drawing.Point(0, 48)
        Me.SaveSetupCalibrationNK.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveSetupCalibrationNK.Name = "SaveSetupCalibrationNK"
        Me.SaveSetupCalibrationNK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveSetupCalibrationNK.Size = New System.Drawing.Size(270, 48)
        Me.SaveSetupCalibrationNK.TabIndex = 1
        Me.SaveSetupCalibrationNK.Tag = "CMD5"
        Me.SaveSetupCalibrationNK.Text = "Save Setup NK"
        Me.SaveSetupCalibrationNK.Visible = False
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.info, 0, 1)
        Me.MainLayout.Controls.Add(Me.MainContainer, 0, 0)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.MainLayout.Size = New System.Drawing.Size(1190, 843)
        Me.MainLayout.TabIndex = 0
        '
        'info
        '
        Me.info.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.info.Location = New System.Drawing.Point(0, 821)
        Me.info.Name = "info"
        Me.info.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.info.ShowItemToolTips = True
        Me.info.Size = New System.Drawing.Size(1190, 22)
        Me.info.SizingGrip = False
        Me.info.TabIndex = 20
        Me.info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
        Me.GetSecondTimer().Enabled = True
        Me.GetSecondTimer().Interval = 500
        '
        'frmTrasTable
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.MainLayout)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmTrasTable"
        Me.Size = New System.Drawing.Size(1190, 843)
        Me.MainContainer.Panel1.ResumeLayout(False)
        Me.MainContainer.Panel2.ResumeLayout(False)
        CType(Me.MainContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainContainer.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitFiles.Panel1.ResumeLayout(False)
        Me.SplitFiles.Panel2.ResumeLayout(False)
        CType(Me.SplitFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitFiles.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.LayoutPercorso.ResumeLayout(False)
        Me.LayoutPercorso.PerformLayout()
        Me.BinariETabelleSplitContainer.Panel1.ResumeLayout(False)
        Me.BinariETabelleSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.BinariETabelleSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BinariETabelleSplitContainer.ResumeLayout(False)
        Me.GroupBoxFirmware.ResumeLayout(False)
        Me.ContenitoreBinari.ResumeLayout(False)
        Me.ComandiBInari.ResumeLayout(False)
        Me.ComandiBINLayout.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.ListaBin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CalibrationSplitContainer.Panel1.ResumeLayout(False)
        Me.CalibrationSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.CalibrationSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CalibrationSplitContainer.ResumeLayout(False)
        Me.GeneralCalibrationGroupBox.ResumeLayout(False)
        Me.ContenitoreTabelleGenerale.ResumeLayout(False)
        Me.ComandiTabelle.ResumeLayout(False)
        Me.ComandiTabLayout.ResumeLayout(False)
        Me.TabelleEDestinazioni.Panel1.ResumeLayout(False)
        Me.TabelleEDestinazioni.Panel2.ResumeLayout(False)
        CType(Me.TabelleEDestinazioni, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabelleEDestinazioni.ResumeLayout(False)
        Me.GeneralTargetCalibrationListGroupBox.ResumeLayout(False)
        CType(Me.GeneralCalibrationList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SetupCalibrationGroupBox.ResumeLayout(False)
        Me.ContenitoreCalibrazioniSetup.ResumeLayout(False)
        CType(Me.SetupCalibrationList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ComandiSetupTab.ResumeLayout(False)
        Me.ComandiSetupTabLayout.ResumeLayout(False)
        Me.MainLayout.ResumeLayout(False)
        Me.MainLayout.PerformLayout()
        Me.info.ResumeLayout(False)
        Me.info.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
