Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeneralCalibrationSendControl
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
        Me.ContenitoreTabelleGenerale.SuspendLayout()
        Me.ComandiTabelle.SuspendLayout()
        Me.ComandiTabLayout.SuspendLayout()
        CType(Me.TabelleEDestinazioni, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabelleEDestinazioni.Panel1.SuspendLayout()
        Me.TabelleEDestinazioni.Panel2.SuspendLayout()
        Me.TabelleEDestinazioni.SuspendLayout()
        Me.GeneralTargetCalibrationListGroupBox.SuspendLayout()
        CType(Me.GeneralCalibrationList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContenitoreTabelleGenerale
        '
        Me.ContenitoreTabelleGenerale.ColumnCount = 2
        Me.ContenitoreTabelleGenerale.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreTabelleGenerale.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 144.0!))
        Me.ContenitoreTabelleGenerale.Controls.Add(Me.ComandiTabelle, 1, 0)
        Me.ContenitoreTabelleGenerale.Controls.Add(Me.TabelleEDestinazioni, 0, 0)
        Me.ContenitoreTabelleGenerale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreTabelleGenerale.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreTabelleGenerale.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ContenitoreTabelleGenerale.Name = "ContenitoreTabelleGenerale"
        Me.ContenitoreTabelleGenerale.RowCount = 1
        Me.ContenitoreTabelleGenerale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreTabelleGenerale.Size = New System.Drawing.Size(974, 642)
        Me.ContenitoreTabelleGenerale.TabIndex = 1
        '
        'ComandiTabelle
        '
        Me.ComandiTabelle.Controls.Add(Me.ComandiTabLayout)
        Me.ComandiTabelle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComandiTabelle.Location = New System.Drawing.Point(830, 5)
        Me.ComandiTabelle.Margin = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ComandiTabelle.Name = "ComandiTabelle"
        Me.ComandiTabelle.Size = New System.Drawing.Size(144, 632)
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
        Me.ComandiTabLayout.Size = New System.Drawing.Size(144, 632)
        Me.ComandiTabLayout.TabIndex = 3
        '
        'SendGeneralCalibration
        '
        Me.SendGeneralCalibration.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SendGeneralCalibration.BackColor = System.Drawing.SystemColors.Control
        Me.SendGeneralCalibration.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.SendGeneralCalibration.Cursor = System.Windows.Forms.Cursors.Default
        Me.SendGeneralCalibration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendGeneralCalibration.Location = New System.Drawing.Point(0, 0)
        Me.SendGeneralCalibration.Margin = New System.Windows.Forms.Padding(0)
        Me.SendGeneralCalibration.Name = "SendGeneralCalibration"
        Me.SendGeneralCalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SendGeneralCalibration.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.AltF4)
        Me.SendGeneralCalibration.Size = New System.Drawing.Size(144, 210)
        Me.SendGeneralCalibration.TabIndex = 0
        Me.SendGeneralCalibration.Tag = "CMD1"
        Me.SendGeneralCalibration.Text = "Send gen cal"
        Me.SendGeneralCalibration.Visible = False
        '
        'SaveGeneralCalibrationSRecord
        '
        Me.SaveGeneralCalibrationSRecord.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveGeneralCalibrationSRecord.BackColor = System.Drawing.SystemColors.Control
        Me.SaveGeneralCalibrationSRecord.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.SaveGeneralCalibrationSRecord.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveGeneralCalibrationSRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveGeneralCalibrationSRecord.Location = New System.Drawing.Point(0, 420)
        Me.SaveGeneralCalibrationSRecord.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveGeneralCalibrationSRecord.Name = "SaveGeneralCalibrationSRecord"
        Me.SaveGeneralCalibrationSRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveGeneralCalibrationSRecord.Size = New System.Drawing.Size(144, 212)
        Me.SaveGeneralCalibrationSRecord.TabIndex = 2
        Me.SaveGeneralCalibrationSRecord.Tag = "CMD8"
        Me.SaveGeneralCalibrationSRecord.Text = "src"
        Me.SaveGeneralCalibrationSRecord.Visible = False
        '
        'SaveGeneralCalibrationNK
        '
        Me.SaveGeneralCalibrationNK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveGeneralCalibrationNK.BackColor = System.Drawing.SystemColors.Control
        Me.SaveGeneralCalibrationNK.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.SaveGeneralCalibrationNK.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveGeneralCalibrationNK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SaveGeneralCalibrationNK.Location = New System.Drawing.Point(0, 210)
        Me.SaveGeneralCalibrationNK.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveGeneralCalibrationNK.Name = "SaveGeneralCalibrationNK"
        Me.SaveGeneralCalibrationNK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SaveGeneralCalibrationNK.Size = New System.Drawing.Size(144, 210)
        Me.SaveGeneralCalibrationNK.TabIndex = 1
        Me.SaveGeneralCalibrationNK.Tag = "CMD5"
        Me.SaveGeneralCalibrationNK.Text = "Save gen cal Nk"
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
        Me.TabelleEDestinazioni.Size = New System.Drawing.Size(822, 632)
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
        Me.GeneralTargetCalibrationListGroupBox.Size = New System.Drawing.Size(822, 70)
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
        Me.GeneralTargetCalibrationList.Size = New System.Drawing.Size(814, 41)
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
        Me.GeneralCalibrationList.Size = New System.Drawing.Size(822, 556)
        Me.GeneralCalibrationList.StandardTab = True
        Me.GeneralCalibrationList.TabIndex = 0
        Me.GeneralCalibrationList.Tag = "0"
        '
        'GeneralCalibrationSendControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ContenitoreTabelleGenerale)
        Me.Name = "GeneralCalibrationSendControl"
        Me.Size = New System.Drawing.Size(974, 642)
        Me.ContenitoreTabelleGenerale.ResumeLayout(False)
        Me.ComandiTabelle.ResumeLayout(False)
        Me.ComandiTabLayout.ResumeLayout(False)
        Me.TabelleEDestinazioni.Panel1.ResumeLayout(False)
        Me.TabelleEDestinazioni.Panel2.ResumeLayout(False)
        CType(Me.TabelleEDestinazioni, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabelleEDestinazioni.ResumeLayout(False)
        Me.GeneralTargetCalibrationListGroupBox.ResumeLayout(False)
        CType(Me.GeneralCalibrationList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContenitoreTabelleGenerale As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiTabelle As System.Windows.Forms.Panel
    Friend WithEvents ComandiTabLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents SendGeneralCalibration As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveGeneralCalibrationSRecord As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveGeneralCalibrationNK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TabelleEDestinazioni As System.Windows.Forms.SplitContainer
    Friend WithEvents GeneralTargetCalibrationListGroupBox As GroupBox
    Public WithEvents GeneralTargetCalibrationList As CheckedListBox
    Friend WithEvents GeneralCalibrationList As DataGridView
End Class
End Namespace
