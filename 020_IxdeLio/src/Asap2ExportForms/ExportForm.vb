' Builds the export window's whole control tree in one pass and registers two timers. A single
' full-width table fills the form and stacks ten rows: validation status, language and naming
' options, a descriptor picker, six names-format tabs, the settings file path, the output file
' path, options, the save and export buttons, and a status strip. Layout is suspended on every
' panel and group box first. Each control is then sized and placed, and the containers resume from
' the outer table inward. Many group boxes, labels, checkboxes and buttons carry an uppercase key
' in Tag beside a short placeholder in Text. Within this method the timers are handed to
' SetUpdateTimer and SetRefreshTimer and reached again only through GetUpdateTimer and
' GetRefreshTimer.
Namespace Asap2ExportForms
Partial Friend Class ExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This method creates and lays out every control of the export window. DebuggerStepThrough
    ''' makes the debugger step over it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeLayout()
        ' _components must exist before the timers below are created, because they are registered
        ' with it.
        Me._components = New System.ComponentModel.Container()
        ' This resource manager is used only for the form icon, which is read from this form's
        ' resources under the "$this.Icon" key.
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportForm))
        ' The controls are only constructed here. None is placed in a parent until the
        ' Controls.Add calls further down, so this order does not decide nesting or tab order.
        Me.ASAP2_Main_Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.outpufileGB = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.BrowseOutput = New System.Windows.Forms.Button()
        Me.LABEL_OUTPPUTNAME = New System.Windows.Forms.TextBox()
        Me.validationGB = New System.Windows.Forms.GroupBox()
        Me.ValidationLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CHECK_TEXTRECORDS = New System.Windows.Forms.Label()
        Me.CHECK_CalibrationsValidation = New System.Windows.Forms.Label()
        Me.CHECK_ChannelsValidation = New System.Windows.Forms.Label()
        Me.calibvalimage = New System.Windows.Forms.PictureBox()
        Me.channelvalimage = New System.Windows.Forms.PictureBox()
        Me.textrecords = New System.Windows.Forms.PictureBox()
        Me.SETTINGSFILEGB = New System.Windows.Forms.GroupBox()
        Me.INIFileLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.BrowseSettingsFile = New System.Windows.Forms.Button()
        Me.LABEL_SETTINGSFILE_NAME = New System.Windows.Forms.TextBox()
        Me.ClearINI = New System.Windows.Forms.Button()
        Me.namesFormatGB = New System.Windows.Forms.GroupBox()
        Me.TABS_namesformat = New System.Windows.Forms.TabControl()
        Me.NF_Page1 = New System.Windows.Forms.TabPage()
        Me.NF_Page2 = New System.Windows.Forms.TabPage()
        Me.NF_Page3 = New System.Windows.Forms.TabPage()
        Me.NF_Page4 = New System.Windows.Forms.TabPage()
        Me.NF_Page5 = New System.Windows.Forms.TabPage()
        Me.NF_Page6 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.optionsGB = New System.Windows.Forms.GroupBox()
        Me.html_optionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CHECK_HTML_OPEN_ONLY = New System.Windows.Forms.CheckBox()
        Me.A2_optionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CHECK_NEW_DLL = New System.Windows.Forms.CheckBox()
        Me.CHECK_A2_LogFile = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.COMMAND_save = New System.Windows.Forms.Button()
        Me.COMMAND_Export = New System.Windows.Forms.Button()
        Me.languagesGroup = New System.Windows.Forms.GroupBox()
        Me.idoptionslayout = New System.Windows.Forms.TableLayoutPanel()
        ' Lingue and Descrittori are NoWheelComboBox instances from Asap2ExportModels rather than
        ' the plain ComboBox. All the ComboBox properties set on them below, such as
        ' DropDownStyle, FormattingEnabled and Enabled, are used as they stand.
        Me.Lingue = New Asap2ExportModels.NoWheelComboBox()
        Me.Languagelabel = New System.Windows.Forms.Label()
        Me.replaceDisplayIdentifierWithAsap3Name = New System.Windows.Forms.CheckBox()
        Me.replaceNameWithAsap3Name = New System.Windows.Forms.CheckBox()
        Me.replaceRelatedChannelWithLabelIfMissing = New System.Windows.Forms.CheckBox()
        Me.DescriptorGroups = New System.Windows.Forms.GroupBox()
        Me.Descrittori = New Asap2ExportModels.NoWheelComboBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        ' Both timers are built with _components, which adds them to that container, so disposing
        ' _components disposes them as well. Their intervals are set further down: 1000 ms for the
        ' update timer and 500 ms for the refresh timer. Neither is enabled in this method, so
        ' neither ticks until started.
        Me.SetUpdateTimer(New System.Windows.Forms.Timer(Me._components))
        Me.SetRefreshTimer(New System.Windows.Forms.Timer(Me._components))
        ' Every SuspendLayout and BeginInit in this block is matched by a ResumeLayout or EndInit
        ' at the end of the method. A new container added here needs the same pair, or its layout
        ' stays suspended.
        Me.ASAP2_Main_Layout.SuspendLayout()
        Me.outpufileGB.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.validationGB.SuspendLayout()
        Me.ValidationLayout.SuspendLayout()
        ' BeginInit defers PictureBox initialization until the matching EndInit near the end, so
        ' the two calls must stay paired.
        CType(Me.calibvalimage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.channelvalimage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.textrecords, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SETTINGSFILEGB.SuspendLayout()
        Me.INIFileLayout.SuspendLayout()
        Me.namesFormatGB.SuspendLayout()
        Me.TABS_namesformat.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.optionsGB.SuspendLayout()
        Me.html_optionsLayout.SuspendLayout()
        Me.A2_optionsLayout.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.languagesGroup.SuspendLayout()
        Me.idoptionslayout.SuspendLayout()
        Me.DescriptorGroups.SuspendLayout()
        Me.SuspendLayout()
        '
        'ASAP2_Main_Layout
        '
        Me.ASAP2_Main_Layout.ColumnCount = 1
        ' With one 100% column, every row's child gets the full 814-pixel width. The group boxes
        ' keep their default 3-pixel margins and end up 808 wide, while TableLayoutPanel1 has
        ' margin 0 and spans all 814.
        Me.ASAP2_Main_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The row numbers given here must agree with the row styles set below. The rows are
        ' validation 0, language 1, descriptor 2, names format 3, settings file 4, output file 6,
        ' options 7, buttons 8 and status strip 9.
        Me.ASAP2_Main_Layout.Controls.Add(Me.outpufileGB, 0, 6)
        Me.ASAP2_Main_Layout.Controls.Add(Me.validationGB, 0, 0)
        Me.ASAP2_Main_Layout.Controls.Add(Me.SETTINGSFILEGB, 0, 4)
        Me.ASAP2_Main_Layout.Controls.Add(Me.namesFormatGB, 0, 3)
        Me.ASAP2_Main_Layout.Controls.Add(Me.TableLayoutPanel1, 0, 7)
        Me.ASAP2_Main_Layout.Controls.Add(Me.Panel1, 0, 8)
        Me.ASAP2_Main_Layout.Controls.Add(Me.languagesGroup, 0, 1)
        Me.ASAP2_Main_Layout.Controls.Add(Me.DescriptorGroups, 0, 2)
        ' The status strip is 22 high inside its fixed 24-pixel last row.
        Me.ASAP2_Main_Layout.Controls.Add(Me.StatusStrip1, 0, 9)
        Me.ASAP2_Main_Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ASAP2_Main_Layout.Location = New System.Drawing.Point(0, 0)
        ' A zero margin lets the outer table touch the form's client edges, so the 3-pixel gaps
        ' around each group come only from the children's own margins.
        Me.ASAP2_Main_Layout.Margin = New System.Windows.Forms.Padding(0)
        Me.ASAP2_Main_Layout.Name = "ASAP2_Main_Layout"
        ' The ten row styles below map in order to rows 0 to 9. Only row 3 (names format) is
        ' Percent, so it takes whatever height is left. The absolute rows add up to
        ' 130+60+65+0+65+70+40+24 = 454. That leaves 661 - 454 = 207, and the auto-sized row 0
        ' takes 65 of it. The remaining 142 is the names-format group's 136 plus its 3-pixel top
        ' and bottom margins.
        Me.ASAP2_Main_Layout.RowCount = 10
        ' The argument-free RowStyle constructor gives an AutoSize row, so row 0's height comes
        ' from validationGB rather than from a number here.
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        ' The language group gets a fixed 130-pixel row and is 124 high after its 3-pixel margins.
        ' All three checkbox rows must fit in that height.
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        ' Row 2 is 60 pixels, and DescriptorGroups takes 60 - 6 = 54 of it after its top and
        ' bottom margins.
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        ' Row 5 holds no control and has an absolute height of 0, so it takes no space. A control
        ' added to row 5 would not show until this height is raised.
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        ' This matches the form's ClientSize. Because the layout is docked Fill, the form's size
        ' governs it at run time.
        Me.ASAP2_Main_Layout.Size = New System.Drawing.Size(814, 661)
        ' This TabIndex places the whole layout first among the form's direct children. It is the
        ' only control added straight to the form.
        Me.ASAP2_Main_Layout.TabIndex = 0
        '
        'outpufileGB
        '
        Me.outpufileGB.Controls.Add(Me.TableLayoutPanel8)
        Me.outpufileGB.Dock = System.Windows.Forms.DockStyle.Fill
        ' These group boxes repeat the form's 8.25 pt font with character set 0 (ANSI) instead of
        ' inheriting it.
        Me.outpufileGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Worked position: rows 0 to 5 take 65 + 130 + 60 + 142 + 65 + 0 = 462 pixels, so the top
        ' margin of 3 puts this group at y 465.
        Me.outpufileGB.Location = New System.Drawing.Point(3, 465)
        Me.outpufileGB.Name = "outpufileGB"
        Me.outpufileGB.Size = New System.Drawing.Size(808, 59)
        ' The group boxes and panels take TabIndex 0 to 8 in the same top-to-bottom order as their
        ' rows, so Tab moves down the window row by row.
        Me.outpufileGB.TabIndex = 5
        ' TabStop False keeps the group box itself out of the tab order, so focus passes straight
        ' to its children.
        Me.outpufileGB.TabStop = False
        ' The Tag key is kept separate from the Text placeholder, so the two can be changed
        ' independently from code.
        Me.outpufileGB.Tag = "LABEL_A2_OUTPUTFILE"
        Me.outpufileGB.Text = "outputfile"
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 2
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The browse button column is a fixed 100 pixels and the text box column takes the rest.
        ' So the button starts at x 702 = 802 - 100, and the text box is 696 wide after margins.
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.BrowseOutput, 1, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.LABEL_OUTPPUTNAME, 0, 0)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        ' The inner table sits at (3, 22) inside the 808 x 59 group box. Its size of 802 x 34 is
        ' 808 - 6 wide and 59 - 22 - 3 high, which leaves room for the caption strip at the top.
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 22)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 1
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(802, 34)
        Me.TableLayoutPanel8.TabIndex = 0
        '
        'BrowseOutput
        '
        Me.BrowseOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrowseOutput.Location = New System.Drawing.Point(702, 0)
        ' With margin 0 and Dock Fill, the browse button covers its whole 100 x 34 cell.
        Me.BrowseOutput.Margin = New System.Windows.Forms.Padding(0)
        Me.BrowseOutput.Name = "BrowseOutput"
        Me.BrowseOutput.Size = New System.Drawing.Size(100, 34)
        Me.BrowseOutput.TabIndex = 0
        Me.BrowseOutput.Text = "..."
        Me.BrowseOutput.UseVisualStyleBackColor = True
        '
        'LABEL_OUTPPUTNAME
        '
        Me.LABEL_OUTPPUTNAME.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' The output path box starts red. ReadOnly keeps the user from typing a path, so its text
        ' can only be set from code.
        Me.LABEL_OUTPPUTNAME.BackColor = System.Drawing.Color.Red
        ' The box is anchored Left and Right but not Top or Bottom, so the table stretches it
        ' across the column and centres it vertically. That gives y 4 = (34 - 26) / 2.
        Me.LABEL_OUTPPUTNAME.Location = New System.Drawing.Point(3, 4)
        Me.LABEL_OUTPPUTNAME.Name = "LABEL_OUTPPUTNAME"
        Me.LABEL_OUTPPUTNAME.ReadOnly = True
        Me.LABEL_OUTPPUTNAME.Size = New System.Drawing.Size(696, 26)
        Me.LABEL_OUTPPUTNAME.TabIndex = 1
        ' Right alignment pushes the path text against the browse button side of the box.
        Me.LABEL_OUTPPUTNAME.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'validationGB
        '
        Me.validationGB.Controls.Add(Me.ValidationLayout)
        Me.validationGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.validationGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.validationGB.Location = New System.Drawing.Point(3, 3)
        Me.validationGB.Name = "validationGB"
        ' These 59 pixels plus the 3-pixel margins above and below give the 65-pixel auto-sized
        ' height of row 0.
        Me.validationGB.Size = New System.Drawing.Size(808, 59)
        Me.validationGB.TabIndex = 0
        Me.validationGB.TabStop = False
        Me.validationGB.Tag = "LABEL_VALIDATIONS"
        Me.validationGB.Text = "val"
        '
        'ValidationLayout
        '
        Me.ValidationLayout.ColumnCount = 4
        ' The two Percent columns share what the two absolute image columns leave: (802 - 30 - 32)
        ' / 2 = 370 each. After margins each label is 364 wide, and the pictures are 24 and 26
        ' wide.
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ValidationLayout.Controls.Add(Me.CHECK_TEXTRECORDS, 0, 1)
        Me.ValidationLayout.Controls.Add(Me.CHECK_CalibrationsValidation, 2, 0)
        Me.ValidationLayout.Controls.Add(Me.CHECK_ChannelsValidation, 0, 0)
        ' Each validation label sits in a Percent column with its picture box in the narrow
        ' absolute column to its right. The channel pair is in columns 0 and 1, the calibration
        ' pair in columns 2 and 3, and the text-records pair in columns 0 and 1 of row 1.
        Me.ValidationLayout.Controls.Add(Me.calibvalimage, 3, 0)
        Me.ValidationLayout.Controls.Add(Me.channelvalimage, 1, 0)
        Me.ValidationLayout.Controls.Add(Me.textrecords, 1, 1)
        Me.ValidationLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValidationLayout.Location = New System.Drawing.Point(3, 22)
        Me.ValidationLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ValidationLayout.Name = "ValidationLayout"
        ' Three row styles are added for RowCount 3. Only rows 0 and 1 receive controls here.
        Me.ValidationLayout.RowCount = 3
        Me.ValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ValidationLayout.Size = New System.Drawing.Size(802, 34)
        Me.ValidationLayout.TabIndex = 0
        '
        'CHECK_TEXTRECORDS
        '
        Me.CHECK_TEXTRECORDS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_TEXTRECORDS.Location = New System.Drawing.Point(3, 24)
        Me.CHECK_TEXTRECORDS.Name = "CHECK_TEXTRECORDS"
        Me.CHECK_TEXTRECORDS.Size = New System.Drawing.Size(364, 24)
        Me.CHECK_TEXTRECORDS.TabIndex = 2
        Me.CHECK_TEXTRECORDS.Tag = "LABEL_TEXTRECORDS"
        Me.CHECK_TEXTRECORDS.Text = "chval"
        Me.CHECK_TEXTRECORDS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHECK_CalibrationsValidation
        '
        Me.CHECK_CalibrationsValidation.Dock = System.Windows.Forms.DockStyle.Fill
        ' x 403 is the first Percent column's 370 plus the 30-pixel image column plus a 3-pixel
        ' margin.
        Me.CHECK_CalibrationsValidation.Location = New System.Drawing.Point(403, 0)
        Me.CHECK_CalibrationsValidation.Name = "CHECK_CalibrationsValidation"
        Me.CHECK_CalibrationsValidation.Size = New System.Drawing.Size(364, 24)
        Me.CHECK_CalibrationsValidation.TabIndex = 1
        Me.CHECK_CalibrationsValidation.Tag = "LABEL_CALIBRATIONSVALIDATION"
        Me.CHECK_CalibrationsValidation.Text = "calibval"
        Me.CHECK_CalibrationsValidation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHECK_ChannelsValidation
        '
        Me.CHECK_ChannelsValidation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_ChannelsValidation.Location = New System.Drawing.Point(3, 0)
        Me.CHECK_ChannelsValidation.Name = "CHECK_ChannelsValidation"
        Me.CHECK_ChannelsValidation.Size = New System.Drawing.Size(364, 24)
        Me.CHECK_ChannelsValidation.TabIndex = 0
        Me.CHECK_ChannelsValidation.Tag = "LABEL_CHANNELSVALIDATION"
        Me.CHECK_ChannelsValidation.Text = "chval"
        Me.CHECK_ChannelsValidation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'calibvalimage
        '
        Me.calibvalimage.Dock = System.Windows.Forms.DockStyle.Fill
        ' Worked position: 370 + 30 + 370 = 770, plus the 3-pixel margin gives x 773. The width of
        ' 26 is the 32-pixel column less 6, and the height of 18 is the 24-pixel row less 6.
        Me.calibvalimage.Location = New System.Drawing.Point(773, 3)
        Me.calibvalimage.Name = "calibvalimage"
        Me.calibvalimage.Size = New System.Drawing.Size(26, 18)
        Me.calibvalimage.TabIndex = 0
        Me.calibvalimage.TabStop = False
        '
        'channelvalimage
        '
        Me.channelvalimage.Dock = System.Windows.Forms.DockStyle.Fill
        ' None of the three picture boxes gets an image in this method.
        Me.channelvalimage.Location = New System.Drawing.Point(373, 3)
        Me.channelvalimage.Name = "channelvalimage"
        Me.channelvalimage.Size = New System.Drawing.Size(24, 18)
        Me.channelvalimage.TabIndex = 0
        Me.channelvalimage.TabStop = False
        '
        'textrecords
        '
        Me.textrecords.Location = New System.Drawing.Point(373, 27)
        Me.textrecords.Name = "textrecords"
        Me.textrecords.Size = New System.Drawing.Size(24, 18)
        Me.textrecords.TabIndex = 3
        Me.textrecords.TabStop = False
        '
        'SETTINGSFILEGB
        '
        Me.SETTINGSFILEGB.Controls.Add(Me.INIFileLayout)
        Me.SETTINGSFILEGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SETTINGSFILEGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Worked position: rows 0 to 3 take 65 + 130 + 60 + 142 = 397, and the 3-pixel margin puts
        ' this group at y 400.
        Me.SETTINGSFILEGB.Location = New System.Drawing.Point(3, 400)
        Me.SETTINGSFILEGB.Name = "SETTINGSFILEGB"
        Me.SETTINGSFILEGB.Size = New System.Drawing.Size(808, 59)
        Me.SETTINGSFILEGB.TabIndex = 4
        Me.SETTINGSFILEGB.TabStop = False
        ' This group box's Tag is the empty string, while the other group boxes each carry a key.
        Me.SETTINGSFILEGB.Tag = ""
        Me.SETTINGSFILEGB.Text = "inifile"
        '
        'INIFileLayout
        '
        Me.INIFileLayout.ColumnCount = 3
        Me.INIFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Two fixed 50-pixel columns hold the browse and clear buttons at x 702 and 752. The path
        ' box column takes the remaining 702 pixels.
        Me.INIFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.INIFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.INIFileLayout.Controls.Add(Me.BrowseSettingsFile, 1, 0)
        Me.INIFileLayout.Controls.Add(Me.LABEL_SETTINGSFILE_NAME, 0, 0)
        ' The clear button is added last but goes to column 2, so it sits to the right of the
        ' browse button no matter what the add order is.
        Me.INIFileLayout.Controls.Add(Me.ClearINI, 2, 0)
        Me.INIFileLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.INIFileLayout.Location = New System.Drawing.Point(3, 22)
        Me.INIFileLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.INIFileLayout.Name = "INIFileLayout"
        Me.INIFileLayout.RowCount = 1
        Me.INIFileLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.INIFileLayout.Size = New System.Drawing.Size(802, 34)
        Me.INIFileLayout.TabIndex = 0
        '
        'BrowseSettingsFile
        '
        Me.BrowseSettingsFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrowseSettingsFile.Location = New System.Drawing.Point(702, 0)
        Me.BrowseSettingsFile.Margin = New System.Windows.Forms.Padding(0)
        Me.BrowseSettingsFile.Name = "BrowseSettingsFile"
        Me.BrowseSettingsFile.Size = New System.Drawing.Size(50, 34)
        Me.BrowseSettingsFile.TabIndex = 1
        Me.BrowseSettingsFile.Text = "..."
        Me.BrowseSettingsFile.UseVisualStyleBackColor = True
        '
        'LABEL_SETTINGSFILE_NAME
        '
        Me.LABEL_SETTINGSFILE_NAME.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' Like the output name box, the settings path box starts red and read-only.
        Me.LABEL_SETTINGSFILE_NAME.BackColor = System.Drawing.Color.Red
        ' Like the output box, y 4 centres the 26-pixel box vertically in the 34-pixel row.
        Me.LABEL_SETTINGSFILE_NAME.Location = New System.Drawing.Point(3, 4)
        Me.LABEL_SETTINGSFILE_NAME.Name = "LABEL_SETTINGSFILE_NAME"
        Me.LABEL_SETTINGSFILE_NAME.ReadOnly = True
        Me.LABEL_SETTINGSFILE_NAME.Size = New System.Drawing.Size(696, 26)
        Me.LABEL_SETTINGSFILE_NAME.TabIndex = 0
        Me.LABEL_SETTINGSFILE_NAME.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ClearINI
        '
        Me.ClearINI.Dock = System.Windows.Forms.DockStyle.Fill
        ' The clear button shows only the scopa image from the project resources and sets no Text.
        Me.ClearINI.Image = My.Resources.Resources.scopa
        Me.ClearINI.Location = New System.Drawing.Point(752, 0)
        Me.ClearINI.Margin = New System.Windows.Forms.Padding(0)
        Me.ClearINI.Name = "ClearINI"
        Me.ClearINI.Size = New System.Drawing.Size(50, 34)
        Me.ClearINI.TabIndex = 2
        Me.ClearINI.UseVisualStyleBackColor = True
        '
        'namesFormatGB
        '
        Me.namesFormatGB.Controls.Add(Me.TABS_namesformat)
        Me.namesFormatGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.namesFormatGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Worked position: 65 + 130 + 60 = 255, plus the 3-pixel margin gives y 258.
        Me.namesFormatGB.Location = New System.Drawing.Point(3, 258)
        Me.namesFormatGB.Name = "namesFormatGB"
        ' This height is not fixed here. It is whatever the Percent row 3 has left, less margins,
        ' and it grows or shrinks as the form is resized.
        Me.namesFormatGB.Size = New System.Drawing.Size(808, 136)
        Me.namesFormatGB.TabIndex = 3
        Me.namesFormatGB.TabStop = False
        Me.namesFormatGB.Tag = "LABEL_NAMESFORMAT"
        Me.namesFormatGB.Text = "namesformat"
        '
        'TABS_namesformat
        '
        Me.TABS_namesformat.Controls.Add(Me.NF_Page1)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page2)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page3)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page4)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page5)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page6)
        Me.TABS_namesformat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TABS_namesformat.Location = New System.Drawing.Point(3, 22)
        Me.TABS_namesformat.Name = "TABS_namesformat"
        ' The form opens on the first tab added, NF_Page1 ("channels").
        Me.TABS_namesformat.SelectedIndex = 0
        ' 802 x 111 is the group's 808 - 6 width and its 136 - 22 - 3 height.
        Me.TABS_namesformat.Size = New System.Drawing.Size(802, 111)
        Me.TABS_namesformat.TabIndex = 0
        '
        'NF_Page1
        '
        Me.NF_Page1.Location = New System.Drawing.Point(4, 29)
        Me.NF_Page1.Name = "NF_Page1"
        Me.NF_Page1.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page1.Size = New System.Drawing.Size(794, 78)
        ' NF_Page1's TabIndex of 5 does not move it. It still shows as the first tab because it
        ' was added first.
        Me.NF_Page1.TabIndex = 5
        Me.NF_Page1.Text = "channels"
        ' No child controls are added to any of the six pages in this method.
        Me.NF_Page1.UseVisualStyleBackColor = True
        '
        'NF_Page2
        '
        Me.NF_Page2.Location = New System.Drawing.Point(4, 29)
        Me.NF_Page2.Name = "NF_Page2"
        Me.NF_Page2.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page2.Size = New System.Drawing.Size(794, 78)
        Me.NF_Page2.TabIndex = 1
        Me.NF_Page2.Text = "cal. values"
        Me.NF_Page2.UseVisualStyleBackColor = True
        '
        'NF_Page3
        '
        Me.NF_Page3.Location = New System.Drawing.Point(4, 29)
        Me.NF_Page3.Name = "NF_Page3"
        Me.NF_Page3.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page3.Size = New System.Drawing.Size(794, 78)
        Me.NF_Page3.TabIndex = 2
        Me.NF_Page3.Text = "cal. curves"
        Me.NF_Page3.UseVisualStyleBackColor = True
        '
        'NF_Page4
        '
        Me.NF_Page4.Location = New System.Drawing.Point(4, 29)
        Me.NF_Page4.Name = "NF_Page4"
        Me.NF_Page4.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page4.Size = New System.Drawing.Size(794, 78)
        Me.NF_Page4.TabIndex = 3
        Me.NF_Page4.Text = "cal. maps"
        Me.NF_Page4.UseVisualStyleBackColor = True
        '
        'NF_Page5
        '
        Me.NF_Page5.Location = New System.Drawing.Point(4, 29)
        Me.NF_Page5.Name = "NF_Page5"
        Me.NF_Page5.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page5.Size = New System.Drawing.Size(794, 78)
        Me.NF_Page5.TabIndex = 4
        Me.NF_Page5.Text = "cal. cuboids"
        Me.NF_Page5.UseVisualStyleBackColor = True
        '
        'NF_Page6
        '
        Me.NF_Page6.Location = New System.Drawing.Point(4, 29)
        Me.NF_Page6.Name = "NF_Page6"
        ' Unlike the other five pages, NF_Page6 sets no Padding.
        Me.NF_Page6.Size = New System.Drawing.Size(794, 78)
        Me.NF_Page6.TabIndex = 6
        Me.NF_Page6.Text = "cal. shared axis"
        Me.NF_Page6.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' This one-cell table only wraps optionsGB. optionsGB's 808 x 64 is the 814 x 70 cell less
        ' 3 pixels on every side.
        Me.TableLayoutPanel1.Controls.Add(Me.optionsGB, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 527)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(814, 70)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'optionsGB
        '
        Me.optionsGB.Controls.Add(Me.html_optionsLayout)
        ' Neither inner layout is docked. Both are placed by Location alone, at x 9 and x 461, and
        ' both start with Visible False, so until code shows them the options group draws only its
        ' frame.
        Me.optionsGB.Controls.Add(Me.A2_optionsLayout)
        Me.optionsGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.optionsGB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optionsGB.Location = New System.Drawing.Point(3, 3)
        Me.optionsGB.Name = "optionsGB"
        Me.optionsGB.Size = New System.Drawing.Size(808, 64)
        Me.optionsGB.TabIndex = 0
        Me.optionsGB.TabStop = False
        Me.optionsGB.Tag = "LABEL_A2_OPTIONS"
        Me.optionsGB.Text = "options"
        '
        'html_optionsLayout
        '
        Me.html_optionsLayout.ColumnCount = 2
        Me.html_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' 338 - 20 leaves 318 for the Percent column. After 3-pixel margins the checkbox is 312 x
        ' 39 inside the 45-pixel row.
        Me.html_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.html_optionsLayout.Controls.Add(Me.CHECK_HTML_OPEN_ONLY, 0, 0)
        ' 461 + 338 = 799, which is 808 - 9. The right gap of this layout therefore mirrors the
        ' 9-pixel left offset of A2_optionsLayout.
        Me.html_optionsLayout.Location = New System.Drawing.Point(461, 16)
        Me.html_optionsLayout.Name = "html_optionsLayout"
        Me.html_optionsLayout.RowCount = 1
        Me.html_optionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.html_optionsLayout.Size = New System.Drawing.Size(338, 45)
        Me.html_optionsLayout.TabIndex = 2
        Me.html_optionsLayout.Visible = False
        '
        'CHECK_HTML_OPEN_ONLY
        '
        Me.CHECK_HTML_OPEN_ONLY.AutoSize = True
        Me.CHECK_HTML_OPEN_ONLY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_HTML_OPEN_ONLY.Location = New System.Drawing.Point(3, 3)
        Me.CHECK_HTML_OPEN_ONLY.Name = "CHECK_HTML_OPEN_ONLY"
        Me.CHECK_HTML_OPEN_ONLY.Size = New System.Drawing.Size(312, 39)
        Me.CHECK_HTML_OPEN_ONLY.TabIndex = 0
        Me.CHECK_HTML_OPEN_ONLY.Tag = "CHECK_HTML_OPEN_ONLY"
        Me.CHECK_HTML_OPEN_ONLY.Text = "CHECK_HTML_OPEN_ONLY"
        Me.CHECK_HTML_OPEN_ONLY.UseVisualStyleBackColor = True
        '
        'A2_optionsLayout
        '
        Me.A2_optionsLayout.ColumnCount = 2
        Me.A2_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.A2_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        ' Both checkboxes are added at cell (0,0). The Location values show CHECK_NEW_DLL in
        ' column 1 and CHECK_A2_LogFile in column 0 at x = 3. Column 0 is 40% of the 373-pixel
        ' width, about 149, and adding the 3-pixel margin puts CHECK_NEW_DLL at x = 152.
        Me.A2_optionsLayout.Controls.Add(Me.CHECK_NEW_DLL, 0, 0)
        Me.A2_optionsLayout.Controls.Add(Me.CHECK_A2_LogFile, 0, 0)
        ' A2_optionsLayout sits at the same y of 16 as html_optionsLayout and is 45 high, which
        ' fits inside the 64-pixel group.
        Me.A2_optionsLayout.Location = New System.Drawing.Point(9, 16)
        Me.A2_optionsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.A2_optionsLayout.Name = "A2_optionsLayout"
        Me.A2_optionsLayout.RowCount = 1
        Me.A2_optionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.A2_optionsLayout.Size = New System.Drawing.Size(373, 45)
        Me.A2_optionsLayout.TabIndex = 1
        Me.A2_optionsLayout.Visible = False
        '
        'CHECK_NEW_DLL
        '
        Me.CHECK_NEW_DLL.AutoSize = True
        Me.CHECK_NEW_DLL.Location = New System.Drawing.Point(152, 3)
        Me.CHECK_NEW_DLL.Name = "CHECK_NEW_DLL"
        Me.CHECK_NEW_DLL.Size = New System.Drawing.Size(87, 24)
        Me.CHECK_NEW_DLL.TabIndex = 1
        Me.CHECK_NEW_DLL.Tag = "CHECK_USE_NEW_DLL"
        Me.CHECK_NEW_DLL.Text = "new dll"
        Me.CHECK_NEW_DLL.UseVisualStyleBackColor = True
        ' This checkbox stays hidden even when A2_optionsLayout is made visible, because its own
        ' Visible is also False.
        Me.CHECK_NEW_DLL.Visible = False
        '
        'CHECK_A2_LogFile
        '
        Me.CHECK_A2_LogFile.AutoSize = True
        ' CHECK_A2_LogFile is the only control in the options group that does not have Visible
        ' False set on itself or on its containing layout. So it appears as soon as
        ' A2_optionsLayout is made visible.
        Me.CHECK_A2_LogFile.Location = New System.Drawing.Point(3, 3)
        Me.CHECK_A2_LogFile.Name = "CHECK_A2_LogFile"
        Me.CHECK_A2_LogFile.Size = New System.Drawing.Size(133, 24)
        Me.CHECK_A2_LogFile.TabIndex = 0
        Me.CHECK_A2_LogFile.Tag = "CHECK_A2_LogFile"
        Me.CHECK_A2_LogFile.Text = "logfileiferrors"
        Me.CHECK_A2_LogFile.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.COMMAND_save)
        Me.Panel1.Controls.Add(Me.COMMAND_Export)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 600)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(808, 34)
        Me.Panel1.TabIndex = 7
        '
        'COMMAND_save
        '
        Me.COMMAND_save.Anchor = System.Windows.Forms.AnchorStyles.Right
        ' Save and Export both start disabled, and nothing in this method enables them.
        Me.COMMAND_save.Enabled = False
        Me.COMMAND_save.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Worked position: the export button ends at 706 + 100 = 806, 2 pixels short of the
        ' 808-pixel panel. The save button ends at 602 + 100 = 702, leaving a 4-pixel gap before
        ' 706.
        Me.COMMAND_save.Location = New System.Drawing.Point(602, 2)
        Me.COMMAND_save.Margin = New System.Windows.Forms.Padding(2)
        Me.COMMAND_save.Name = "COMMAND_save"
        Me.COMMAND_save.Size = New System.Drawing.Size(100, 30)
        Me.COMMAND_save.TabIndex = 0
        Me.COMMAND_save.Tag = "COMMAND_save"
        Me.COMMAND_save.Text = "save"
        Me.COMMAND_save.UseVisualStyleBackColor = True
        '
        'COMMAND_Export
        '
        Me.COMMAND_Export.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.COMMAND_Export.Enabled = False
        Me.COMMAND_Export.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' With Panel1 34 high, y 2 and height 30 leave 2 pixels above and below the button.
        Me.COMMAND_Export.Location = New System.Drawing.Point(706, 2)
        Me.COMMAND_Export.Margin = New System.Windows.Forms.Padding(2)
        Me.COMMAND_Export.Name = "COMMAND_Export"
        Me.COMMAND_Export.Size = New System.Drawing.Size(100, 30)
        Me.COMMAND_Export.TabIndex = 1
        Me.COMMAND_Export.Tag = "COMMAND_Export"
        Me.COMMAND_Export.Text = "a2l/html"
        Me.COMMAND_Export.UseVisualStyleBackColor = True
        '
        'languagesGroup
        '
        Me.languagesGroup.Controls.Add(Me.idoptionslayout)
        Me.languagesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.languagesGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Worked position: row 0's 65 plus the 3-pixel margin gives y 68.
        Me.languagesGroup.Location = New System.Drawing.Point(3, 68)
        Me.languagesGroup.Name = "languagesGroup"
        Me.languagesGroup.Size = New System.Drawing.Size(808, 124)
        Me.languagesGroup.TabIndex = 1
        Me.languagesGroup.TabStop = False
        Me.languagesGroup.Tag = "LABEL_LANGUAGE"
        Me.languagesGroup.Text = "lgb"
        '
        'idoptionslayout
        '
        Me.idoptionslayout.ColumnCount = 3
        ' The three columns split the 802-pixel width as 15/25/60 percent, about 120, 200 and 481
        ' pixels. That is why Lingue sits at x 123 with width 194, which is 200 less 3-pixel
        ' margins on each side, and why the checkboxes start at x 323.
        Me.idoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.idoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.idoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        ' The language label and combo occupy row 0 of columns 0 and 1. The three checkboxes fill
        ' column 2, one per row, so rows 1 and 2 of the first two columns stay empty.
        Me.idoptionslayout.Controls.Add(Me.Lingue, 1, 0)
        Me.idoptionslayout.Controls.Add(Me.Languagelabel, 0, 0)
        Me.idoptionslayout.Controls.Add(Me.replaceDisplayIdentifierWithAsap3Name, 2, 0)
        Me.idoptionslayout.Controls.Add(Me.replaceNameWithAsap3Name, 2, 1)
        Me.idoptionslayout.Controls.Add(Me.replaceRelatedChannelWithLabelIfMissing, 2, 2)
        Me.idoptionslayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.idoptionslayout.Location = New System.Drawing.Point(3, 22)
        Me.idoptionslayout.Name = "idoptionslayout"
        Me.idoptionslayout.RowCount = 3
        ' These are three equal rows of 99 / 3 = 33 pixels, leaving the checkboxes 27 high after
        ' margins. Lingue and its label occupy only row 0.
        Me.idoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.idoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.idoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        ' 802 x 99 is the group's 808 - 6 width and its 124 - 22 - 3 height.
        Me.idoptionslayout.Size = New System.Drawing.Size(802, 99)
        Me.idoptionslayout.TabIndex = 0
        '
        'Lingue
        '
        Me.Lingue.Dock = System.Windows.Forms.DockStyle.Fill
        ' DropDownList lets the user only pick a listed language, not type one.
        Me.Lingue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Lingue.FormattingEnabled = True
        Me.Lingue.Location = New System.Drawing.Point(123, 3)
        Me.Lingue.Name = "Lingue"
        Me.Lingue.Size = New System.Drawing.Size(194, 28)
        Me.Lingue.TabIndex = 0
        '
        'Languagelabel
        '
        Me.Languagelabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Languagelabel.AutoSize = True
        Me.Languagelabel.Location = New System.Drawing.Point(3, 6)
        Me.Languagelabel.Name = "Languagelabel"
        Me.Languagelabel.Size = New System.Drawing.Size(114, 20)
        Me.Languagelabel.TabIndex = 0
        Me.Languagelabel.Tag = "LABEL_LANGUAGE_SELECTION"
        Me.Languagelabel.Text = "lingua:"
        Me.Languagelabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'replaceDisplayIdentifierWithAsap3Name
        '
        Me.replaceDisplayIdentifierWithAsap3Name.AutoSize = True
        ' CheckAlign and TextAlign are both MiddleRight, so the box and its caption line up along
        ' the right edge of the column.
        Me.replaceDisplayIdentifierWithAsap3Name.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceDisplayIdentifierWithAsap3Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.replaceDisplayIdentifierWithAsap3Name.Location = New System.Drawing.Point(323, 3)
        Me.replaceDisplayIdentifierWithAsap3Name.Name = "replaceDisplayIdentifierWithAsap3Name"
        Me.replaceDisplayIdentifierWithAsap3Name.Size = New System.Drawing.Size(476, 27)
        Me.replaceDisplayIdentifierWithAsap3Name.TabIndex = 1
        Me.replaceDisplayIdentifierWithAsap3Name.Tag = "CHECK_REPLACE_DISPLAY_IDENTIFIER_WITH_ASAP3_NAME"
        Me.replaceDisplayIdentifierWithAsap3Name.Text = "sostituisci DISPLAY IDENTIFIER con nome asap3 se disponibile"
        Me.replaceDisplayIdentifierWithAsap3Name.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceDisplayIdentifierWithAsap3Name.UseVisualStyleBackColor = True
        '
        'replaceNameWithAsap3Name
        '
        Me.replaceNameWithAsap3Name.AutoSize = True
        Me.replaceNameWithAsap3Name.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceNameWithAsap3Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.replaceNameWithAsap3Name.Location = New System.Drawing.Point(323, 36)
        Me.replaceNameWithAsap3Name.Name = "replaceNameWithAsap3Name"
        Me.replaceNameWithAsap3Name.Size = New System.Drawing.Size(476, 27)
        Me.replaceNameWithAsap3Name.TabIndex = 2
        Me.replaceNameWithAsap3Name.Tag = "CHECK_REPLACE_NAME_WITH_ASAP3_NAME"
        Me.replaceNameWithAsap3Name.Text = "sostituisci NOME con nome asap3 se disponibile"
        Me.replaceNameWithAsap3Name.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceNameWithAsap3Name.UseVisualStyleBackColor = True
        '
        'replaceRelatedChannelWithLabelIfMissing
        '
        Me.replaceRelatedChannelWithLabelIfMissing.AutoSize = True
        Me.replaceRelatedChannelWithLabelIfMissing.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceRelatedChannelWithLabelIfMissing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.replaceRelatedChannelWithLabelIfMissing.Location = New System.Drawing.Point(323, 69)
        Me.replaceRelatedChannelWithLabelIfMissing.Name = "replaceRelatedChannelWithLabelIfMissing"
        Me.replaceRelatedChannelWithLabelIfMissing.Size = New System.Drawing.Size(476, 27)
        Me.replaceRelatedChannelWithLabelIfMissing.TabIndex = 3
        Me.replaceRelatedChannelWithLabelIfMissing.Tag = "CHECK_REPLACE_RELATED_CHANNEL_WITH_LABEL_IF_MISSING"
        Me.replaceRelatedChannelWithLabelIfMissing.Text = "sostituisci canale collegato con etichetta se manca"
        Me.replaceRelatedChannelWithLabelIfMissing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceRelatedChannelWithLabelIfMissing.UseVisualStyleBackColor = True
        '
        'DescriptorGroups
        '
        Me.DescriptorGroups.Controls.Add(Me.Descrittori)
        ' The group box itself fills row 2 of the outer table, while its combo box is docked to
        ' one side inside it.
        Me.DescriptorGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorGroups.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptorGroups.Location = New System.Drawing.Point(3, 198)
        Me.DescriptorGroups.Name = "DescriptorGroups"
        Me.DescriptorGroups.Size = New System.Drawing.Size(808, 54)
        Me.DescriptorGroups.TabIndex = 2
        Me.DescriptorGroups.TabStop = False
        Me.DescriptorGroups.Tag = "LABEL_DESCRIPTOR"
        Me.DescriptorGroups.Text = "dgb"
        '
        'Descrittori
        '
        Me.Descrittori.Dock = System.Windows.Forms.DockStyle.Right
        ' Descrittori starts disabled and keeps the default DropDown style. Once enabled, it
        ' accepts typed text as well as picks from the list.
        Me.Descrittori.Enabled = False
        Me.Descrittori.FormattingEnabled = True
        Me.Descrittori.Location = New System.Drawing.Point(326, 22)
        Me.Descrittori.Name = "Descrittori"
        Me.Descrittori.Size = New System.Drawing.Size(479, 28)
        Me.Descrittori.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 639)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(814, 22)
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'updateTimer
        '
        Me.GetUpdateTimer().Interval = 1000
        '
        'refreshTimer
        '
        Me.GetRefreshTimer().Interval = 500
        '
        'FrmExport
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        ' The white back colour is set on the form. Child controls that do not set their own
        ' colour can take it from the form.
        Me.BackColor = System.Drawing.Color.White
        ' ClientSize matches the Size given to ASAP2_Main_Layout, which fills the form. With
        ' AutoScaleMode None, none of the pixel sizes in this method are scaled for DPI or font.
        Me.ClientSize = New System.Drawing.Size(814, 661)
        ' The outer layout is added to the form only after all its rows and children are
        ' configured.
        Me.Controls.Add(Me.ASAP2_Main_Layout)
        ' The form's font is the same 8.25 pt font that the group boxes and buttons set for
        ' themselves.
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GetObject returns an Object, and CType converts it to Icon for the form.
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        ' KeyPreview makes the form receive key events before the focused control does.
        Me.KeyPreview = True
        ' MinimumSize is the outer window size, including border and caption, while ClientSize
        ' excludes them. This floor keeps the window near its designed size, since shrinking it
        ' takes height only from the Percent names-format row.
        Me.MinimumSize = New System.Drawing.Size(830, 700)
        ' The form's Name is "FrmExport", which differs from the class name ExportForm.
        Me.Name = "FrmExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        ' The title "frmExport" is only the text set here. Any other caption must be assigned from
        ' code.
        Me.Text = "frmExport"
        ' Each container resumes with False, so no layout pass runs at each step. PerformLayout
        ' then forces a pass only on the panels that hold child controls. The form itself resumes
        ' last, after all its children are set up.
        Me.ASAP2_Main_Layout.ResumeLayout(False)
        ' The outer table lays out its rows once here, after all its children have been added and
        ' sized.
        Me.ASAP2_Main_Layout.PerformLayout()
        Me.outpufileGB.ResumeLayout(False)
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.validationGB.ResumeLayout(False)
        Me.ValidationLayout.ResumeLayout(False)
        ' The picture boxes end initialization after ValidationLayout resumes. The EndInit calls
        ' run in the same order as their BeginInit calls.
        CType(Me.calibvalimage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.channelvalimage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.textrecords, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SETTINGSFILEGB.ResumeLayout(False)
        Me.INIFileLayout.ResumeLayout(False)
        Me.INIFileLayout.PerformLayout()
        Me.namesFormatGB.ResumeLayout(False)
        ' The tab control resumes without a PerformLayout call, because its pages add no child
        ' controls in this method.
        Me.TABS_namesformat.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.optionsGB.ResumeLayout(False)
        Me.html_optionsLayout.ResumeLayout(False)
        Me.html_optionsLayout.PerformLayout()
        Me.A2_optionsLayout.ResumeLayout(False)
        Me.A2_optionsLayout.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.languagesGroup.ResumeLayout(False)
        Me.idoptionslayout.ResumeLayout(False)
        Me.idoptionslayout.PerformLayout()
        Me.DescriptorGroups.ResumeLayout(False)
        ' Because the form resumes with False, its own layout pass waits for the next layout
        ' event, such as the form being shown.
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
