Imports System.ComponentModel

Namespace BitRateDisplay
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ProgramInterfaceForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Public WithEvents TestoStato As System.Windows.Forms.Label
    Public WithEvents SfondoTestoStato As System.Windows.Forms.Panel
    Public WithEvents TProgressBar As System.Windows.Forms.ProgressBar
    Public WithEvents Frame1 As System.Windows.Forms.Panel
    Public WithEvents BitRateText As System.Windows.Forms.Label
    Public WithEvents BitRateLabel As System.Windows.Forms.Label
    Public WithEvents Title1 As System.Windows.Forms.Label
    Public WithEvents Title2 As System.Windows.Forms.Label
    Public WithEvents NullLed As System.Windows.Forms.PictureBox
    Public WithEvents AutoSizeLabelTwips As System.Windows.Forms.Label
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(ProgramInterfaceForm))
        SfondoTestoStato = New Panel()
        TestoStato = New Label()
        Frame1 = New Panel()
        TProgressBar = New ProgressBar()
        BitRateText = New Label()
        BitRateLabel = New Label()
        Title1 = New Label()
        Title2 = New Label()
        NullLed = New PictureBox()
        AutoSizeLabelTwips = New Label()
        TableLayoutPanel1 = New TableLayoutPanel()
        TableLayoutPanel2 = New TableLayoutPanel()
        SfondoTestoStato.SuspendLayout()
        Frame1.SuspendLayout()
        CType(NullLed, ComponentModel.ISupportInitialize).BeginInit()
        TableLayoutPanel1.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        SuspendLayout()
        ' 
        ' SfondoTestoStato
        ' 
        SfondoTestoStato.BackColor = Color.White
        SfondoTestoStato.Controls.Add(TestoStato)
        SfondoTestoStato.Cursor = Cursors.Default
        SfondoTestoStato.Dock = DockStyle.Fill
        SfondoTestoStato.ForeColor = SystemColors.ControlText
        SfondoTestoStato.Location = New Point(4, 103)
        SfondoTestoStato.Margin = New Padding(4)
        SfondoTestoStato.Name = "SfondoTestoStato"
        SfondoTestoStato.RightToLeft = RightToLeft.No
        SfondoTestoStato.Size = New Size(812, 275)
        SfondoTestoStato.TabIndex = 3
        SfondoTestoStato.Text = "SfondoTestoStato"
        ' 
        ' TestoStato
        ' 
        TestoStato.BackColor = Color.White
        TestoStato.Cursor = Cursors.Default
        TestoStato.Dock = DockStyle.Fill
        TestoStato.ForeColor = SystemColors.ControlText
        TestoStato.Location = New Point(0, 0)
        TestoStato.Margin = New Padding(4, 0, 4, 0)
        TestoStato.Name = "TestoStato"
        TestoStato.RightToLeft = RightToLeft.No
        TestoStato.Size = New Size(812, 275)
        TestoStato.TabIndex = 4
        TestoStato.Text = "T"
        TestoStato.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Frame1
        ' 
        Frame1.BackColor = Color.White
        Frame1.Controls.Add(TProgressBar)
        Frame1.Cursor = Cursors.Default
        Frame1.Dock = DockStyle.Fill
        Frame1.ForeColor = SystemColors.ControlText
        Frame1.Location = New Point(4, 386)
        Frame1.Margin = New Padding(4)
        Frame1.Name = "Frame1"
        Frame1.RightToLeft = RightToLeft.No
        Frame1.Size = New Size(812, 41)
        Frame1.TabIndex = 1
        Frame1.Text = "Framepro"
        ' 
        ' TProgressBar
        ' 
        TProgressBar.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TProgressBar.Location = New Point(11, 10)
        TProgressBar.Margin = New Padding(4)
        TProgressBar.Name = "TProgressBar"
        TProgressBar.Size = New Size(791, 21)
        TProgressBar.TabIndex = 2
        TProgressBar.Visible = False
        ' 
        ' BitRateText
        ' 
        BitRateText.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        BitRateText.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        BitRateText.Cursor = Cursors.Default
        BitRateText.ForeColor = SystemColors.ControlText
        BitRateText.Location = New Point(4, 0)
        BitRateText.Margin = New Padding(4, 0, 0, 0)
        BitRateText.Name = "BitRateText"
        BitRateText.RightToLeft = RightToLeft.No
        BitRateText.Size = New Size(406, 26)
        BitRateText.TabIndex = 9
        BitRateText.Tag = "BITRATETEXT"
        BitRateText.Text = ":"
        BitRateText.TextAlign = ContentAlignment.TopRight
        ' 
        ' BitRateLabel
        ' 
        BitRateLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        BitRateLabel.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        BitRateLabel.Cursor = Cursors.Default
        BitRateLabel.ForeColor = SystemColors.ControlText
        BitRateLabel.Location = New Point(410, 0)
        BitRateLabel.Margin = New Padding(0, 0, 4, 0)
        BitRateLabel.Name = "BitRateLabel"
        BitRateLabel.RightToLeft = RightToLeft.No
        BitRateLabel.Size = New Size(406, 26)
        BitRateLabel.TabIndex = 8
        BitRateLabel.Text = "0"
        ' 
        ' Title1
        ' 
        Title1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Title1.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        Title1.Cursor = Cursors.Default
        Title1.ForeColor = SystemColors.ControlText
        Title1.Location = New Point(4, 6)
        Title1.Margin = New Padding(4, 0, 4, 0)
        Title1.Name = "Title1"
        Title1.RightToLeft = RightToLeft.No
        Title1.Size = New Size(812, 26)
        Title1.TabIndex = 6
        Title1.Text = "T"
        Title1.TextAlign = ContentAlignment.TopCenter
        ' 
        ' Title2
        ' 
        Title2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Title2.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        Title2.Cursor = Cursors.Default
        Title2.ForeColor = SystemColors.ControlText
        Title2.Location = New Point(4, 37)
        Title2.Margin = New Padding(4, 0, 4, 0)
        Title2.Name = "Title2"
        Title2.RightToLeft = RightToLeft.No
        Title2.Size = New Size(812, 26)
        Title2.TabIndex = 5
        Title2.Text = "T"
        Title2.TextAlign = ContentAlignment.TopCenter
        ' 
        ' NullLed
        ' 
        NullLed.Cursor = Cursors.Default
        NullLed.Image = CType(resources.GetObject("NullLed.Image"), Image)
        NullLed.Location = New Point(340, 274)
        NullLed.Margin = New Padding(4)
        NullLed.Name = "NullLed"
        NullLed.Size = New Size(27, 25)
        NullLed.TabIndex = 10
        NullLed.TabStop = False
        NullLed.Visible = False
        ' 
        ' AutoSizeLabelTwips
        ' 
        AutoSizeLabelTwips.AutoSize = True
        AutoSizeLabelTwips.BackColor = SystemColors.Control
        AutoSizeLabelTwips.Cursor = Cursors.Default
        AutoSizeLabelTwips.ForeColor = SystemColors.ControlText
        AutoSizeLabelTwips.Location = New Point(173, 230)
        AutoSizeLabelTwips.Margin = New Padding(4, 0, 4, 0)
        AutoSizeLabelTwips.Name = "AutoSizeLabelTwips"
        AutoSizeLabelTwips.RightToLeft = RightToLeft.No
        AutoSizeLabelTwips.Size = New Size(135, 17)
        AutoSizeLabelTwips.TabIndex = 0
        AutoSizeLabelTwips.Text = "AutoSizeLabelTwips"
        AutoSizeLabelTwips.TextAlign = ContentAlignment.TopCenter
        AutoSizeLabelTwips.Visible = False
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.ColumnCount = 1
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.Controls.Add(Title1, 0, 1)
        TableLayoutPanel1.Controls.Add(Frame1, 0, 5)
        TableLayoutPanel1.Controls.Add(SfondoTestoStato, 0, 4)
        TableLayoutPanel1.Controls.Add(Title2, 0, 2)
        TableLayoutPanel1.Controls.Add(TableLayoutPanel2, 0, 3)
        TableLayoutPanel1.Dock = DockStyle.Fill
        TableLayoutPanel1.Location = New Point(0, 0)
        TableLayoutPanel1.Margin = New Padding(4)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 6
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 6F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 31F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 31F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 31F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 49F))
        TableLayoutPanel1.Size = New Size(820, 431)
        TableLayoutPanel1.TabIndex = 11
        ' 
        ' TableLayoutPanel2
        ' 
        TableLayoutPanel2.ColumnCount = 2
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel2.Controls.Add(BitRateLabel, 1, 0)
        TableLayoutPanel2.Controls.Add(BitRateText, 0, 0)
        TableLayoutPanel2.Dock = DockStyle.Fill
        TableLayoutPanel2.Location = New Point(0, 68)
        TableLayoutPanel2.Margin = New Padding(0)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel2.RowCount = 1
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TableLayoutPanel2.Size = New Size(820, 31)
        TableLayoutPanel2.TabIndex = 7
        ' 
        ' ProgramInterface
        ' 
        AutoScaleDimensions = New SizeF(120F, 120F)
        AutoScaleMode = AutoScaleMode.Dpi
        AutoSize = True
        BackColor = Color.White
        ClientSize = New Size(820, 431)
        ControlBox = False
        Controls.Add(TableLayoutPanel1)
        Controls.Add(NullLed)
        Controls.Add(AutoSizeLabelTwips)
        Cursor = Cursors.Default
        FormBorderStyle = FormBorderStyle.FixedDialog
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        KeyPreview = True
        Location = New Point(3, 22)
        Margin = New Padding(4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "ProgramInterface"
        RightToLeft = RightToLeft.No
        StartPosition = FormStartPosition.CenterScreen
        Text = "P"
        SfondoTestoStato.ResumeLayout(False)
        Frame1.ResumeLayout(False)
        CType(NullLed, ComponentModel.ISupportInitialize).EndInit()
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
End Class
End Namespace
