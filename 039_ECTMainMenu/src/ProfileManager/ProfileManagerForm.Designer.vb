Namespace ProfileManager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfileManagerForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal e As Boolean)
		If e Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(e)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public HelpToolTip As System.Windows.Forms.ToolTip
	Public WithEvents ListaNomi As System.Windows.Forms.ComboBox
	Public WithEvents Descrizione As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProfileManagerForm))
        HelpToolTip = New System.Windows.Forms.ToolTip(components)
        ListaNomi = New System.Windows.Forms.ComboBox()
        Descrizione = New System.Windows.Forms.TextBox()
        ExitCommand = New System.Windows.Forms.Button()
        OpenProfile = New System.Windows.Forms.Button()
        DuplicateProfile = New System.Windows.Forms.Button()
        DeleteProfile = New System.Windows.Forms.Button()
        SaveDescription = New System.Windows.Forms.Button()
        Importprofile = New System.Windows.Forms.Button()
        reassigncommand = New System.Windows.Forms.Button()
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        ListaDeviceCtrl = New System.Windows.Forms.ListBox()
        ExportProfile = New System.Windows.Forms.Button()
        Label4 = New System.Windows.Forms.Label()
        workspaceslistctrl = New System.Windows.Forms.ListBox()
        RenameProfile = New System.Windows.Forms.Button()
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        NewProfile = New System.Windows.Forms.Button()
        TimerDeviceIsOn = New System.Windows.Forms.Timer(components)
        ConversionFormulas = New System.Windows.Forms.ComboBox()
        ModifyXIPfile = New System.Windows.Forms.Button()
        TableLayoutPanel1.SuspendLayout()
        SuspendLayout()
        ' 
        ' ListaNomi
        ' 
        ListaNomi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ListaNomi.BackColor = System.Drawing.SystemColors.Window
        ListaNomi.Cursor = System.Windows.Forms.Cursors.Default
        ListaNomi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        ListaNomi.ForeColor = System.Drawing.SystemColors.WindowText
        ListaNomi.Location = New System.Drawing.Point(4, 34)
        ListaNomi.Margin = New System.Windows.Forms.Padding(4)
        ListaNomi.Name = "ListaNomi"
        ListaNomi.RightToLeft = System.Windows.Forms.RightToLeft.No
        ListaNomi.Size = New System.Drawing.Size(542, 206)
        ListaNomi.Sorted = True
        ListaNomi.TabIndex = 0
        ' 
        ' Descrizione
        ' 
        Descrizione.AcceptsReturn = True
        Descrizione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Descrizione.BackColor = System.Drawing.SystemColors.Window
        Descrizione.Cursor = System.Windows.Forms.Cursors.IBeam
        Descrizione.ForeColor = System.Drawing.SystemColors.WindowText
        Descrizione.Location = New System.Drawing.Point(4, 278)
        Descrizione.Margin = New System.Windows.Forms.Padding(4)
        Descrizione.MaxLength = 200
        Descrizione.Multiline = True
        Descrizione.Name = "Descrizione"
        Descrizione.RightToLeft = System.Windows.Forms.RightToLeft.No
        Descrizione.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Descrizione.Size = New System.Drawing.Size(542, 99)
        Descrizione.TabIndex = 7
        Descrizione.Text = "Descrizione"
        ' 
        ' ExitCommand
        ' 
        ExitCommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        ExitCommand.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ExitCommand.Location = New System.Drawing.Point(624, 652)
        ExitCommand.Margin = New System.Windows.Forms.Padding(4)
        ExitCommand.Name = "ExitCommand"
        ExitCommand.Size = New System.Drawing.Size(238, 38)
        ExitCommand.TabIndex = 0
        ExitCommand.Tag = "CMD3"
        ExitCommand.Text = "exit"
        ExitCommand.Visible = False
        ' 
        ' OpenProfile
        ' 
        OpenProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        OpenProfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        OpenProfile.Location = New System.Drawing.Point(578, 52)
        OpenProfile.Margin = New System.Windows.Forms.Padding(4)
        OpenProfile.Name = "OpenProfile"
        OpenProfile.Size = New System.Drawing.Size(285, 42)
        OpenProfile.TabIndex = 1
        OpenProfile.Tag = "CMD0"
        OpenProfile.Text = "open"
        ' 
        ' DuplicateProfile
        ' 
        DuplicateProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        DuplicateProfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        DuplicateProfile.Location = New System.Drawing.Point(578, 142)
        DuplicateProfile.Margin = New System.Windows.Forms.Padding(4)
        DuplicateProfile.Name = "DuplicateProfile"
        DuplicateProfile.Size = New System.Drawing.Size(285, 42)
        DuplicateProfile.TabIndex = 3
        DuplicateProfile.Tag = "CMD1"
        DuplicateProfile.Text = "dupli"
        ' 
        ' DeleteProfile
        ' 
        DeleteProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        DeleteProfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        DeleteProfile.Location = New System.Drawing.Point(578, 232)
        DeleteProfile.Margin = New System.Windows.Forms.Padding(4)
        DeleteProfile.Name = "DeleteProfile"
        DeleteProfile.Size = New System.Drawing.Size(285, 42)
        DeleteProfile.TabIndex = 5
        DeleteProfile.Tag = "CMD2"
        DeleteProfile.Text = "delete"
        ' 
        ' SaveDescription
        ' 
        SaveDescription.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        SaveDescription.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        SaveDescription.Location = New System.Drawing.Point(578, 442)
        SaveDescription.Margin = New System.Windows.Forms.Padding(4)
        SaveDescription.Name = "SaveDescription"
        SaveDescription.Size = New System.Drawing.Size(285, 42)
        SaveDescription.TabIndex = 9
        SaveDescription.Tag = "CMD4"
        SaveDescription.Text = "desc"
        ' 
        ' Importprofile
        ' 
        Importprofile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Importprofile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Importprofile.Location = New System.Drawing.Point(578, 292)
        Importprofile.Margin = New System.Windows.Forms.Padding(4)
        Importprofile.Name = "Importprofile"
        Importprofile.Size = New System.Drawing.Size(285, 42)
        Importprofile.TabIndex = 6
        Importprofile.Tag = "CMD5"
        Importprofile.Text = "import"
        ' 
        ' reassigncommand
        ' 
        reassigncommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        reassigncommand.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        reassigncommand.Location = New System.Drawing.Point(578, 555)
        reassigncommand.Margin = New System.Windows.Forms.Padding(4)
        reassigncommand.Name = "reassigncommand"
        reassigncommand.Size = New System.Drawing.Size(285, 42)
        reassigncommand.TabIndex = 11
        reassigncommand.Tag = "CMD6"
        reassigncommand.Text = "reassign"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Label1.Location = New System.Drawing.Point(4, 0)
        Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(542, 30)
        Label1.TabIndex = 18
        Label1.Tag = "TXT0"
        Label1.Text = "Label1"
        Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Label2.Location = New System.Drawing.Point(4, 244)
        Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(542, 30)
        Label2.TabIndex = 19
        Label2.Tag = "TXT1"
        Label2.Text = "Label2"
        Label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Label3.Location = New System.Drawing.Point(4, 381)
        Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(542, 30)
        Label3.TabIndex = 20
        Label3.Tag = "TXT2"
        Label3.Text = "Label3"
        Label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' ListaDeviceCtrl
        ' 
        ListaDeviceCtrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ListaDeviceCtrl.FormattingEnabled = True
        ListaDeviceCtrl.HorizontalScrollbar = True
        ListaDeviceCtrl.ItemHeight = 20
        ListaDeviceCtrl.Location = New System.Drawing.Point(4, 415)
        ListaDeviceCtrl.Margin = New System.Windows.Forms.Padding(4)
        ListaDeviceCtrl.Name = "ListaDeviceCtrl"
        ListaDeviceCtrl.Size = New System.Drawing.Size(542, 84)
        ListaDeviceCtrl.TabIndex = 9
        ' 
        ' ExportProfile
        ' 
        ExportProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        ExportProfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ExportProfile.Location = New System.Drawing.Point(578, 338)
        ExportProfile.Margin = New System.Windows.Forms.Padding(4)
        ExportProfile.Name = "ExportProfile"
        ExportProfile.Size = New System.Drawing.Size(285, 42)
        ExportProfile.TabIndex = 7
        ExportProfile.Tag = "CMD7"
        ExportProfile.Text = "export"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Label4.Location = New System.Drawing.Point(4, 518)
        Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(542, 30)
        Label4.TabIndex = 23
        Label4.Tag = "TXT3"
        Label4.Text = "Label4"
        Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        ' 
        ' workspaceslistctrl
        ' 
        workspaceslistctrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        workspaceslistctrl.FormattingEnabled = True
        workspaceslistctrl.HorizontalScrollbar = True
        workspaceslistctrl.ItemHeight = 20
        workspaceslistctrl.Location = New System.Drawing.Point(4, 552)
        workspaceslistctrl.Margin = New System.Windows.Forms.Padding(4)
        workspaceslistctrl.Name = "workspaceslistctrl"
        workspaceslistctrl.Size = New System.Drawing.Size(542, 84)
        workspaceslistctrl.TabIndex = 11
        ' 
        ' RenameProfile
        ' 
        RenameProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        RenameProfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        RenameProfile.Location = New System.Drawing.Point(578, 188)
        RenameProfile.Margin = New System.Windows.Forms.Padding(4)
        RenameProfile.Name = "RenameProfile"
        RenameProfile.Size = New System.Drawing.Size(285, 42)
        RenameProfile.TabIndex = 4
        RenameProfile.Tag = "CMD8"
        RenameProfile.Text = "rename"
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        TableLayoutPanel1.ColumnCount = 1
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        TableLayoutPanel1.Controls.Add(Label1, 0, 0)
        TableLayoutPanel1.Controls.Add(ListaNomi, 0, 1)
        TableLayoutPanel1.Controls.Add(workspaceslistctrl, 0, 7)
        TableLayoutPanel1.Controls.Add(Label2, 0, 2)
        TableLayoutPanel1.Controls.Add(Label4, 0, 6)
        TableLayoutPanel1.Controls.Add(Descrizione, 0, 3)
        TableLayoutPanel1.Controls.Add(Label3, 0, 4)
        TableLayoutPanel1.Controls.Add(ListaDeviceCtrl, 0, 5)
        TableLayoutPanel1.Location = New System.Drawing.Point(18, 18)
        TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 8
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20F))
        TableLayoutPanel1.Size = New System.Drawing.Size(550, 657)
        TableLayoutPanel1.TabIndex = 24
        ' 
        ' NewProfile
        ' 
        NewProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        NewProfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        NewProfile.Location = New System.Drawing.Point(578, 98)
        NewProfile.Margin = New System.Windows.Forms.Padding(4)
        NewProfile.Name = "NewProfile"
        NewProfile.Size = New System.Drawing.Size(285, 42)
        NewProfile.TabIndex = 2
        NewProfile.Tag = "CMD10"
        NewProfile.Text = "new"
        ' 
        ' TimerDeviceIsOn
        ' 
        TimerDeviceIsOn.Interval = 250
        ' 
        ' ConversionFormulas
        ' 
        ConversionFormulas.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ConversionFormulas.FormattingEnabled = True
        ConversionFormulas.Location = New System.Drawing.Point(578, 502)
        ConversionFormulas.Margin = New System.Windows.Forms.Padding(4)
        ConversionFormulas.Name = "ConversionFormulas"
        ConversionFormulas.Size = New System.Drawing.Size(283, 28)
        ConversionFormulas.TabIndex = 10
        ConversionFormulas.Visible = False
        ' 
        ' ModifyXIPfile
        ' 
        ModifyXIPfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        ModifyXIPfile.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ModifyXIPfile.Location = New System.Drawing.Point(578, 382)
        ModifyXIPfile.Margin = New System.Windows.Forms.Padding(4)
        ModifyXIPfile.Name = "ModifyXIPfile"
        ModifyXIPfile.Size = New System.Drawing.Size(285, 42)
        ModifyXIPfile.TabIndex = 8
        ModifyXIPfile.Tag = "CMD11"
        ModifyXIPfile.Text = "xip edit"
        ' 
        ' frmSelUser
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(144F, 144F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        BackColor = System.Drawing.SystemColors.Control
        ClientSize = New System.Drawing.Size(876, 693)
        Controls.Add(ModifyXIPfile)
        Controls.Add(ConversionFormulas)
        Controls.Add(NewProfile)
        Controls.Add(TableLayoutPanel1)
        Controls.Add(RenameProfile)
        Controls.Add(ExportProfile)
        Controls.Add(reassigncommand)
        Controls.Add(Importprofile)
        Controls.Add(SaveDescription)
        Controls.Add(DeleteProfile)
        Controls.Add(DuplicateProfile)
        Controls.Add(OpenProfile)
        Controls.Add(ExitCommand)
        Cursor = System.Windows.Forms.Cursors.Default
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        KeyPreview = True
        Location = New System.Drawing.Point(3, 27)
        Margin = New System.Windows.Forms.Padding(4)
        MinimizeBox = False
        MinimumSize = New System.Drawing.Size(889, 722)
        Name = "frmSelUser"
        RightToLeft = System.Windows.Forms.RightToLeft.No
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "seluser"
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents ExitCommand As System.Windows.Forms.Button
    Friend WithEvents OpenProfile As System.Windows.Forms.Button
    Friend WithEvents DuplicateProfile As System.Windows.Forms.Button
    Friend WithEvents DeleteProfile As System.Windows.Forms.Button
    Friend WithEvents SaveDescription As System.Windows.Forms.Button
    Friend WithEvents Importprofile As System.Windows.Forms.Button
    Friend WithEvents reassigncommand As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListaDeviceCtrl As System.Windows.Forms.ListBox
    Friend WithEvents ExportProfile As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents workspaceslistctrl As System.Windows.Forms.ListBox
    Friend WithEvents RenameProfile As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents NewProfile As System.Windows.Forms.Button
    Friend WithEvents TimerDeviceIsOn As System.Windows.Forms.Timer
    Friend WithEvents ConversionFormulas As System.Windows.Forms.ComboBox
    Friend WithEvents ModifyXIPfile As System.Windows.Forms.Button
#End Region
End Class
End Namespace
