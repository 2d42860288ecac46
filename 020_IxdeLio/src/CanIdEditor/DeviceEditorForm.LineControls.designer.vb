Namespace CanIdEditor
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents CalibrationBindingSource As System.Windows.Forms.BindingSource
    Public WithEvents LabelBitrateApp As System.Windows.Forms.Label
    Public WithEvents BitRate_App As System.Windows.Forms.ComboBox
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Line_Kernel As System.Windows.Forms.ComboBox
    Public WithEvents Toolbarmain As System.Windows.Forms.ToolStrip
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents CANFRAMEFORMATLIST_APP As System.Windows.Forms.ComboBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents CANFRAMEFORMATLIST_KER As System.Windows.Forms.ComboBox
    Public WithEvents LABEL_V_VALIDATIONISENABLED As System.Windows.Forms.Label
    Friend WithEvents IdListBindingSource As BindingSource
    Public WithEvents LabelIndcanbaseLabel_PC_ECU As Label
End Class
End Namespace
