' Declares, for a UserControl, the public WithEvents fields for its group box, layout panel, split
' container, database, table, field and record menu items, and two context menus. Each field holds
' Nothing until it is assigned. Assigning one attaches any Handles-clause handlers to the new
' object and detaches them from the old one.
Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    'Dichiarazione componenti interfaccia

    Public WithEvents IDtb As System.Windows.Forms.GroupBox
    Public WithEvents TLP As System.Windows.Forms.TableLayoutPanel

    ''' <summary>
    ''' Outside code can replace MainSplit because it is Public, and Handles-bound handlers follow
    ''' the new object.
    ''' </summary>
    Public WithEvents MainSplit As System.Windows.Forms.SplitContainer

    Public WithEvents databasemenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaveMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaveAsMenu As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents CloseDatabaseMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TablesMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents AddTableMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbRenameTableMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbRemoveTableMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents FieldsMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuAddFieldMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuRenameFieldMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbMainMenuRemoveFieldMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents RecordMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ColumnSizeAdjust As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Items ending in POP are separate objects from the main-menu items with similar names, so
    ''' each needs its own Handles entry.
    ''' </summary>
    Public WithEvents ClonePOP As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbRenameTablePOP As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbRemoveTablePOP As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Both context menus are Public, so code outside this control can show them or add items, and
    ''' renaming them breaks any such caller at compile time.
    ''' </summary>
    Public WithEvents popmenuTableList As System.Windows.Forms.ContextMenuStrip
    Public WithEvents popmenuGrid As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Setting either of these fields to Nothing drops its Handles-bound Click handlers.
    ''' </summary>
    Public WithEvents ELVENOXdbPOPCloneTableSize As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPCloneSelectedArea As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
