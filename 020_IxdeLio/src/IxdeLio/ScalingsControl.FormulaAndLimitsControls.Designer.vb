Namespace IxdeLio
Partial Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SCALINGTYPE_2 As System.Windows.Forms.RadioButton
    Friend WithEvents Scaling_formula_data_group As System.Windows.Forms.GroupBox
    Friend WithEvents ScalingParametersLayout As TableLayoutPanel
    Friend WithEvents Panel34 As Panel
    Friend WithEvents SCALING_G2 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Panel32 As Panel
    Friend WithEvents SCALING_O2 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents Panel30 As Panel
    Friend WithEvents SCALING_G1 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Panel28 As Panel
    Friend WithEvents SCALING_O1 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Scaling_limits_data_group As System.Windows.Forms.GroupBox
    Friend WithEvents Panel47 As Panel
    Friend WithEvents LimitTypeLabel As Label
    Friend WithEvents Panel48 As Panel
    Friend WithEvents LIMITMODELabel As Label
    Friend WithEvents Panel49 As Panel
    Friend WithEvents labelesp As Label
    Friend WithEvents LabelESBPRANGE As Label
    Friend WithEvents Panel51 As Panel
    Friend WithEvents LimitTypeList As ComboBox
    Friend WithEvents SCALING_LIMIT_CODE As TextBox
    Friend WithEvents LimitModeList As ComboBox
    Friend WithEvents SCALING_LIMIT_MODE As TextBox
    Friend WithEvents Panel53 As Panel
    Friend WithEvents Panel54 As Panel
    Friend WithEvents SCALING_LIMIT_BPRANGE As TextBox
    Friend WithEvents BPRANGEList As ComboBox
    Friend WithEvents ScalingsNavigator As BindingNavigator
    Friend WithEvents BindingNavigatorCountItem1 As ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem1 As ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem1 As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator3 As ToolStripSeparator
    Friend WithEvents Scalings_Navigator_text As ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator4 As ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveLastItem1 As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator5 As ToolStripSeparator
    Friend WithEvents Scalings_Navigator_Aggiungi As ToolStripButton
    Friend WithEvents Scalings_Navigator_Elimina As ToolStripButton
    Friend WithEvents ScalingIDGroup As GroupBox
    Friend WithEvents ScalingIDNameLayout As TableLayoutPanel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label8 As Label
    Friend WithEvents Panel55 As Panel
    Friend WithEvents labeltype As Label
    Friend WithEvents Panel56 As Panel
    Friend WithEvents SCALING_TYPE As Label
    Friend WithEvents ReferenceList As GroupBox
    Friend WithEvents SCALING_LIMIT_BPCOUNT As TextBox
    Friend WithEvents ScalingScenariosLayout As TableLayoutPanel
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents cerca As ToolStripLabel
    Friend WithEvents RICERCATO_Scaling As ToolStripTextBox
    Friend WithEvents BUTTON_CHANGESCALINGNAME As Button
End Class
End Namespace
