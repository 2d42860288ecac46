Namespace MelriZa
Partial Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents CalibrationArrayLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBoxPrincipaleArrayCalibrazione As System.Windows.Forms.GroupBox
    Friend WithEvents LayOutVettore As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SplitGridE2D As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitGridE3d As System.Windows.Forms.SplitContainer
    Friend WithEvents Grid_layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BPGrid_Row0 As DBDataGridView
    Friend WithEvents BPGrid_Column0 As DBDataGridView
    Friend WithEvents Grid_New As DevComponents.DotNetBar.Controls.DataGridViewX
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LayoutMenuEGrafico2d As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MenuStrip2d As System.Windows.Forms.MenuStrip
    Friend WithEvents ContenitoreDeiMenuPrincipali As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripVettore As System.Windows.Forms.ToolStrip
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents vettore2 As System.Windows.Forms.Label
    Friend WithEvents Panel2d As System.Windows.Forms.Panel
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
    Friend WithEvents Chart3d As Nevron.Chart.WinForm.NChartControl
    Friend WithEvents Menu3d As System.Windows.Forms.ToolStrip
    Friend WithEvents ButtonALV As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonALH As System.Windows.Forms.ToolStripButton
    Friend WithEvents StripGrafico As Nevron.Chart.WinForm.NChartControl
    Friend WithEvents SuperTooltip1 As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents ToolStripOnLine As ToolStrip

    Public Event KeyDownPre As KeyDownPreEventHandler
End Class
End Namespace
