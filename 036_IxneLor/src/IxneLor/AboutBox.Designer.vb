Namespace IxneLor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutBox
    Inherits System.Windows.Forms.Form

    'Form override dispose to clean up the component list.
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

    Friend WithEvents glayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents LabelProductName As System.Windows.Forms.Label
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents LabelCompanyName As System.Windows.Forms.Label
    Friend WithEvents TextBoxLicense As System.Windows.Forms.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents LabelCopyright As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.glayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelProductName = New System.Windows.Forms.Label()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.LabelCompanyName = New System.Windows.Forms.Label()
        Me.TextBoxDescription = New System.Windows.Forms.Label()
        Me.LicenseAgreementGroupBox = New System.Windows.Forms.GroupBox()
        Me.TextBoxLicense = New System.Windows.Forms.TextBox()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.Sfondo = New System.Windows.Forms.Panel()
        Me.glayout.SuspendLayout()
        Me.LicenseAgreementGroupBox.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Sfondo.SuspendLayout()
        Me.SuspendLayout()
        '
        'glayout
        '
        Me.glayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.glayout.ColumnCount = 1
        Me.glayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.glayout.Controls.Add(Me.LabelProductName, 0, 1)
        Me.glayout.Controls.Add(Me.LabelVersion, 0, 2)
        Me.glayout.Controls.Add(Me.LabelCopyright, 0, 3)
        Me.glayout.Controls.Add(Me.OKButton, 0, 8)
        Me.glayout.Controls.Add(Me.LabelCompanyName, 0, 4)
        Me.glayout.Controls.Add(Me.TextBoxDescription, 0, 5)
        Me.glayout.Controls.Add(Me.LicenseAgreementGroupBox, 0, 7)
        Me.glayout.Location = New System.Drawing.Point(285, 4)
        Me.glayout.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.glayout.Name = "glayout"
        Me.glayout.RowCount = 9
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.glayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.glayout.Size = New System.Drawing.Size(582, 500)
        Me.glayout.TabIndex = 0
        '
        'LabelProductName
        '
        Me.LabelProductName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelProductName.Location = New System.Drawing.Point(9, 15)
        Me.LabelProductName.Margin = New System.Windows.Forms.Padding(9, 0, 4, 0)
        Me.LabelProductName.MaximumSize = New System.Drawing.Size(0, 26)
        Me.LabelProductName.Name = "LabelProductName"
        Me.LabelProductName.Size = New System.Drawing.Size(569, 26)
        Me.LabelProductName.TabIndex = 0
        Me.LabelProductName.Text = "Product Name"
        Me.LabelProductName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVersion
        '
        Me.LabelVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelVersion.Location = New System.Drawing.Point(9, 47)
        Me.LabelVersion.Margin = New System.Windows.Forms.Padding(9, 0, 4, 0)
        Me.LabelVersion.MaximumSize = New System.Drawing.Size(0, 26)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(569, 26)
        Me.LabelVersion.TabIndex = 0
        Me.LabelVersion.Text = "Version"
        Me.LabelVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyright
        '
        Me.LabelCopyright.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelCopyright.Location = New System.Drawing.Point(9, 79)
        Me.LabelCopyright.Margin = New System.Windows.Forms.Padding(9, 0, 4, 0)
        Me.LabelCopyright.MaximumSize = New System.Drawing.Size(0, 26)
        Me.LabelCopyright.Name = "LabelCopyright"
        Me.LabelCopyright.Size = New System.Drawing.Size(569, 26)
        Me.LabelCopyright.TabIndex = 0
        Me.LabelCopyright.Text = "Copyright"
        Me.LabelCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OKButton.Location = New System.Drawing.Point(466, 462)
        Me.OKButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(112, 34)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "&OK"
        '
        'LabelCompanyName
        '
        Me.LabelCompanyName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelCompanyName.Location = New System.Drawing.Point(9, 111)
        Me.LabelCompanyName.Margin = New System.Windows.Forms.Padding(9, 0, 4, 0)
        Me.LabelCompanyName.MaximumSize = New System.Drawing.Size(0, 26)
        Me.LabelCompanyName.Name = "LabelCompanyName"
        Me.LabelCompanyName.Size = New System.Drawing.Size(569, 26)
        Me.LabelCompanyName.TabIndex = 0
        Me.LabelCompanyName.Text = "Company Name"
        Me.LabelCompanyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.AutoSize = True
        Me.TextBoxDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxDescription.Location = New System.Drawing.Point(9, 143)
        Me.TextBoxDescription.Margin = New System.Windows.Forms.Padding(9, 0, 4, 0)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(569, 32)
        Me.TextBoxDescription.TabIndex = 1
        Me.TextBoxDescription.Text = "Description"
        Me.TextBoxDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LicenseAgreementGroupBox
        '
        Me.LicenseAgreementGroupBox.Controls.Add(Me.TextBoxLicense)
        Me.LicenseAgreementGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LicenseAgreementGroupBox.Location = New System.Drawing.Point(4, 194)
        Me.LicenseAgreementGroupBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LicenseAgreementGroupBox.Name = "LicenseAgreementGroupBox"
        Me.LicenseAgreementGroupBox.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LicenseAgreementGroupBox.Size = New System.Drawing.Size(574, 256)
        Me.LicenseAgreementGroupBox.TabIndex = 2
        Me.LicenseAgreementGroupBox.TabStop = False
        Me.LicenseAgreementGroupBox.Text = "SOFTWARE END-USER LICENSE AGREEMENT"
        '
        'TextBoxLicense
        '
        Me.TextBoxLicense.BackColor = System.Drawing.Color.White
        Me.TextBoxLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxLicense.Location = New System.Drawing.Point(4, 23)
        Me.TextBoxLicense.Margin = New System.Windows.Forms.Padding(9, 4, 4, 4)
        Me.TextBoxLicense.Multiline = True
        Me.TextBoxLicense.Name = "TextBoxLicense"
        Me.TextBoxLicense.ReadOnly = True
        Me.TextBoxLicense.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxLicense.Size = New System.Drawing.Size(566, 229)
        Me.TextBoxLicense.TabIndex = 0
        Me.TextBoxLicense.TabStop = False
        Me.TextBoxLicense.Text = vbCrLf
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.LogoPictureBox.Image = CType(My.Resources.Resources.logo_trasparente, System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(6, 6)
        Me.LogoPictureBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(255, 186)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPictureBox.TabIndex = 0
        Me.LogoPictureBox.TabStop = False
        '
        'Sfondo
        '
        Me.Sfondo.BackColor = System.Drawing.Color.Transparent
        Me.Sfondo.Controls.Add(Me.LogoPictureBox)
        Me.Sfondo.Controls.Add(Me.glayout)
        Me.Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sfondo.Location = New System.Drawing.Point(14, 14)
        Me.Sfondo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Sfondo.Name = "Sfondo"
        Me.Sfondo.Size = New System.Drawing.Size(872, 510)
        Me.Sfondo.TabIndex = 1
        '
        'AboutBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BackgroundImage = CType(My.Resources.Resources.sfondo_about, System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(900, 538)
        Me.Controls.Add(Me.Sfondo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(900, 538)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(900, 231)
        Me.Name = "AboutBox"
        Me.Padding = New System.Windows.Forms.Padding(14, 14, 14, 14)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AboutBox2"
        Me.glayout.ResumeLayout(False)
        Me.glayout.PerformLayout()
        Me.LicenseAgreementGroupBox.ResumeLayout(False)
        Me.LicenseAgreementGroupBox.PerformLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sfondo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LicenseAgreementGroupBox As GroupBox
    Friend WithEvents TextBoxDescription As Label
    Friend WithEvents Sfondo As Panel
End Class
End Namespace
