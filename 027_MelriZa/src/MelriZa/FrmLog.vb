' Declares the controls of a Windows Forms dialog and a small set of private fields, and holds no
' executable logic of its own. The class derives from Form and is marked DesignerGenerated. Each
' control is a Friend WithEvents field, so any method in the class can bind to that control's
' events with a Handles clause. The private fields start at their type defaults: zero for the
' Integer, and Nothing for the String and LogClass references. They keep those defaults until code
' in the class assigns them.
#Region "Imports"

Imports DevComponents.DotNetBar
Imports BriteLorVB.BriteLor
Imports LordaNix2
Imports WelnoLiaLibrary.WelnoLia
Imports ZenviNix
Imports LorneDor
#End Region

Namespace MelriZa
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class FrmLog
        Inherits System.Windows.Forms.Form

        'Required by the Windows Form Designer
        Private _components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Because these fields are WithEvents, assigning a different control instance to one of
        ''' them detaches Handles-bound handlers from the old instance and attaches them to the new
        ''' one. Replacing a field therefore moves its event wiring along with it.
        ''' </summary>
        Friend WithEvents OutputFileGroup As System.Windows.Forms.GroupBox
        Friend WithEvents WriteSpeedGroup As System.Windows.Forms.GroupBox
        Friend WithEvents Label2 As System.Windows.Forms.Label
        ''' <summary>
        ''' A TextBox gives only text. Any code that treats this value as a number must parse it and
        ''' deal with text that is blank or not numeric.
        ''' </summary>
        Friend WithEvents LogTime As System.Windows.Forms.TextBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents TimeInFile As System.Windows.Forms.CheckBox
        Friend WithEvents TimeFormatGroup As System.Windows.Forms.GroupBox
        Friend WithEvents idcaninfile As System.Windows.Forms.CheckBox
        Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
        Friend WithEvents puntoevirgola As System.Windows.Forms.TextBox
        Friend WithEvents DescriptionGroup As System.Windows.Forms.GroupBox
        Friend WithEvents LogDesc As System.Windows.Forms.TextBox
        Friend WithEvents CommandsLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OK_Button As System.Windows.Forms.Button
        Friend WithEvents Cancel_Button As System.Windows.Forms.Button
        ''' <summary>
        ''' RadioButtons that share a parent container clear one another automatically when checked.
        ''' This pair acts as a single choice only if both sit in the same container.
        ''' </summary>
        Friend WithEvents TimeOptionZero As System.Windows.Forms.RadioButton
        Friend WithEvents TimeOptionOne As System.Windows.Forms.RadioButton
        Friend WithEvents OptionalFieldsGroup As System.Windows.Forms.GroupBox
        ''' <summary>
        ''' A System.Windows.Forms.Timer raises Tick on the UI thread. Its handlers can therefore
        ''' read and change controls directly, but a slow handler blocks the dialog while it runs.
        ''' </summary>
        Friend WithEvents Timer1 As System.Windows.Forms.Timer
        Friend WithEvents ChannelNameGroup As System.Windows.Forms.GroupBox
        ''' <summary>
        ''' Like the time option pair, these two RadioButtons are mutually exclusive only when they
        ''' share a parent container.
        ''' </summary>
        Friend WithEvents channelname_factoryname_option As System.Windows.Forms.RadioButton
        Friend WithEvents channelname_customtitle_option As System.Windows.Forms.RadioButton
        Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OutputFileLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents WriteSpeedLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents TimeFormatLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents ChannelNameLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents ActivationGroup As System.Windows.Forms.GroupBox
        Friend WithEvents conditionLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents AMC As System.Windows.Forms.CheckBox
        Friend WithEvents ConditionEditorLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents conditionResultGroup As System.Windows.Forms.GroupBox
        Friend WithEvents ConditionResultTextBox As System.Windows.Forms.TextBox
        Friend WithEvents conditionGroup As System.Windows.Forms.GroupBox
        Friend WithEvents ConditionTextBox As System.Windows.Forms.TextBox
        Friend WithEvents BeforeAfterlayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents ConditionEnablePanel As System.Windows.Forms.Panel
        Friend WithEvents AfterLayout As System.Windows.Forms.TableLayoutPanel
        ''' <summary>
        ''' forEverFlag and TimeAfterEnabled are both RadioButtons, so their exclusivity also
        ''' depends on whether they share a container.
        ''' </summary>
        Friend WithEvents forEverFlag As System.Windows.Forms.RadioButton
        Friend WithEvents LabelAfter As System.Windows.Forms.Label
        Friend WithEvents TimeAfterEnabled As System.Windows.Forms.RadioButton
        Friend WithEvents BeforeLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents LabelBefore As System.Windows.Forms.Label
        ''' <summary>
        ''' One ToolTip component can serve many controls, each getting its own text through
        ''' SetToolTip.
        ''' </summary>
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents LabelSep As System.Windows.Forms.Label
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents Panel4 As System.Windows.Forms.Panel
        Friend WithEvents standardPeriodlayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents Panel5 As System.Windows.Forms.Panel
        Friend WithEvents AlternateIntervalGroup As System.Windows.Forms.GroupBox
        Friend WithEvents AlternateLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents AlternativeIntervalConditionLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
        Friend WithEvents ConditionResultTextBoxAlternativeInterval As System.Windows.Forms.TextBox
        Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
        Friend WithEvents ConditionTextBoxAlternativeInterval As System.Windows.Forms.TextBox
        Friend WithEvents alternatePeriodLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel6 As System.Windows.Forms.Panel
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents Panel7 As System.Windows.Forms.Panel
        Friend WithEvents LogAlternativeTime As System.Windows.Forms.TextBox
        Friend WithEvents Panel8 As System.Windows.Forms.Panel
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents AlternativeIntervalEnable As System.Windows.Forms.CheckBox
        Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OutputLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OutputDirectoryLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OutputDirectoryValue As System.Windows.Forms.TextBox
        Friend WithEvents OutputDirectoryBrowse As System.Windows.Forms.Button
        Friend WithEvents OutputDirectoryLabel As System.Windows.Forms.Label
        Friend WithEvents MarkerGroup As System.Windows.Forms.GroupBox
        Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents MarkerColorCommand As System.Windows.Forms.Button
        Friend WithEvents MarkerColorPreview As System.Windows.Forms.Panel
        Friend WithEvents MarkerColorLabel As System.Windows.Forms.Label
        Friend WithEvents ETL As System.Windows.Forms.CheckBox
        Friend WithEvents EBL As System.Windows.Forms.CheckBox
        Friend WithEvents ColumnHeaderFormat As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents LabelAfterHF As System.Windows.Forms.Label
        Friend WithEvents Panel9 As System.Windows.Forms.Panel
        ''' <summary>
        ''' NumericUpDown.Value is a Decimal kept between Minimum and Maximum. Code reading these
        ''' three controls needs a conversion if it stores the values in Integer or String fields.
        ''' </summary>
        Friend WithEvents TAfterAlternativeInterval As System.Windows.Forms.NumericUpDown
        Friend WithEvents TAfter As System.Windows.Forms.NumericUpDown
        Friend WithEvents TBefore As System.Windows.Forms.NumericUpDown
        Friend WithEvents AutoSaveIntervalLyoutPanel As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel10 As System.Windows.Forms.Panel
        Friend WithEvents AutoSaveIntervalLabel As System.Windows.Forms.Label
        Friend WithEvents Panel11 As System.Windows.Forms.Panel
        ''' <summary>
        ''' AutoSaveInterval and StopAndRestartInterval are TextBoxes rather than NumericUpDowns.
        ''' Their contents are not range-limited by the control, unlike TAfter and TBefore.
        ''' </summary>
        Friend WithEvents AutoSaveInterval As System.Windows.Forms.TextBox
        Friend WithEvents Panel12 As System.Windows.Forms.Panel
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents PlaySound As System.Windows.Forms.CheckBox
        Friend WithEvents SplitterLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents StopAndRestartLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel13 As System.Windows.Forms.Panel
        Friend WithEvents NewIntervalLabel As System.Windows.Forms.Label
        Friend WithEvents Panel14 As System.Windows.Forms.Panel
        Friend WithEvents StopAndRestartInterval As System.Windows.Forms.TextBox
        Friend WithEvents Panel15 As System.Windows.Forms.Panel
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents MDF As System.Windows.Forms.CheckBox
        Friend WithEvents MDFCustomExtension As System.Windows.Forms.TextBox
        ''' <summary>
        ''' GroupPanel1 and VScrollBarAdv1 come from the DevComponents DotNetBar library rather than
        ''' System.Windows.Forms. Changing them means working with that library's API.
        ''' </summary>
        Friend WithEvents GroupPanel1 As DevComponents.DotNetBar.Controls.GroupPanel
        Friend WithEvents VScrollBarAdv1 As DevComponents.DotNetBar.VScrollBarAdv
        Friend WithEvents channelnamesupergroup As System.Windows.Forms.GroupBox
        Friend WithEvents AddDeviceNameAsPrexif As System.Windows.Forms.CheckBox
        Friend WithEvents Label5 As System.Windows.Forms.Label

#Region "Local Variables"
        ''' <summary>
        ''' Starts at zero as an Integer field. Its value is meaningful only after the class's code
        ''' has counted into it.
        ''' </summary>
        Private _elapsedCount As Integer
        ''' <summary>
        ''' This LogClass reference is Nothing until assigned. Any member access through it before
        ''' assignment throws a NullReferenceException.
        ''' </summary>
        Private _logSettings As LogClass
        ''' <summary>
        ''' Settings are kept here as Strings rather than as Boolean or numeric types. Code that
        ''' compares or converts them must agree on the text format used when they were written.
        ''' </summary>
        Private _alternativeIntervalEnableSetting As String
        Private _alternativeIntervalConditionSetting As String
        Private _alternativeIntervalAfterSetting As String
        ''' <summary>
        ''' Both the primary and alternative condition text and result are separate String fields.
        ''' Changing one pair does not affect the other.
        ''' </summary>
        Private _conditionText As String
        Private _conditionResult As String
        Private _alternativeConditionText As String
        Private _alternativeConditionResult As String
        ''' <summary>
        ''' Like the other String fields, this starts as Nothing. Code that calls String members on
        ''' it before assignment fails.
        ''' </summary>
        Private _loggingForeverSetting As String
        ''' <summary>
        ''' The last of the private fields. It is a String that stays Nothing until assigned.
        ''' </summary>
        Private _logDescription As String
#End Region

    End Class
End Namespace
