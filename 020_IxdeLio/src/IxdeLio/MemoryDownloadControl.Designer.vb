Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MemoryDownloadControl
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MemoryDownloadControl))
        Me.MemoryDownloadGroupBox = New System.Windows.Forms.GroupBox()
        Me.dataGroupBox = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Value_Size = New System.Windows.Forms.TextBox()
        Me.Value_XA_StartAddress = New System.Windows.Forms.TextBox()
        Me.Value_Type = New System.Windows.Forms.TextBox()
        Me.Value_Description = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label_MD_Description = New System.Windows.Forms.Label()
        Me.Label_MD_Type = New System.Windows.Forms.Label()
        Me.Label_MD_XA_StartAddress = New System.Windows.Forms.Label()
        Me.Label_MD_Size = New System.Windows.Forms.Label()
        Me.LABEL_MD_ASCII = New System.Windows.Forms.Label()
        Me.LABEL_MD_COMPARISON = New System.Windows.Forms.Label()
        Me.Value_MaxDownloadBuffer = New System.Windows.Forms.TextBox()
        Me.Check_Comparison = New System.Windows.Forms.CheckBox()
        Me.Combo_ASCII = New System.Windows.Forms.ComboBox()
        Me.LABEL_MD_MAXDOWNLOADBUFFER = New System.Windows.Forms.Label()
        Me.MemoryDownloadNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem1 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MemoryDownloadNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.MemoryDownloadGroupBox.SuspendLayout()
        Me.dataGroupBox.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.MemoryDownloadNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MemoryDownloadNavigator.SuspendLayout()
        Me.SuspendLayout()
        '
        'MemoryDownloadGroupBox
        '
        Me.MemoryDownloadGroupBox.Controls.Add(Me.dataGroupBox)
        Me.MemoryDownloadGroupBox.Controls.Add(Me.MemoryDownloadNavigator)
        Me.MemoryDownloadGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MemoryDownloadGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.MemoryDownloadGroupBox.Name = "MemoryDownloadGroupBox"
        Me.MemoryDownloadGroupBox.Size = New System.Drawing.Size(683, 503)
        Me.MemoryDownloadGroupBox.TabIndex = 0
        Me.MemoryDownloadGroupBox.TabStop = False
        '
        'dataGroupBox
        '
        Me.dataGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGroupBox.Controls.Add(Me.TableLayoutPanel2)
        Me.dataGroupBox.Location = New System.Drawing.Point(5, 38)
        Me.dataGroupBox.Name = "dataGroupBox"
        Me.dataGroupBox.Size = New System.Drawing.Size(674, 464)
        Me.dataGroupBox.TabIndex = 2
        Me.dataGroupBox.TabStop = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 490.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Value_Size, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Value_XA_StartAddress, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Value_Type, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Value_Description, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label_MD_Description, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label_MD_Type, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label_MD_XA_StartAddress, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label_MD_Size, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.LABEL_MD_ASCII, 0, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.LABEL_MD_COMPARISON, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.Value_MaxDownloadBuffer, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Check_Comparison, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.Combo_ASCII, 1, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.LABEL_MD_MAXDOWNLOADBUFFER, 0, 5)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 10
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(668, 445)
        Me.TableLayoutPanel2.TabIndex = 2
        Me.TableLayoutPanel2.Tag = "AVAILABLEBYTES"
        '
        'Value_Size
        '
        Me.Value_Size.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_Size.Location = New System.Drawing.Point(490, 104)
        Me.Value_Size.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_Size.Name = "Value_Size"
        Me.Value_Size.Size = New System.Drawing.Size(178, 20)
        Me.Value_Size.TabIndex = 7
        Me.Value_Size.Tag = "Size"
        '
        'Value_XA_StartAddress
        '
        Me.Value_XA_StartAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_StartAddress.Location = New System.Drawing.Point(490, 78)
        Me.Value_XA_StartAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_StartAddress.Name = "Value_XA_StartAddress"
        Me.Value_XA_StartAddress.Size = New System.Drawing.Size(178, 20)
        Me.Value_XA_StartAddress.TabIndex = 5
        Me.Value_XA_StartAddress.Tag = "XA_StartAddress"
        '
        'Value_Type
        '
        Me.Value_Type.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_Type.Location = New System.Drawing.Point(490, 52)
        Me.Value_Type.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_Type.Name = "Value_Type"
        Me.Value_Type.Size = New System.Drawing.Size(178, 20)
        Me.Value_Type.TabIndex = 3
        Me.Value_Type.Tag = "Type"
        '
        'Value_Description
        '
        Me.Value_Description.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_Description.Location = New System.Drawing.Point(490, 26)
        Me.Value_Description.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_Description.Name = "Value_Description"
        Me.Value_Description.Size = New System.Drawing.Size(178, 20)
        Me.Value_Description.TabIndex = 1
        Me.Value_Description.Tag = "Description"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(490, 156)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Tag = "LABEL_D_CHANNELSCOUNT_OFFLINE"
        '
        'Label_MD_Description
        '
        Me.Label_MD_Description.AutoSize = True
        Me.Label_MD_Description.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_MD_Description.Location = New System.Drawing.Point(0, 26)
        Me.Label_MD_Description.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_MD_Description.Name = "Label_MD_Description"
        Me.Label_MD_Description.Size = New System.Drawing.Size(490, 26)
        Me.Label_MD_Description.TabIndex = 0
        Me.Label_MD_Description.Tag = "LABEL_MD_DESCRIPTION"
        Me.Label_MD_Description.Text = "LABEL_MD_DESCRIPTION"
        '
        'Label_MD_Type
        '
        Me.Label_MD_Type.AutoSize = True
        Me.Label_MD_Type.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_MD_Type.Location = New System.Drawing.Point(0, 52)
        Me.Label_MD_Type.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_MD_Type.Name = "Label_MD_Type"
        Me.Label_MD_Type.Size = New System.Drawing.Size(490, 26)
        Me.Label_MD_Type.TabIndex = 2
        Me.Label_MD_Type.Tag = "LABEL_MD_TYPE"
        Me.Label_MD_Type.Text = "LABEL_MD_TYPE"
        '
        'Label_MD_XA_StartAddress
        '
        Me.Label_MD_XA_StartAddress.AutoSize = True
        Me.Label_MD_XA_StartAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_MD_XA_StartAddress.Location = New System.Drawing.Point(0, 78)
        Me.Label_MD_XA_StartAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_MD_XA_StartAddress.Name = "Label_MD_XA_StartAddress"
        Me.Label_MD_XA_StartAddress.Size = New System.Drawing.Size(490, 26)
        Me.Label_MD_XA_StartAddress.TabIndex = 4
        Me.Label_MD_XA_StartAddress.Tag = "LABEL_MD_XA_STARTADDRESS"
        Me.Label_MD_XA_StartAddress.Text = "LABEL_MD_XA_STARTADDRESS"
        '
        'Label_MD_Size
        '
        Me.Label_MD_Size.AutoSize = True
        Me.Label_MD_Size.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_MD_Size.Location = New System.Drawing.Point(0, 104)
        Me.Label_MD_Size.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_MD_Size.Name = "Label_MD_Size"
        Me.Label_MD_Size.Size = New System.Drawing.Size(490, 26)
        Me.Label_MD_Size.TabIndex = 6
        Me.Label_MD_Size.Tag = "LABEL_MD_SIZE"
        Me.Label_MD_Size.Text = "LABEL_MD_SIZE"
        '
        'LABEL_MD_ASCII
        '
        Me.LABEL_MD_ASCII.AutoSize = True
        Me.LABEL_MD_ASCII.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_MD_ASCII.Location = New System.Drawing.Point(0, 182)
        Me.LABEL_MD_ASCII.Margin = New System.Windows.Forms.Padding(0)
        Me.LABEL_MD_ASCII.Name = "LABEL_MD_ASCII"
        Me.LABEL_MD_ASCII.Size = New System.Drawing.Size(490, 26)
        Me.LABEL_MD_ASCII.TabIndex = 10
        Me.LABEL_MD_ASCII.Tag = "LABEL_MD_ASCII"
        Me.LABEL_MD_ASCII.Text = "LABEL_MD_ASCII"
        '
        'LABEL_MD_COMPARISON
        '
        Me.LABEL_MD_COMPARISON.AutoSize = True
        Me.LABEL_MD_COMPARISON.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_MD_COMPARISON.Location = New System.Drawing.Point(0, 208)
        Me.LABEL_MD_COMPARISON.Margin = New System.Windows.Forms.Padding(0)
        Me.LABEL_MD_COMPARISON.Name = "LABEL_MD_COMPARISON"
        Me.LABEL_MD_COMPARISON.Size = New System.Drawing.Size(490, 26)
        Me.LABEL_MD_COMPARISON.TabIndex = 12
        Me.LABEL_MD_COMPARISON.Tag = "LABEL_MD_COMPARISON"
        Me.LABEL_MD_COMPARISON.Text = "LABEL_MD_COMPARISON"
        '
        'Value_MaxDownloadBuffer
        '
        Me.Value_MaxDownloadBuffer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_MaxDownloadBuffer.Location = New System.Drawing.Point(490, 130)
        Me.Value_MaxDownloadBuffer.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_MaxDownloadBuffer.Name = "Value_MaxDownloadBuffer"
        Me.Value_MaxDownloadBuffer.Size = New System.Drawing.Size(178, 20)
        Me.Value_MaxDownloadBuffer.TabIndex = 8
        Me.Value_MaxDownloadBuffer.Tag = "MaxDownloadBuffer"
        '
        'Check_Comparison
        '
        Me.Check_Comparison.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Check_Comparison.AutoSize = True
        Me.Check_Comparison.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Check_Comparison.Location = New System.Drawing.Point(493, 211)
        Me.Check_Comparison.Name = "Check_Comparison"
        Me.Check_Comparison.Size = New System.Drawing.Size(172, 20)
        Me.Check_Comparison.TabIndex = 13
        Me.Check_Comparison.Tag = "Comparison"
        Me.Check_Comparison.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Check_Comparison.UseVisualStyleBackColor = True
        '
        'Combo_ASCII
        '
        Me.Combo_ASCII.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Combo_ASCII.FormattingEnabled = True
        Me.Combo_ASCII.Items.AddRange(New Object() {"0", "1", "2", "4"})
        Me.Combo_ASCII.Location = New System.Drawing.Point(490, 182)
        Me.Combo_ASCII.Margin = New System.Windows.Forms.Padding(0)
        Me.Combo_ASCII.Name = "Combo_ASCII"
        Me.Combo_ASCII.Size = New System.Drawing.Size(178, 21)
        Me.Combo_ASCII.TabIndex = 11
        Me.Combo_ASCII.Tag = "ASCII"
        '
        'LABEL_MD_MAXDOWNLOADBUFFER
        '
        Me.LABEL_MD_MAXDOWNLOADBUFFER.AutoSize = True
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Location = New System.Drawing.Point(0, 130)
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Margin = New System.Windows.Forms.Padding(0)
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Name = "LABEL_MD_MAXDOWNLOADBUFFER"
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Size = New System.Drawing.Size(490, 26)
        Me.LABEL_MD_MAXDOWNLOADBUFFER.TabIndex = 33
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Tag = "LABEL_MD_MAXDOWNLOADBUFFER"
        Me.LABEL_MD_MAXDOWNLOADBUFFER.Text = "LABEL_MD_MAXDOWNLOADBUFFER"
        '
        'MemoryDownloadNavigator
        '
        Me.MemoryDownloadNavigator.AddNewItem = Nothing
        Me.MemoryDownloadNavigator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MemoryDownloadNavigator.AutoSize = False
        Me.MemoryDownloadNavigator.CountItem = Me.BindingNavigatorCountItem1
        Me.MemoryDownloadNavigator.DeleteItem = Nothing
        Me.MemoryDownloadNavigator.Dock = System.Windows.Forms.DockStyle.None
        Me.MemoryDownloadNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MemoryDownloadNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem1, Me.BindingNavigatorMovePreviousItem1, Me.BindingNavigatorSeparator3, Me.MemoryDownloadNavigatorPositionItem, Me.BindingNavigatorCountItem1, Me.BindingNavigatorSeparator4, Me.BindingNavigatorMoveNextItem1, Me.BindingNavigatorMoveLastItem1, Me.BindingNavigatorSeparator5, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorDeleteItem})
        Me.MemoryDownloadNavigator.Location = New System.Drawing.Point(3, 10)
        Me.MemoryDownloadNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem1
        Me.MemoryDownloadNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem1
        Me.MemoryDownloadNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem1
        Me.MemoryDownloadNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem1
        Me.MemoryDownloadNavigator.Name = "MemoryDownloadNavigator"
        Me.MemoryDownloadNavigator.PositionItem = Me.MemoryDownloadNavigatorPositionItem
        Me.MemoryDownloadNavigator.Size = New System.Drawing.Size(677, 30)
        Me.MemoryDownloadNavigator.TabIndex = 1
        Me.MemoryDownloadNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem1
        '
        Me.BindingNavigatorCountItem1.Name = "BindingNavigatorCountItem1"
        Me.BindingNavigatorCountItem1.Size = New System.Drawing.Size(35, 27)
        Me.BindingNavigatorCountItem1.Text = "of {0}"
        Me.BindingNavigatorCountItem1.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem1
        '
        Me.BindingNavigatorMoveFirstItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem1.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem1.Name = "BindingNavigatorMoveFirstItem1"
        Me.BindingNavigatorMoveFirstItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem1.Size = New System.Drawing.Size(23, 27)
        '
        'BindingNavigatorMovePreviousItem1
        '
        Me.BindingNavigatorMovePreviousItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem1.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem1.Name = "BindingNavigatorMovePreviousItem1"
        Me.BindingNavigatorMovePreviousItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem1.Size = New System.Drawing.Size(23, 27)
        '
        'BindingNavigatorSeparator3
        '
        Me.BindingNavigatorSeparator3.Name = "BindingNavigatorSeparator3"
        Me.BindingNavigatorSeparator3.Size = New System.Drawing.Size(6, 30)
        '
        'MemoryDownloadNavigatorPositionItem
        '
        Me.MemoryDownloadNavigatorPositionItem.AccessibleName = "Position"
        Me.MemoryDownloadNavigatorPositionItem.AutoSize = False
        Me.MemoryDownloadNavigatorPositionItem.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MemoryDownloadNavigatorPositionItem.Name = "MemoryDownloadNavigatorPositionItem"
        Me.MemoryDownloadNavigatorPositionItem.Size = New System.Drawing.Size(50, 23)
        Me.MemoryDownloadNavigatorPositionItem.Text = "0"
        Me.MemoryDownloadNavigatorPositionItem.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator4
        '
        Me.BindingNavigatorSeparator4.Name = "BindingNavigatorSeparator4"
        Me.BindingNavigatorSeparator4.Size = New System.Drawing.Size(6, 30)
        '
        'BindingNavigatorMoveNextItem1
        '
        Me.BindingNavigatorMoveNextItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem1.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem1.Name = "BindingNavigatorMoveNextItem1"
        Me.BindingNavigatorMoveNextItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem1.Size = New System.Drawing.Size(23, 27)
        '
        'BindingNavigatorMoveLastItem1
        '
        Me.BindingNavigatorMoveLastItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem1.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem1.Name = "BindingNavigatorMoveLastItem1"
        Me.BindingNavigatorMoveLastItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem1.Size = New System.Drawing.Size(23, 27)
        '
        'BindingNavigatorSeparator5
        '
        Me.BindingNavigatorSeparator5.Name = "BindingNavigatorSeparator5"
        Me.BindingNavigatorSeparator5.Size = New System.Drawing.Size(6, 30)
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItem.Image = CType(resources.GetObject("BindingNavigatorAddNewItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(23, 27)
        Me.BindingNavigatorAddNewItem.Text = "Add new"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(23, 27)
        Me.BindingNavigatorDeleteItem.Text = "Delete"
        '
        'MemoryDownloadControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.MemoryDownloadGroupBox)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "MemoryDownloadControl"
        Me.Size = New System.Drawing.Size(683, 503)
        Me.MemoryDownloadGroupBox.ResumeLayout(False)
        Me.dataGroupBox.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.MemoryDownloadNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MemoryDownloadNavigator.ResumeLayout(False)
        Me.MemoryDownloadNavigator.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MemoryDownloadGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MemoryDownloadNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MemoryDownloadNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorDeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents dataGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Value_Size As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_StartAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_Type As System.Windows.Forms.TextBox
    Friend WithEvents Value_Description As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label_MD_Description As System.Windows.Forms.Label
    Friend WithEvents Label_MD_Type As System.Windows.Forms.Label
    Friend WithEvents Label_MD_XA_StartAddress As System.Windows.Forms.Label
    Friend WithEvents Label_MD_Size As System.Windows.Forms.Label
    Friend WithEvents LABEL_MD_ASCII As System.Windows.Forms.Label
    Friend WithEvents LABEL_MD_COMPARISON As System.Windows.Forms.Label
    Friend WithEvents Value_MaxDownloadBuffer As System.Windows.Forms.TextBox
    Friend WithEvents Check_Comparison As System.Windows.Forms.CheckBox
    Friend WithEvents Combo_ASCII As System.Windows.Forms.ComboBox
    Friend WithEvents LABEL_MD_MAXDOWNLOADBUFFER As System.Windows.Forms.Label
End Class
End Namespace
