Namespace IxdeLio
Partial Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GroupBox_Gruppi As System.Windows.Forms.GroupBox
    Friend WithEvents LayOut_Groups As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel158 As System.Windows.Forms.Panel
    Friend WithEvents Label_GruppiComandi As System.Windows.Forms.Label
    Friend WithEvents Panel159 As System.Windows.Forms.Panel
    Friend WithEvents AggiungiLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents eliminaLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents Panel160 As System.Windows.Forms.Panel
    Friend WithEvents Panel161 As System.Windows.Forms.Panel
    Friend WithEvents Panel162 As System.Windows.Forms.Panel
    Friend WithEvents Label_GruppiDisponibili As System.Windows.Forms.Label
    Friend WithEvents Panel163 As System.Windows.Forms.Panel
    Friend WithEvents Label_GruppiCorrenti As System.Windows.Forms.Label
    Friend WithEvents MyNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents Array_Navigator_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Array_Navigator_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Validazione As System.Windows.Forms.ToolStripButton
    Friend WithEvents AvailableGroups As System.Windows.Forms.DataGridView
    Friend WithEvents tuttiGB As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Array As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents Array_pulsante_eredita As System.Windows.Forms.ToolStripButton
    Friend WithEvents Groups As System.Windows.Forms.DataGridView
    Friend WithEvents ArrayTypeJocker As System.Windows.Forms.TextBox
    Friend WithEvents Array_Pulsante_CompleteWithDevice As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents superlayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ArraysMainSplitterContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents LayOut_Main_split As System.Windows.Forms.SplitContainer
    Friend WithEvents Array_pulsante_Esporta As System.Windows.Forms.ToolStripButton
    Friend WithEvents tabSchemeProvider As SMcMaster.TabSchemeProvider
    Friend WithEvents imageList As System.Windows.Forms.ImageList
    Friend WithEvents tabSchemeProviderSecondary As SMcMaster.TabSchemeProvider
    Friend WithEvents ArrayTabControl As DevComponents.DotNetBar.TabControl
    Friend WithEvents TabControlPanel1 As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents MainBand As DevComponents.DotNetBar.TabItem
    Friend WithEvents TabControlPanel5 As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents Bp3Band As DevComponents.DotNetBar.TabItem
    Friend WithEvents TabControlPanel4 As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents Bp2band As DevComponents.DotNetBar.TabItem
    Friend WithEvents TabControlPanel3 As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents Bp1Band As DevComponents.DotNetBar.TabItem
    Friend WithEvents TabControlPanel2 As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents ValueBand As DevComponents.DotNetBar.TabItem
    Friend WithEvents ArrayBar As ValnoTix.PropertyControl
End Class
End Namespace
