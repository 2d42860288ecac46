Namespace DalmeTra
Partial Class CalibC
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents CalibrationIndexLabel As System.Windows.Forms.Label
    Friend WithEvents SfondoPrincipaleVariabili As System.Windows.Forms.Panel
    Friend WithEvents MainNavigationPane As DevComponents.DotNetBar.NavigationPane
    Friend WithEvents NavigationPanePanel2 As DevComponents.DotNetBar.NavigationPanePanel
    Friend WithEvents ButtonItemDevice As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents NavigationPanePanel1 As DevComponents.DotNetBar.NavigationPanePanel
    Friend WithEvents ButtonItemData As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Chart3d As Nevron.Chart.WinForm.NChartControl
    Friend WithEvents Menu3d As System.Windows.Forms.ToolStrip
    Friend WithEvents ButtonALV As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonALH As System.Windows.Forms.ToolStripButton
    Friend WithEvents StripGrafico As Nevron.Chart.WinForm.NChartControl
    Friend WithEvents InfoStatusStrip_ReferenceCalibrationLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents separatornamereference As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents separatorreferencesession As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents loadreferencecalibrationmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents loadreferencecalibrationmenu_separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents unloadreferencecalibrationmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MyNormalNodeStyle As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents exportmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents importmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XMLImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ECSX_UseFactoryNameAsSearchKeyMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ECSX_UseDisplayIdentifierAsSearchKeyMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Grafici As System.Windows.Forms.SplitContainer
    Friend WithEvents CDFXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CDFX_UseFactoryNameAsSearchKeyMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfoControl As DevComponents.DotNetBar.SuperTabControl
    Friend WithEvents SuperTabControlPanel2 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents RelationTabItem As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents SuperTabControlPanel1 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents NotesTabItem As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents Notes As System.Windows.Forms.TextBox
    Friend WithEvents LayoutMappa As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PannelloZoom As System.Windows.Forms.Panel
    Friend WithEvents QZoom As System.Windows.Forms.Label
    Friend WithEvents labelZoom As System.Windows.Forms.Label
    Friend WithEvents trackBarZoom As System.Windows.Forms.TrackBar
    Friend WithEvents AlberoMappa As DevComponents.Tree.TreeGX
    Friend WithEvents RootNode As DevComponents.Tree.Node
    Friend WithEvents PrimaryNodeConnector As DevComponents.Tree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.Tree.ElementStyle
    Friend WithEvents SecondaryNodeConnector As DevComponents.Tree.NodeConnector
    Friend WithEvents SuperTabControlPanel3 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents HistoryTabItem As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents HistoryGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Entry_STATE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSUS As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_DATE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSWP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSPR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_REMARK As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSTV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSTO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSPI As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_CSDI As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entry_SD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripOnLine As System.Windows.Forms.ToolStrip
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
End Class
End Namespace
