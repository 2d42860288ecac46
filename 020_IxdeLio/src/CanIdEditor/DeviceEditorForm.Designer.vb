Namespace CanIdEditor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer

    Public DeviceEditorFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents salvaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackToDeviceList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _valuesSource As System.Windows.Forms.BindingSource
    Friend WithEvents _typesSource As System.Windows.Forms.BindingSource
    Friend WithEvents _scalingsSource As System.Windows.Forms.BindingSource
    Friend WithEvents _incrementsSource As System.Windows.Forms.BindingSource
    Friend WithEvents _groupsSource As System.Windows.Forms.BindingSource
    Friend WithEvents _limitsSource As System.Windows.Forms.BindingSource
    Friend WithEvents _formulasSource As System.Windows.Forms.BindingSource
    Friend WithEvents _curvesSource As System.Windows.Forms.BindingSource
    Friend WithEvents _mapsSource As System.Windows.Forms.BindingSource
    Friend WithEvents _cuboidsSource As System.Windows.Forms.BindingSource
    Friend WithEvents MainLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _channelsSource As System.Windows.Forms.BindingSource
    Friend WithEvents _memoryMapSource As System.Windows.Forms.BindingSource
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ASAP2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HTMLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    Friend WithEvents GeneralProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents validaIstantaneo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpertMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _helpTips As System.Windows.Forms.ToolTip
    Friend WithEvents _memoryDownloadSource As BindingSource
    Friend WithEvents SpecialFunctionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MainTabs As TabControl
    Friend WithEvents TabPageGeneral As TabPage
    Friend WithEvents ContenitorePrimaPagina As TableLayoutPanel
    Friend WithEvents ELFGroup As GroupBox
    Friend WithEvents ElfMainDataLayout2 As TableLayoutPanel
    Friend WithEvents Panel16 As Panel
    Friend WithEvents CambiaVariabileID As Button
    Friend WithEvents Panel19 As Panel
    Friend WithEvents ButtonLoadElf As Button
    Friend WithEvents ButtonElfOriented As Button
    Friend WithEvents ELFValidationGroup As GroupBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents AutomaticValidationIsRequiredByUser As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents StatoELF As Label
    Friend WithEvents ElfValidationLayout As TableLayoutPanel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Panel5 As Panel
    Friend WithEvents ElfMainDataLayout As TableLayoutPanel
    Friend WithEvents Panel13 As Panel
    Friend WithEvents ElfIdBox As TextBox
    Friend WithEvents Panel12 As Panel
    Friend WithEvents Panel10 As Panel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents ElfStringIDSize As TextBox
    Friend WithEvents ElfStringIDNameBox As TextBox
    Friend WithEvents ElfStringIDAddress As TextBox
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Panel7 As Panel
    Friend WithEvents ElfNameBox As TextBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents ContenitoreIDCAN2 As TableLayoutPanel
    Friend WithEvents LineBitrateIdLayout As TableLayoutPanel
    Friend WithEvents TableLayoutPanel13 As TableLayoutPanel
    Friend WithEvents LineBitrateIdLayout_Kernel As TableLayoutPanel
    Friend WithEvents TableLayoutPanel12 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel11 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel10 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel9 As TableLayoutPanel
    Friend WithEvents ConfirmButton As Button
    Friend WithEvents TableLayoutPanel8 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents ByteOrderGroup As GroupBox
    Friend WithEvents xSBLayout As TableLayoutPanel
    Friend WithEvents MSBLSB As RadioButton
    Friend WithEvents LSBMSB As RadioButton
    Friend WithEvents TopLayout As TableLayoutPanel
    Friend WithEvents GroupDesc As GroupBox
    Friend WithEvents ModificaDes As Button
    Friend WithEvents TabPageScalings As TabPage
    Friend WithEvents Scalings_Sfondo As Panel
    Friend WithEvents TabPageIncrements As TabPage
    Friend WithEvents Increments_Sfondo As Panel
    Friend WithEvents TabPageChannels As TabPage
    Friend WithEvents Channels_Sfondo As Panel
    Friend WithEvents TabPageCalibrations As TabPage
    Friend WithEvents TabPageMemoryMap As TabPage
    Friend WithEvents TabPageGroups As TabPage
    Friend WithEvents Groups_Sfondo As Panel
    Friend WithEvents SharedAxesBindingSource As BindingSource
    Friend WithEvents TableLayoutPanel18 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel19 As TableLayoutPanel
    Friend WithEvents CommunicationGroup As GroupBox
    Friend WithEvents KernelCombo As ComboBox
    Friend WithEvents IgnoreByteOrderForHexAndBin As CheckBox
    Friend WithEvents TableLayout_ELFName_ELFDate As TableLayoutPanel
    Friend WithEvents ELFDateBox As TextBox
    Friend WithEvents TabCalibrationsObjects As TabControl
    Friend WithEvents TabPageCalibrationTypes As TabPage
    Friend WithEvents TabPageCalibrationLimits As TabPage
    Friend WithEvents Limits_Sfondo As Panel
    Friend WithEvents TabPageCalibrationFormulas As TabPage
    Friend WithEvents Formulas_Sfondo As Panel
    Friend WithEvents TabPageCalibrationValues As TabPage
    Friend WithEvents Values_Sfondo As Panel
    Friend WithEvents TabPageCalibrationCurves As TabPage
    Friend WithEvents Curves_Sfondo As Panel
    Friend WithEvents TabPageCalibrationMaps As TabPage
    Friend WithEvents Maps_Sfondo As Panel
    Friend WithEvents TabPageCalibrationCuboids As TabPage
    Friend WithEvents Cuboids_Sfondo As Panel
    Friend WithEvents TabPageCalibrationSharedAxes As TabPage
    Friend WithEvents SharedAxes_Sfondo As Panel
    Friend WithEvents LayoutExtendedID_App As TableLayoutPanel
    Friend WithEvents LayoutExtendedID_Kernel As TableLayoutPanel
    Friend WithEvents Types_Sfondo As Panel
    Friend WithEvents AutomaticValidationIsEnabledDuringCurrentSession As CheckBox
    Friend WithEvents ExclusionsLayout As TableLayoutPanel
    Friend WithEvents LABEL_V_PREFIXESEXCLUDEDINVALIDATION As Label
    Friend WithEvents ExcludedPrefixes As TextBox
    Friend WithEvents ExclusionsGroup As GroupBox
    Friend WithEvents IncludedAddressRanges As TextBox
    Friend WithEvents InclusionsGroup As GroupBox
    Friend WithEvents TableLayoutPanel17 As TableLayoutPanel
    Friend WithEvents LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION As Label
    Friend WithEvents useIncludedAddresses As CheckBox
    Friend WithEvents TabPageVirtualChannels As TabPage
    Friend WithEvents VirtualChannels_Sfondo As Panel
    Friend WithEvents VirtualChannelsBindingSource As BindingSource
    Friend WithEvents TestButton As ToolStripButton
    Friend WithEvents TabPageELF As TabPage
    Friend WithEvents ContenitorePaginaELF As TableLayoutPanel
    Friend WithEvents ContenitoreIDCAN1 As TableLayoutPanel
    Friend WithEvents IDListLayout As TableLayoutPanel
    Friend WithEvents IDGrid As DataGridView
    Friend WithEvents IDCommandLayout As TableLayoutPanel
    Friend WithEvents RemoveID As Button
    Friend WithEvents AddID As Button
    Friend WithEvents TableLayoutPanel14 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel15 As TableLayoutPanel
    Friend WithEvents TableLayout_ID_ELVENO As TableLayoutPanel
    Friend WithEvents APP_ELVENO_ID As DataGridViewTextBoxColumn
    Friend WithEvents APP_PC_ECU As DataGridViewTextBoxColumn
    Friend WithEvents APP_ECU_PC As DataGridViewTextBoxColumn
    Friend WithEvents KernelPcEcuColumn As DataGridViewTextBoxColumn
    Friend WithEvents KernelEcuPcColumn As DataGridViewTextBoxColumn
    Friend WithEvents TranslationPanel As TableLayoutPanel
    Friend WithEvents TranslationPicture As PictureBox
    Friend WithEvents TranslationDisabled As RadioButton
    Friend WithEvents TranslationEnabled As RadioButton
    Friend WithEvents TranslationGroup As GroupBox
    Friend WithEvents TraslationOptionsLayout As TableLayoutPanel
    Friend WithEvents TranslationOptionsPanel As Panel
    Friend WithEvents TopProgressBar As ToolStripProgressBar
    Friend WithEvents TopMessage As ToolStripLabel
    Friend WithEvents UsedMemory As ToolStripStatusLabel
    Friend WithEvents MainTimerAsTimersTimer As Timer
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel16 As TableLayoutPanel
    Friend WithEvents bottomoptionslayout As TableLayoutPanel
    Private _elapsedTimer As Stopwatch
    Private _isInitialized As Boolean
    Public OverviewTab As TabPage
    Public DeviceTab As TabPage
    Public ScriptTab As TabPage
    Public DiagnosticTab As TabPage
    Public ReportTab As TabPage
    Public HelpTab As TabPage
    Private _extendedCanIdPart As Integer
    Private _currentAppCanId As Integer
    Private _extendedCanIdCode As Integer
    Private _errorCount As Integer
    Private _iconList As ImageList
End Class

End Namespace
