Namespace Asap3
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Asap3MainForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Asap3MainForm))
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip
        Me.SBL_IP = New System.Windows.Forms.ToolStripStatusLabel
        Me.asap3comm = New System.Windows.Forms.ToolStripStatusLabel
        Me.ConnectionDetails = New System.Windows.Forms.ToolStripStatusLabel
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.MainToolStripDev = New DevComponents.DotNetBar.Bar
        Me.StartWithCurrentDeviceButton = New DevComponents.DotNetBar.ButtonItem
        Me.SelectDeviceAndStartButton = New DevComponents.DotNetBar.ButtonItem
        Me.StopButton = New DevComponents.DotNetBar.ButtonItem
        Me.CommunicationLine = New DevComponents.DotNetBar.ButtonItem
        Me.SettingsMenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.AboutM = New DevComponents.DotNetBar.ButtonItem
        Me.Separator1 = New DevComponents.DotNetBar.Separator
        Me.Separator2 = New DevComponents.DotNetBar.Separator
        Me.TickTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel
        Me.MainStatusStrip.SuspendLayout()
        CType(Me.MainToolStripDev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainTableLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBL_IP, Me.asap3comm, Me.ConnectionDetails})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 552)
        Me.MainStatusStrip.Name = "MainStatusStrip"
        Me.MainStatusStrip.Size = New System.Drawing.Size(784, 32)
        Me.MainStatusStrip.TabIndex = 0
        Me.MainStatusStrip.Text = "StatusStrip1"
        '
        'SBL_IP
        '
        Me.SBL_IP.LinkColor = System.Drawing.Color.White
        Me.SBL_IP.Name = "SBL_IP"
        Me.SBL_IP.Size = New System.Drawing.Size(19, 25)
        Me.SBL_IP.Text = "-"
        '
        'asap3comm
        '
        Me.asap3comm.LinkColor = System.Drawing.Color.White
        Me.asap3comm.Name = "asap3comm"
        Me.asap3comm.Size = New System.Drawing.Size(19, 25)
        Me.asap3comm.Text = "-"
        '
        'ConnectionDetails
        '
        Me.ConnectionDetails.LinkColor = System.Drawing.Color.White
        Me.ConnectionDetails.Name = "ConnectionDetails"
        Me.ConnectionDetails.Size = New System.Drawing.Size(19, 25)
        Me.ConnectionDetails.Text = "-"
        '
        'MainPanel
        '
        Me.MainPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(3, 38)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(778, 511)
        Me.MainPanel.TabIndex = 2
        Me.MainPanel.Visible = False
        '
        'MainToolStripDev
        '
        Me.MainToolStripDev.CanAutoHide = False
        Me.MainToolStripDev.CanCustomize = False
        Me.MainToolStripDev.CanDockBottom = False
        Me.MainToolStripDev.CanDockLeft = False
        Me.MainToolStripDev.CanDockRight = False
        Me.MainToolStripDev.CanDockTab = False
        Me.MainToolStripDev.CanDockTop = False
        Me.MainToolStripDev.CanMaximizeFloating = False
        Me.MainToolStripDev.CanMove = False
        Me.MainToolStripDev.CanReorderTabs = False
        Me.MainToolStripDev.CanUndock = False
        '
        '
        '
        Me.MainToolStripDev.ColorScheme.BarBackground = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.ItemExpandedBackground = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.MenuSide = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.MenuUnusedSide = System.Drawing.Color.White
        Me.MainToolStripDev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainToolStripDev.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.MainToolStripDev.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.Nothing
        Me.MainToolStripDev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.MainToolStripDev.IsMaximized = False
        Me.MainToolStripDev.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.StartWithCurrentDeviceButton, Me.SelectDeviceAndStartButton, Me.StopButton, Me.CommunicationLine, Me.SettingsMenu2, Me.AboutM})
        Me.MainToolStripDev.ItemSpacing = 5
        Me.MainToolStripDev.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStripDev.Margin = New System.Windows.Forms.Padding(0)
        Me.MainToolStripDev.Name = "MainToolStripDev"
        Me.MainToolStripDev.Size = New System.Drawing.Size(784, 27)
        Me.MainToolStripDev.Stretch = True
        Me.MainToolStripDev.TabIndex = 1
        Me.MainToolStripDev.TabStop = False
        '
        'StartWithCurrentDeviceButton
        '
        Me.StartWithCurrentDeviceButton.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.StartWithCurrentDeviceButton.Enabled = False
        Me.StartWithCurrentDeviceButton.Image = CType(resources.GetObject("StartWithCurrentDeviceButton.Image"), System.Drawing.Image)
        Me.StartWithCurrentDeviceButton.Name = "StartWithCurrentDeviceButton"
        Me.StartWithCurrentDeviceButton.Text = "start with device: x"
        '
        'SelectDeviceAndStartButton
        '
        Me.SelectDeviceAndStartButton.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.SelectDeviceAndStartButton.Enabled = False
        Me.SelectDeviceAndStartButton.Image = CType(resources.GetObject("SelectDeviceAndStartButton.Image"), System.Drawing.Image)
        Me.SelectDeviceAndStartButton.Name = "SelectDeviceAndStartButton"
        Me.SelectDeviceAndStartButton.Text = "select device and start"
        '
        'StopButton
        '
        Me.StopButton.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.StopButton.Enabled = False
        Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Text = "stop"
        '
        'CommunicationLine
        '
        Me.CommunicationLine.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.Image
        Me.CommunicationLine.Image = My.Resources.semafororosso16x16
        Me.CommunicationLine.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.CommunicationLine.Name = "CommunicationLine"
        Me.CommunicationLine.Visible = False
        '
        'SettingsMenu2
        '
        Me.SettingsMenu2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.Image
        Me.SettingsMenu2.Image = My.Resources.gear_16
        Me.SettingsMenu2.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.SettingsMenu2.Name = "SettingsMenu2"
        '
        'AboutM
        '
        Me.AboutM.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.Image
        Me.AboutM.Image = My.Resources.info
        Me.AboutM.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.AboutM.Name = "AboutM"
        '
        'Separator1
        '
        Me.Separator1.FixedSize = New System.Drawing.Size(3, 16)
        Me.Separator1.Name = "Separator1"
        '
        'Separator2
        '
        Me.Separator2.FixedSize = New System.Drawing.Size(3, 16)
        Me.Separator2.Name = "Separator2"
        '
        'TickTimer
        '
        Me.TickTimer.Interval = 15
        '
        'MainTableLayout
        '
        Me.MainTableLayout.ColumnCount = 1
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.Controls.Add(Me.MainToolStripDev, 0, 0)
        Me.MainTableLayout.Controls.Add(Me.MainPanel, 0, 1)
        Me.MainTableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTableLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainTableLayout.Name = "MainTableLayout"
        Me.MainTableLayout.RowCount = 2
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.Size = New System.Drawing.Size(784, 552)
        Me.MainTableLayout.TabIndex = 103
        '
        'Asap3MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(784, 584)
        Me.Controls.Add(Me.MainTableLayout)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(450, 450)
        Me.Name = "Asap3MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Northwind ASAP3"
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        CType(Me.MainToolStripDev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainTableLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents MainToolStripDev As DevComponents.DotNetBar.Bar
    Friend WithEvents SettingsMenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents AboutM As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents StartWithCurrentDeviceButton As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SBL_IP As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents asap3comm As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TickTimer As System.Windows.Forms.Timer
    Friend WithEvents ConnectionDetails As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SelectDeviceAndStartButton As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents StopButton As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents CommunicationLine As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Separator1 As DevComponents.DotNetBar.Separator
    Friend WithEvents Separator2 As DevComponents.DotNetBar.Separator
End Class
End Namespace
