Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GroupsControl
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

    'NOTA: la procedura che segue è richiesta dalla Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GroupsControl))
        Me.GroupLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GrorpIDLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.BUTTON_CHANGEGROUPNAME = New System.Windows.Forms.Button()
        Me.Panel58 = New System.Windows.Forms.Panel()
        Me.GROUPIDLABEL = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GROUP_VISIBLE = New System.Windows.Forms.CheckBox()
        Me.Panel57 = New System.Windows.Forms.Panel()
        Me.GROUP_ID = New System.Windows.Forms.Label()
        Me.GroupsNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem2 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem2 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem2 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Groups_Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem2 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem2 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Groups_Navigator_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Groups_Navigator_Elimina = New System.Windows.Forms.ToolStripButton()
        Me.Groups_Navigator_EliminaInutilizzati = New System.Windows.Forms.ToolStripButton()
        Me.Groups_navigator_Reorganize = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Group = New System.Windows.Forms.ToolStripTextBox()
        Me.UsedUnusedSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GroupRelatedObjectsGroupBox = New System.Windows.Forms.GroupBox()
        Me.LayoutObjects = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupRelatedObjectsList = New System.Windows.Forms.DataGridView()
        Me.GroupFreeObjectsGroupBox = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupFreeObjectsList = New System.Windows.Forms.DataGridView()
        Me.GroupsAndNotes = New System.Windows.Forms.SplitContainer()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GROUP_DATAGRID = New System.Windows.Forms.DataGridView()
        Me.NotesGroupBox = New System.Windows.Forms.GroupBox()
        Me.NotesControl = New System.Windows.Forms.TextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupLayout.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GrorpIDLayout.SuspendLayout()
        Me.Panel58.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel57.SuspendLayout()
        CType(Me.GroupsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupsNavigator.SuspendLayout()
        CType(Me.UsedUnusedSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UsedUnusedSplitContainer.Panel1.SuspendLayout()
        Me.UsedUnusedSplitContainer.Panel2.SuspendLayout()
        Me.UsedUnusedSplitContainer.SuspendLayout()
        Me.GroupRelatedObjectsGroupBox.SuspendLayout()
        Me.LayoutObjects.SuspendLayout()
        CType(Me.GroupRelatedObjectsList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupFreeObjectsGroupBox.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.GroupFreeObjectsList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupsAndNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupsAndNotes.Panel1.SuspendLayout()
        Me.GroupsAndNotes.Panel2.SuspendLayout()
        Me.GroupsAndNotes.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.GROUP_DATAGRID, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NotesGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupLayout
        '
        Me.GroupLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.GroupLayout.ColumnCount = 1
        Me.GroupLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GroupLayout.Controls.Add(Me.GroupBox4, 0, 1)
        Me.GroupLayout.Controls.Add(Me.GroupsNavigator, 0, 0)
        Me.GroupLayout.Controls.Add(Me.UsedUnusedSplitContainer, 0, 3)
        Me.GroupLayout.Controls.Add(Me.GroupsAndNotes, 0, 2)
        Me.GroupLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupLayout.Location = New System.Drawing.Point(0, 0)
        Me.GroupLayout.Name = "GroupLayout"
        Me.GroupLayout.RowCount = 4
        Me.GroupLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.GroupLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.GroupLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GroupLayout.Size = New System.Drawing.Size(696, 570)
        Me.GroupLayout.TabIndex = 9
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.GrorpIDLayout)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(4, 40)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(688, 64)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Tag = "LABEL_C_GROUPID"
        Me.GroupBox4.Text = "GROUP_ID"
        '
        'GrorpIDLayout
        '
        Me.GrorpIDLayout.ColumnCount = 6
        Me.GrorpIDLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.GrorpIDLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.GrorpIDLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.GrorpIDLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.GrorpIDLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.GrorpIDLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.GrorpIDLayout.Controls.Add(Me.BUTTON_CHANGEGROUPNAME, 3, 0)
        Me.GrorpIDLayout.Controls.Add(Me.Panel58, 0, 0)
        Me.GrorpIDLayout.Controls.Add(Me.Panel1, 5, 0)
        Me.GrorpIDLayout.Controls.Add(Me.Panel57, 1, 0)
        Me.GrorpIDLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.GrorpIDLayout.Location = New System.Drawing.Point(3, 16)
        Me.GrorpIDLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.GrorpIDLayout.Name = "GrorpIDLayout"
        Me.GrorpIDLayout.RowCount = 1
        Me.GrorpIDLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GrorpIDLayout.Size = New System.Drawing.Size(682, 35)
        Me.GrorpIDLayout.TabIndex = 0
        '
        'BUTTON_CHANGEGROUPNAME
        '
        Me.BUTTON_CHANGEGROUPNAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BUTTON_CHANGEGROUPNAME.Location = New System.Drawing.Point(426, 0)
        Me.BUTTON_CHANGEGROUPNAME.Margin = New System.Windows.Forms.Padding(0)
        Me.BUTTON_CHANGEGROUPNAME.Name = "BUTTON_CHANGEGROUPNAME"
        Me.BUTTON_CHANGEGROUPNAME.Size = New System.Drawing.Size(139, 35)
        Me.BUTTON_CHANGEGROUPNAME.TabIndex = 9
        Me.BUTTON_CHANGEGROUPNAME.Tag = "BUTTON_CHANGEGROUPNAME"
        Me.BUTTON_CHANGEGROUPNAME.Text = "changegroupname"
        Me.BUTTON_CHANGEGROUPNAME.UseVisualStyleBackColor = True
        '
        'Panel58
        '
        Me.Panel58.Controls.Add(Me.GROUPIDLABEL)
        Me.Panel58.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel58.Location = New System.Drawing.Point(0, 0)
        Me.Panel58.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel58.Name = "Panel58"
        Me.Panel58.Size = New System.Drawing.Size(100, 35)
        Me.Panel58.TabIndex = 0
        '
        'GROUPIDLABEL
        '
        Me.GROUPIDLABEL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GROUPIDLABEL.Location = New System.Drawing.Point(0, 0)
        Me.GROUPIDLABEL.Name = "GROUPIDLABEL"
        Me.GROUPIDLABEL.Size = New System.Drawing.Size(100, 35)
        Me.GROUPIDLABEL.TabIndex = 0
        Me.GROUPIDLABEL.Tag = "LABEL_C_ID"
        Me.GROUPIDLABEL.Text = "ID"
        Me.GROUPIDLABEL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GROUP_VISIBLE)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(567, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(115, 35)
        Me.Panel1.TabIndex = 2
        '
        'GROUP_VISIBLE
        '
        Me.GROUP_VISIBLE.AutoSize = True
        Me.GROUP_VISIBLE.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.GROUP_VISIBLE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GROUP_VISIBLE.Location = New System.Drawing.Point(0, 0)
        Me.GROUP_VISIBLE.Name = "GROUP_VISIBLE"
        Me.GROUP_VISIBLE.Size = New System.Drawing.Size(115, 35)
        Me.GROUP_VISIBLE.TabIndex = 3
        Me.GROUP_VISIBLE.Tag = "LABEL_C_GROUP_VISIBLE"
        Me.GROUP_VISIBLE.Text = "v"
        Me.GROUP_VISIBLE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.GROUP_VISIBLE.UseVisualStyleBackColor = True
        '
        'Panel57
        '
        Me.Panel57.Controls.Add(Me.GROUP_ID)
        Me.Panel57.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel57.Location = New System.Drawing.Point(100, 0)
        Me.Panel57.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel57.Name = "Panel57"
        Me.Panel57.Size = New System.Drawing.Size(324, 35)
        Me.Panel57.TabIndex = 1
        '
        'GROUP_ID
        '
        Me.GROUP_ID.BackColor = System.Drawing.SystemColors.Control
        Me.GROUP_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GROUP_ID.Location = New System.Drawing.Point(0, 0)
        Me.GROUP_ID.Margin = New System.Windows.Forms.Padding(0)
        Me.GROUP_ID.Name = "GROUP_ID"
        Me.GROUP_ID.Size = New System.Drawing.Size(324, 35)
        Me.GROUP_ID.TabIndex = 0
        Me.GROUP_ID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupsNavigator
        '
        Me.GroupsNavigator.AddNewItem = Nothing
        Me.GroupsNavigator.CountItem = Me.BindingNavigatorCountItem2
        Me.GroupsNavigator.DeleteItem = Nothing
        Me.GroupsNavigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.GroupsNavigator.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.GroupsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem2, Me.BindingNavigatorMovePreviousItem2, Me.BindingNavigatorSeparator6, Me.Groups_Navigator_text, Me.BindingNavigatorCountItem2, Me.BindingNavigatorSeparator7, Me.BindingNavigatorMoveNextItem2, Me.BindingNavigatorMoveLastItem2, Me.BindingNavigatorSeparator8, Me.Groups_Navigator_Aggiungi, Me.Groups_Navigator_Elimina, Me.Groups_Navigator_EliminaInutilizzati, Me.Groups_navigator_Reorganize, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Group})
        Me.GroupsNavigator.Location = New System.Drawing.Point(1, 1)
        Me.GroupsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem2
        Me.GroupsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem2
        Me.GroupsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem2
        Me.GroupsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem2
        Me.GroupsNavigator.Name = "GroupsNavigator"
        Me.GroupsNavigator.PositionItem = Me.Groups_Navigator_text
        Me.GroupsNavigator.Size = New System.Drawing.Size(694, 35)
        Me.GroupsNavigator.TabIndex = 0
        Me.GroupsNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem2
        '
        Me.BindingNavigatorCountItem2.Name = "BindingNavigatorCountItem2"
        Me.BindingNavigatorCountItem2.Size = New System.Drawing.Size(35, 32)
        Me.BindingNavigatorCountItem2.Text = "of {0}"
        Me.BindingNavigatorCountItem2.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem2
        '
        Me.BindingNavigatorMoveFirstItem2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem2.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem2.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveFirstItem2.Name = "BindingNavigatorMoveFirstItem2"
        Me.BindingNavigatorMoveFirstItem2.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem2.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMovePreviousItem2
        '
        Me.BindingNavigatorMovePreviousItem2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem2.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem2.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMovePreviousItem2.Name = "BindingNavigatorMovePreviousItem2"
        Me.BindingNavigatorMovePreviousItem2.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem2.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator6
        '
        Me.BindingNavigatorSeparator6.Name = "BindingNavigatorSeparator6"
        Me.BindingNavigatorSeparator6.Size = New System.Drawing.Size(6, 35)
        '
        'Groups_Navigator_text
        '
        Me.Groups_Navigator_text.AccessibleName = "Position"
        Me.Groups_Navigator_text.AutoSize = False
        Me.Groups_Navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Groups_Navigator_text.Name = "Groups_Navigator_text"
        Me.Groups_Navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Groups_Navigator_text.Text = "0"
        Me.Groups_Navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator7
        '
        Me.BindingNavigatorSeparator7.Name = "BindingNavigatorSeparator7"
        Me.BindingNavigatorSeparator7.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorMoveNextItem2
        '
        Me.BindingNavigatorMoveNextItem2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem2.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem2.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveNextItem2.Name = "BindingNavigatorMoveNextItem2"
        Me.BindingNavigatorMoveNextItem2.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem2.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMoveLastItem2
        '
        Me.BindingNavigatorMoveLastItem2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem2.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem2.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveLastItem2.Name = "BindingNavigatorMoveLastItem2"
        Me.BindingNavigatorMoveLastItem2.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem2.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator8
        '
        Me.BindingNavigatorSeparator8.Name = "BindingNavigatorSeparator8"
        Me.BindingNavigatorSeparator8.Size = New System.Drawing.Size(6, 35)
        '
        'Groups_Navigator_Aggiungi
        '
        Me.Groups_Navigator_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Groups_Navigator_Aggiungi.Image = CType(resources.GetObject("Groups_Navigator_Aggiungi.Image"), System.Drawing.Image)
        Me.Groups_Navigator_Aggiungi.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Groups_Navigator_Aggiungi.Name = "Groups_Navigator_Aggiungi"
        Me.Groups_Navigator_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Groups_Navigator_Aggiungi.Size = New System.Drawing.Size(23, 32)
        Me.Groups_Navigator_Aggiungi.Text = "Add new"
        '
        'Groups_Navigator_Elimina
        '
        Me.Groups_Navigator_Elimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Groups_Navigator_Elimina.Image = CType(resources.GetObject("Groups_Navigator_Elimina.Image"), System.Drawing.Image)
        Me.Groups_Navigator_Elimina.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Groups_Navigator_Elimina.Name = "Groups_Navigator_Elimina"
        Me.Groups_Navigator_Elimina.RightToLeftAutoMirrorImage = True
        Me.Groups_Navigator_Elimina.Size = New System.Drawing.Size(23, 32)
        Me.Groups_Navigator_Elimina.Text = "Delete"
        '
        'Groups_Navigator_EliminaInutilizzati
        '
        Me.Groups_Navigator_EliminaInutilizzati.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Groups_Navigator_EliminaInutilizzati.Image = CType(resources.GetObject("Groups_Navigator_EliminaInutilizzati.Image"), System.Drawing.Image)
        Me.Groups_Navigator_EliminaInutilizzati.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Groups_Navigator_EliminaInutilizzati.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Groups_Navigator_EliminaInutilizzati.Name = "Groups_Navigator_EliminaInutilizzati"
        Me.Groups_Navigator_EliminaInutilizzati.Size = New System.Drawing.Size(23, 32)
        '
        'Groups_navigator_Reorganize
        '
        Me.Groups_navigator_Reorganize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Groups_navigator_Reorganize.Image = My.Resources.Resources.reorganize_16
        Me.Groups_navigator_Reorganize.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Groups_navigator_Reorganize.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Groups_navigator_Reorganize.Name = "Groups_navigator_Reorganize"
        Me.Groups_navigator_Reorganize.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = My.Resources.Resources.find_1196_16
        Me.cerca.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 32)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Group
        '
        Me.RICERCATO_Group.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Group.Name = "RICERCATO_Group"
        Me.RICERCATO_Group.Size = New System.Drawing.Size(250, 35)
        '
        'UsedUnusedSplitContainer
        '
        Me.UsedUnusedSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UsedUnusedSplitContainer.Location = New System.Drawing.Point(4, 342)
        Me.UsedUnusedSplitContainer.Name = "UsedUnusedSplitContainer"
        '
        'UsedUnusedSplitContainer.Panel1
        '
        Me.UsedUnusedSplitContainer.Panel1.Controls.Add(Me.GroupRelatedObjectsGroupBox)
        '
        'UsedUnusedSplitContainer.Panel2
        '
        Me.UsedUnusedSplitContainer.Panel2.Controls.Add(Me.GroupFreeObjectsGroupBox)
        Me.UsedUnusedSplitContainer.Size = New System.Drawing.Size(688, 224)
        Me.UsedUnusedSplitContainer.SplitterDistance = 336
        Me.UsedUnusedSplitContainer.TabIndex = 3
        '
        'GroupRelatedObjectsGroupBox
        '
        Me.GroupRelatedObjectsGroupBox.Controls.Add(Me.LayoutObjects)
        Me.GroupRelatedObjectsGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupRelatedObjectsGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.GroupRelatedObjectsGroupBox.Name = "GroupRelatedObjectsGroupBox"
        Me.GroupRelatedObjectsGroupBox.Size = New System.Drawing.Size(336, 224)
        Me.GroupRelatedObjectsGroupBox.TabIndex = 0
        Me.GroupRelatedObjectsGroupBox.TabStop = False
        Me.GroupRelatedObjectsGroupBox.Tag = "LABEL_C_GROUPRELATEDOBJECTS"
        Me.GroupRelatedObjectsGroupBox.Text = "RO"
        '
        'LayoutObjects
        '
        Me.LayoutObjects.ColumnCount = 1
        Me.LayoutObjects.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutObjects.Controls.Add(Me.GroupRelatedObjectsList, 0, 0)
        Me.LayoutObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutObjects.Location = New System.Drawing.Point(3, 16)
        Me.LayoutObjects.Name = "LayoutObjects"
        Me.LayoutObjects.RowCount = 1
        Me.LayoutObjects.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutObjects.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 220.0!))
        Me.LayoutObjects.Size = New System.Drawing.Size(330, 205)
        Me.LayoutObjects.TabIndex = 2
        '
        'GroupRelatedObjectsList
        '
        Me.GroupRelatedObjectsList.AllowUserToAddRows = False
        Me.GroupRelatedObjectsList.AllowUserToDeleteRows = False
        Me.GroupRelatedObjectsList.AllowUserToResizeColumns = False
        Me.GroupRelatedObjectsList.AllowUserToResizeRows = False
        Me.GroupRelatedObjectsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GroupRelatedObjectsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.GroupRelatedObjectsList.BackgroundColor = System.Drawing.Color.White
        Me.GroupRelatedObjectsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GroupRelatedObjectsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupRelatedObjectsList.Location = New System.Drawing.Point(3, 3)
        Me.GroupRelatedObjectsList.Name = "GroupRelatedObjectsList"
        Me.GroupRelatedObjectsList.ReadOnly = True
        Me.GroupRelatedObjectsList.RowHeadersVisible = False
        Me.GroupRelatedObjectsList.RowHeadersWidth = 62
        Me.GroupRelatedObjectsList.RowTemplate.Height = 17
        Me.GroupRelatedObjectsList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GroupRelatedObjectsList.Size = New System.Drawing.Size(324, 199)
        Me.GroupRelatedObjectsList.StandardTab = True
        Me.GroupRelatedObjectsList.TabIndex = 1
        '
        'GroupFreeObjectsGroupBox
        '
        Me.GroupFreeObjectsGroupBox.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupFreeObjectsGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupFreeObjectsGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.GroupFreeObjectsGroupBox.Name = "GroupFreeObjectsGroupBox"
        Me.GroupFreeObjectsGroupBox.Size = New System.Drawing.Size(348, 224)
        Me.GroupFreeObjectsGroupBox.TabIndex = 0
        Me.GroupFreeObjectsGroupBox.TabStop = False
        Me.GroupFreeObjectsGroupBox.Tag = "LABEL_C_UNRELATEDOBJECTS"
        Me.GroupFreeObjectsGroupBox.Text = "RO"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupFreeObjectsList, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 220.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(342, 205)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'GroupFreeObjectsList
        '
        Me.GroupFreeObjectsList.AllowUserToAddRows = False
        Me.GroupFreeObjectsList.AllowUserToDeleteRows = False
        Me.GroupFreeObjectsList.AllowUserToResizeColumns = False
        Me.GroupFreeObjectsList.AllowUserToResizeRows = False
        Me.GroupFreeObjectsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GroupFreeObjectsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.GroupFreeObjectsList.BackgroundColor = System.Drawing.Color.White
        Me.GroupFreeObjectsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GroupFreeObjectsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupFreeObjectsList.Location = New System.Drawing.Point(3, 3)
        Me.GroupFreeObjectsList.Name = "GroupFreeObjectsList"
        Me.GroupFreeObjectsList.ReadOnly = True
        Me.GroupFreeObjectsList.RowHeadersVisible = False
        Me.GroupFreeObjectsList.RowHeadersWidth = 62
        Me.GroupFreeObjectsList.RowTemplate.Height = 17
        Me.GroupFreeObjectsList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GroupFreeObjectsList.Size = New System.Drawing.Size(336, 199)
        Me.GroupFreeObjectsList.StandardTab = True
        Me.GroupFreeObjectsList.TabIndex = 1
        '
        'GroupsAndNotes
        '
        Me.GroupsAndNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupsAndNotes.Location = New System.Drawing.Point(4, 111)
        Me.GroupsAndNotes.Name = "GroupsAndNotes"
        '
        'GroupsAndNotes.Panel1
        '
        Me.GroupsAndNotes.Panel1.Controls.Add(Me.GroupBox5)
        '
        'GroupsAndNotes.Panel2
        '
        Me.GroupsAndNotes.Panel2.Controls.Add(Me.NotesGroupBox)
        Me.GroupsAndNotes.Size = New System.Drawing.Size(688, 224)
        Me.GroupsAndNotes.SplitterDistance = 448
        Me.GroupsAndNotes.TabIndex = 2
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.GROUP_DATAGRID)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(448, 224)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Tag = "LABEL_C_GROUPNAMES"
        Me.GroupBox5.Text = "GROUP_VARNAMELx"
        '
        'GROUP_DATAGRID
        '
        Me.GROUP_DATAGRID.AllowUserToAddRows = False
        Me.GROUP_DATAGRID.AllowUserToDeleteRows = False
        Me.GROUP_DATAGRID.AllowUserToResizeColumns = False
        Me.GROUP_DATAGRID.AllowUserToResizeRows = False
        Me.GROUP_DATAGRID.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.GROUP_DATAGRID.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.GROUP_DATAGRID.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GROUP_DATAGRID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GROUP_DATAGRID.Location = New System.Drawing.Point(3, 16)
        Me.GROUP_DATAGRID.Name = "GROUP_DATAGRID"
        Me.GROUP_DATAGRID.RowHeadersVisible = False
        Me.GROUP_DATAGRID.RowHeadersWidth = 62
        Me.GROUP_DATAGRID.RowTemplate.Height = 17
        Me.GROUP_DATAGRID.Size = New System.Drawing.Size(442, 205)
        Me.GROUP_DATAGRID.StandardTab = True
        Me.GROUP_DATAGRID.TabIndex = 0
        '
        'NotesGroupBox
        '
        Me.NotesGroupBox.Controls.Add(Me.NotesControl)
        Me.NotesGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NotesGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.NotesGroupBox.Name = "NotesGroupBox"
        Me.NotesGroupBox.Size = New System.Drawing.Size(236, 224)
        Me.NotesGroupBox.TabIndex = 0
        Me.NotesGroupBox.TabStop = False
        Me.NotesGroupBox.Tag = "LABEL_C_NOTES"
        Me.NotesGroupBox.Text = "notes"
        '
        'NotesControl
        '
        Me.NotesControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NotesControl.Location = New System.Drawing.Point(3, 16)
        Me.NotesControl.Margin = New System.Windows.Forms.Padding(0)
        Me.NotesControl.Multiline = True
        Me.NotesControl.Name = "NotesControl"
        Me.NotesControl.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.NotesControl.Size = New System.Drawing.Size(230, 205)
        Me.NotesControl.TabIndex = 1
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'GroupsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.GroupLayout)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "GroupsControl"
        Me.Size = New System.Drawing.Size(696, 570)
        Me.GroupLayout.ResumeLayout(False)
        Me.GroupLayout.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GrorpIDLayout.ResumeLayout(False)
        Me.Panel58.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel57.ResumeLayout(False)
        CType(Me.GroupsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupsNavigator.ResumeLayout(False)
        Me.GroupsNavigator.PerformLayout()
        Me.UsedUnusedSplitContainer.Panel1.ResumeLayout(False)
        Me.UsedUnusedSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.UsedUnusedSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UsedUnusedSplitContainer.ResumeLayout(False)
        Me.GroupRelatedObjectsGroupBox.ResumeLayout(False)
        Me.LayoutObjects.ResumeLayout(False)
        CType(Me.GroupRelatedObjectsList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupFreeObjectsGroupBox.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.GroupFreeObjectsList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupsAndNotes.Panel1.ResumeLayout(False)
        Me.GroupsAndNotes.Panel2.ResumeLayout(False)
        CType(Me.GroupsAndNotes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupsAndNotes.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.GROUP_DATAGRID, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NotesGroupBox.ResumeLayout(False)
        Me.NotesGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupRelatedObjectsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GROUP_DATAGRID As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GrorpIDLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel57 As System.Windows.Forms.Panel
    Friend WithEvents GROUP_ID As System.Windows.Forms.Label
    Friend WithEvents Panel58 As System.Windows.Forms.Panel
    Friend WithEvents GROUPIDLABEL As System.Windows.Forms.Label
    Friend WithEvents GroupsNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Groups_Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Groups_Navigator_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents Groups_Navigator_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Group As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents LayoutObjects As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GROUP_VISIBLE As System.Windows.Forms.CheckBox
    Friend WithEvents BUTTON_CHANGEGROUPNAME As System.Windows.Forms.Button
    Friend WithEvents Groups_Navigator_EliminaInutilizzati As System.Windows.Forms.ToolStripButton
    Friend WithEvents GroupRelatedObjectsList As System.Windows.Forms.DataGridView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents UsedUnusedSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupFreeObjectsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupFreeObjectsList As System.Windows.Forms.DataGridView
    Friend WithEvents GroupsAndNotes As System.Windows.Forms.SplitContainer
    Friend WithEvents NotesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents NotesControl As System.Windows.Forms.TextBox
    Friend WithEvents Groups_navigator_Reorganize As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
