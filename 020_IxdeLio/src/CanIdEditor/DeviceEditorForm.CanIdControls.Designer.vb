Namespace CanIdEditor
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label26 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents GruppoCanidsApplicativo As System.Windows.Forms.GroupBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Line_App As System.Windows.Forms.ComboBox
    Public WithEvents GruppoCanidsKernel As System.Windows.Forms.GroupBox
    Public WithEvents EcuInfoBox As System.Windows.Forms.TextBox
    Public WithEvents EcuInfoLabel As System.Windows.Forms.Label
    Public WithEvents FrameDelayBox As System.Windows.Forms.TextBox
    Public WithEvents ProtocolTypeLabel As System.Windows.Forms.Label
    Public WithEvents FrameDelayLabel As System.Windows.Forms.Label
    Public WithEvents ProtocolTypeBox As System.Windows.Forms.TextBox
    Public WithEvents KernelIdLabel As System.Windows.Forms.Label
    Public WithEvents KernelIdBox As System.Windows.Forms.TextBox
    Public WithEvents LabelIndcanbaseLabel_ECU_PC_K As System.Windows.Forms.Label
    Public WithEvents CanIDBaseToPC_Kernel As System.Windows.Forms.TextBox
    Public WithEvents LabelBitrateKernel As System.Windows.Forms.Label
    Public WithEvents BitRate_Kernel As System.Windows.Forms.ComboBox
    Public WithEvents CanIDBaseToEcu_Kernel As System.Windows.Forms.TextBox
    Public WithEvents LabelIndcanbaseLabel_PC_ECU_K As System.Windows.Forms.Label
    Public WithEvents DescrizioneDiTabCan As System.Windows.Forms.TextBox
End Class
End Namespace
