Namespace DalmeTra
Partial Class CalibC

    Inherits System.Windows.Forms.UserControl

    Friend WithEvents filemenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents newmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents loadfromfilemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Savetofilemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Savetofileasmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clonemenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Clonemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents printmenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Printersetupmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Printmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents closemenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Closemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Vback As System.Windows.Forms.ToolStripButton
    Friend WithEvents vback_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Ricercato_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BinocoloPicture As System.Windows.Forms.ToolStripButton
    Friend WithEvents RICERCATO_Channel As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents modificamenu_separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InfoStatusStrip_Changed As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents savemenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Reloadmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FixArrays As System.Windows.Forms.ToolStripButton
    Friend WithEvents TreeMapElementStyle As DevComponents.Tree.ElementStyle
    Friend WithEvents SuperTooltip As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents NOTE_TITOLO As System.Windows.Forms.Label
    Friend WithEvents Note_Button As System.Windows.Forms.Button
    Friend WithEvents Sfondogrid As System.Windows.Forms.Panel
    Friend WithEvents GridExpandableSplitter As DevComponents.DotNetBar.ExpandableSplitter
    Friend WithEvents EditOptions As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents PanelExGrid As DevComponents.DotNetBar.PanelEx
    Friend WithEvents EditLayout As DevComponents.DotNetBar.Layout.LayoutControl
    Friend WithEvents PercCheckBox As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents AbsCheckBox As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents AbsCheckLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents LayoutControlItem1 As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents PercShiftDI As DevComponents.Editors.DoubleInput
    Friend WithEvents PercDI As DevComponents.Editors.DoubleInput
    Friend WithEvents AbsShiftIncDI As DevComponents.Editors.DoubleInput
    Friend WithEvents AbsIncDI As DevComponents.Editors.DoubleInput
    Friend WithEvents AbsIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents AbsShiftIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents PercIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents PercShiftIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Private WithEvents columnHeader7 As DevComponents.AdvTree.ColumnHeader
    Public WithEvents ElencoGruppiEOggettiTreeDEV As DevComponents.AdvTree.AdvTree
    Friend WithEvents MySelectedNodeStyle As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents DEVICESCELTO As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutCaricamenti As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CalibrationIndex As System.Windows.Forms.Label
    Friend WithEvents DeviceName As System.Windows.Forms.Label
    Friend WithEvents DeviceNameLabel As System.Windows.Forms.Label
End Class
End Namespace
