' Defines a settings object whose public properties are shown and edited in a DotNetBar property
' grid, along with the editors and drop-down converters that grid uses. The grid reads each
' property's DisplayName, Description and Category attributes for the label, tooltip and group,
' and it reads any editor or TypeConverter attribute to pick how the value is edited. Each setter
' stores the new value in a private backing field and then raises PropertyChanged with the
' property's name, so listeners see every assignment. The nested StringConverter classes rebuild
' their choice lists on each request from the display state, localized text, the machine's serial
' ports or fixed literals. TrackBarPropertyEditor is a separate factory that makes a WinForms
' TrackBar act as a DotNetBar IPropertyValueEditor.
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports AppState
Imports App.Devices

Namespace MelriZa

''' <summary>
''' Factory for track-bar cell editors. The bounds are held in public fields and copied onto each
''' new TrackBar in CreateEditor, so changing Minimum or Maximum later affects only editors created
''' after the change.
''' </summary>
Public Class TrackBarPropertyEditor
Inherits PropertyValueEditor
    ''' <summary>
    ''' These initial values are always replaced, because the only constructor assigns both fields.
    ''' </summary>
    Public Minimum As Integer = 0
    Public Maximum As Integer = 100
    ''' <summary>
    ''' The bounds are not checked against each other here; they pass unchanged to the TrackBar,
    ''' which enforces its own Minimum/Maximum relationship.
    ''' </summary>
    Public Sub New(minimum As Integer, maximum As Integer)
        Me.Minimum = minimum
        Me.Maximum = maximum
    End Sub ' New
    ''' <summary>
    ''' Returns a new track bar on every call. The property descriptor and target object are not
    ''' consulted, so the editor's range comes only from the constructor arguments.
    ''' </summary>
    Public Overrides Function CreateEditor(ByVal propertyDescriptor_Renamed As PropertyDescriptor, ByVal targetObject As Object) As DevComponents.DotNetBar.IPropertyValueEditor
        ' Create a track-bar and set its properties.
        Dim trackBarEditor As New EditorTrackBar()
        ' Minimum is set before Maximum. For Minimum=50 and Maximum=200, setting Minimum to 50
        ' first pushes the TrackBar's default Maximum of 10 up to 50, and the next line then
        ' raises it to 200, so the final range is 50..200.
        trackBarEditor.Minimum = Minimum
        trackBarEditor.Maximum = Maximum
        trackBarEditor.TickStyle = TickStyle.None
        ' AutoSize must be off, because an auto-sized TrackBar fixes its own height and would
        ' ignore the Height assignment below.
        trackBarEditor.AutoSize = False

        ' Set track-bar's absolute height.
        trackBarEditor.Height = 20

        Return trackBarEditor
    End Function ' CreateEditor

    ''' <summary>
    ''' Adapts TrackBar to IPropertyValueEditor. EditValue maps to Value, EditorFont maps to Font,
    ''' the focus members map to Focus/Focused, and ValueChanged is relayed as EditValueChanged.
    ''' </summary>
    Private Class EditorTrackBar
    Inherits TrackBar
    Implements IPropertyValueEditor
        ''' <summary>
        ''' Gets or sets the value of the cell editor.
        ''' </summary>
        Public Property EditValue() As Object Implements IPropertyValueEditor.EditValue
            Get
                ' Value is an Integer, so the grid receives a boxed Integer.
                Return Value
            End Get
            Set(ByVal newValue As Object)
                ' Fix truncates toward zero before CInt, so 3.7 becomes 3 and -3.7 becomes -3,
                ' rather than the rounding CInt alone would apply. A result outside
                ' Minimum..Maximum makes the TrackBar's Value setter throw.
                Value = CInt(Fix(newValue))
            End Set
        End Property
        ''' <summary>
        ''' Hooking OnValueChanged means EditValueChanged fires both for user drags and for
        ''' programmatic EditValue assignments. It is raised before the base call, so grid listeners
        ''' are notified ahead of ordinary ValueChanged subscribers.
        ''' </summary>
        Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent EditValueChanged(Me, e)
            ' Call base method of System.Windows.Forms.TrackBar.
            MyBase.OnValueChanged(e)
        End Sub

        ''' <summary>
        ''' Occurs when cell editor's value is changed.
        ''' </summary>
        Public Shadows Event EditValueChanged As EventHandler Implements IPropertyValueEditor.EditValueChanged

        ''' <summary>
        ''' Gets or sets the font of the text displayed by the cell editor.
        ''' </summary>
        Public Shadows Property EditorFont() As Font Implements IPropertyValueEditor.EditorFont
            Get
                Return Font
            End Get
            Set(ByVal newFont As Font)
                Font = newFont
            End Set
        End Property
        ''' <summary>
        ''' Moves input focus to the track bar itself.
        ''' </summary>
        Public Sub FocusEditor() Implements IPropertyValueEditor.FocusEditor
            Focus()
        End Sub
        ''' <summary>
        ''' Gets whether cell editor has input focus.
        ''' </summary>
        Public ReadOnly Property IsEditorFocused() As Boolean Implements IPropertyValueEditor.IsEditorFocused
            Get
                Return Me.Focused
            End Get
        End Property

    End Class ' EditorTrackBar
End Class ' TrackBarPropertyEditor

''' <summary>
''' Settings bag bound to a property grid. Every property follows the same pattern: a private
''' backing field, attributes read by the grid, and a setter that assigns the field and then calls
''' OnPropertyChanged with a literal equal to the property name. The event fires even when the new
''' value equals the old one. Renaming a property requires the matching string literal to be renamed
''' too.
''' </summary>
Public Class CustomClass
    Implements ComponentModel.INotifyPropertyChanged ' implement property changed
#Region "New settings"
    ''' <summary>
    ''' Each Boolean setting starts False until something assigns it.
    ''' </summary>
    Private m_DynamicChangeSliderEnable As Boolean = False
    <DisplayName("Dynamic change slider Enable")> _
    <Description("Enable/disable dynamic change slider")> _
    <Category("Dynamic change slider")> _
    Public Property DynamicChangeSliderEnable As Boolean
        Get
            Return m_DynamicChangeSliderEnable
        End Get
        Set(ByVal obj As Boolean)
            m_DynamicChangeSliderEnable = obj
            OnPropertyChanged(New PropertyChangedEventArgs("DynamicChangeSliderEnable"))
        End Set
    End Property

    Private m_ImmediatelyApplySliderChange As Boolean = False
    <DisplayName("Immediately apply slider change")>
    <Description("Enable/disable dynamic change slider")>
    <Category("Dynamic change slider")>
    Public Property ImmediatelyApplySliderChange As Boolean
        Get
            Return m_ImmediatelyApplySliderChange
        End Get
        Set(ByVal obj As Boolean)
            m_ImmediatelyApplySliderChange = obj
            OnPropertyChanged(New PropertyChangedEventArgs("ImmediatelyApplySliderChange"))
        End Set
    End Property


    ''' <summary>
    ''' PropertySliderEditor(1, 100) bounds only the grid's slider. The setter does not clamp, so
    ''' code that assigns the property directly can store any Integer.
    ''' </summary>
    Private m_MaximumPercentageDifferenceBetweenCurrentAndTheNewValue As Integer = 0
    <DisplayName("Maximum percentage increase")> _
    <Category("Dynamic change slider")>
    <DevComponents.DotNetBar.PropertySliderEditor(1, 100)> _
    <Description("Maximum percentage difference between the current and the new value. Min=1, Max=100")>
    Public Property MaximumPercentageDifferenceBetweenCurrentAndTheNewValue As Integer
        Get
            Return m_MaximumPercentageDifferenceBetweenCurrentAndTheNewValue
        End Get
        Set(ByVal obj As Integer)
            m_MaximumPercentageDifferenceBetweenCurrentAndTheNewValue = obj
            OnPropertyChanged(New PropertyChangedEventArgs("MaximumPercentageDifferenceBetweenCurrentAndTheNewValue"))
        End Set
    End Property


    Private m_AsynchronousCommunication As Boolean = False
    <DisplayName("Asynchronous communication")>
    <Description("Enable/disable asynchronous communication")>
    <Category("Communication")>
    Public Property AsynchronousCommunication As Boolean
        Get
            Return m_AsynchronousCommunication
        End Get
        Set(ByVal obj As Boolean)
            m_AsynchronousCommunication = obj
            OnPropertyChanged(New PropertyChangedEventArgs("AsynchronousCommunication"))
        End Set
    End Property


    Private m_CustomLogFileName As Boolean = False
    <DisplayName("Custom log file name")>
    <Description("Enable/disable custom log file name assignment")>
    <Category("Logger")>
    Public Property CustomLogFileName As Boolean
        Get
            Return m_CustomLogFileName
        End Get
        Set(ByVal obj As Boolean)
            m_CustomLogFileName = obj
            OnPropertyChanged(New PropertyChangedEventArgs("CustomLogFileName"))
        End Set
    End Property


    Private m_RemoveDuplicateChannelsFromLog As Boolean = False
    <Category("Logger")>
    <DisplayName("Remove duplicate channels from log")>
    <Description("Remove duplicate channels (same device, same address, same scaling) from log file")>
    Public Property RemoveDuplicateChannelsFromLog As Boolean
        Get
            Return m_RemoveDuplicateChannelsFromLog
        End Get
        Set(ByVal obj As Boolean)
            m_RemoveDuplicateChannelsFromLog = obj
            OnPropertyChanged(New PropertyChangedEventArgs("RemoveDuplicateChannelsFromLog"))
        End Set
    End Property


    Private m_QuickPropertyAccess As Boolean = False
    <Description("Enable/Disable quick access to the control property page")>
    <DisplayName("Quick property access")>
    <Category("Editing")>
    Public Property QuickPropertyAccess As Boolean
        Get
            Return m_QuickPropertyAccess
        End Get
        Set(ByVal obj As Boolean)
            m_QuickPropertyAccess = obj
            OnPropertyChanged(New PropertyChangedEventArgs("QuickPropertyAccess"))
        End Set
    End Property


    Private m_AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings As Boolean = False
    <Category("Editing")>
    <DisplayName("Automatic alignment of new control properties to database settings")>
    <Description("Enable/Disable automatic alignment of the properties of a new control to the database settings")>
    Public Property AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings As Boolean
        Get
            Return m_AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings
        End Get
        Set(ByVal obj As Boolean)
            m_AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings = obj
            OnPropertyChanged(New PropertyChangedEventArgs("AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings"))
        End Set
    End Property

    Private m_DockedTabsEnable As Boolean = False
    <Description("Enable/Disable docked tabs")>
    <DisplayName("Docked tabs enable")>
    <Category("Display arrangement")>
    Public Property DockedTabsEnable As Boolean
        Get
            Return m_DockedTabsEnable
        End Get
        Set(ByVal obj As Boolean)
            m_DockedTabsEnable = obj
            OnPropertyChanged(New PropertyChangedEventArgs("DockedTabsEnable"))
        End Set
    End Property


    Private m_ShowDisplayPreview As Boolean = False
    <Description("Enable/Disable display preview")>
    <DisplayName("Show display preview")>
    <Category("Display preview")>
    Public Property ShowDisplayPreview As Boolean
        Get
            Return m_ShowDisplayPreview
        End Get
        Set(ByVal obj As Boolean)
            m_ShowDisplayPreview = obj
            OnPropertyChanged(New PropertyChangedEventArgs("ShowDisplayPreview"))
        End Set
    End Property

    ''' <summary>
    ''' The 1..500 range exists only in the slider editor attribute. The setter stores whatever
    ''' Integer it receives.
    ''' </summary>
    Private m_PreviewSize As Integer = 0
    <DisplayName("Preview size")>
    <DevComponents.DotNetBar.PropertySliderEditor(1, 500)> _
    <Description("Size of the largest side of the preview. Min=1, Max=500")>
    <Category("Display preview")>
    Public Property PreviewSize As Integer
        Get
            Return m_PreviewSize
        End Get
        Set(ByVal obj As Integer)
            m_PreviewSize = obj
            OnPropertyChanged(New PropertyChangedEventArgs("PreviewSize"))
        End Set
    End Property

    Private m_LearnFunctionsEnable As Boolean = False
    <Description("Learn functions enable")>
    <DisplayName("Learn functions enable")>
    <Category("Learn")>
    Public Property LearnFunctionsEnable As Boolean
        Get
            Return m_LearnFunctionsEnable
        End Get
        Set(ByVal obj As Boolean)
            m_LearnFunctionsEnable = obj
            OnPropertyChanged(New PropertyChangedEventArgs("LearnFunctionsEnable"))
        End Set
    End Property

    ''' <summary>
    ''' The initial Font comes from SystemFonts.DefaultFont, read when the instance is constructed.
    ''' The setter accepts any Font reference, including Nothing.
    ''' </summary>
    Private m_DefaultFont As Font = SystemFonts.DefaultFont
    <Category("Look")>
    <DisplayName("Default Font")> _
    <Description("Default Font")> _
    Public Property DefaultFont As Font
        Get
            Return m_DefaultFont
        End Get
        Set(value As Font)
            m_DefaultFont = value
            OnPropertyChanged(New PropertyChangedEventArgs("DefaultFont"))
        End Set
    End Property

    ''' <summary>
    ''' The slider editor limits grid input to 3..100. Direct assignment is not range-checked.
    ''' </summary>
    Private m_PotSideGridColumnCount As Integer = 0
    <Category("Potentiometer")>
    <DisplayName("Side grid column count")>
    <Description("Side grid column count. Min=3, Max=100")>
    <PropertySliderEditor(3, 100)> _
    Public Property PotSideGridColumnCount As Integer
        Get
            Return m_PotSideGridColumnCount
        End Get
        Set(value As Integer)
            m_PotSideGridColumnCount = value
            OnPropertyChanged(New PropertyChangedEventArgs("PotSideGridColumnCount"))
        End Set
    End Property

    Private m_ShowAllCalibrationArrayBreakPoints As Boolean = False
    <Category("Calibration arrays")> _
    <DisplayName("Show all calibration arrays breakpoints")> _
    <Description("Show all calibration arrays breakpoints")>
    Public Property ShowAllCalibrationArrayBreakPoints As Boolean
        Get
            Return m_ShowAllCalibrationArrayBreakPoints
        End Get
        Set(value As Boolean)
            m_ShowAllCalibrationArrayBreakPoints = value
            OnPropertyChanged(New PropertyChangedEventArgs("ShowAllCalibrationArrayBreakPoints"))
        End Set
    End Property

    Private m_EditPointAutomaticallyFollowsTheWorkingPoint As Boolean = False
    <Category("Calibration arrays")>
    <DisplayName("Edit point automatically follows animation point")> _
    <Description("Edit point automatically follows animation point")>
    Public Property EditPointAutomaticallyFollowsTheWorkingPoint As Boolean
        Get
            Return m_EditPointAutomaticallyFollowsTheWorkingPoint
        End Get
        Set(value As Boolean)
            m_EditPointAutomaticallyFollowsTheWorkingPoint = value
            OnPropertyChanged(New PropertyChangedEventArgs("EditPointAutomaticallyFollowsTheWorkingPoint"))
        End Set
    End Property

    Private m_UseF8ToConfirmChanges As Boolean = False
    <Category("Calibration arrays")>
    <Description("Use F8 to confirm calibration arrays changes")>
    <DisplayName("Use F8 to confirm calibration arrays changes")>
    Public Property UseF8ToConfirmChanges As Boolean
        Get
            Return m_UseF8ToConfirmChanges
        End Get
        Set(value As Boolean)
            m_UseF8ToConfirmChanges = value
            OnPropertyChanged(New PropertyChangedEventArgs("UseF8ToConfirmChanges"))
        End Set
    End Property

    ''' <summary>
    ''' The converter restricts grid choices to two localized strings, so after a grid edit the
    ''' stored value is display text in the current language, not a fixed code.
    ''' </summary>
    Private m_ExternalKnobCommunicationType As String = ""
    <Description("")>
    <DisplayName("External knob communication type")>
    <Category("ExternalKnobs_CATEGORY")>
    <TypeConverter(GetType(ExternalKnobCommunicationTypeConverter))>
    Public Property ExternalKnobCommunicationType As String
        Get
            Return m_ExternalKnobCommunicationType
        End Get
        Set(value As String)
            m_ExternalKnobCommunicationType = value
            OnPropertyChanged(New PropertyChangedEventArgs("ExternalKnobCommunicationType"))
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing rather than an empty string, unlike FixedAreaDisplays and
    ''' ExternalKnobCommunicationType. Code reading it must allow for Nothing.
    ''' </summary>
    Private m_RestoreSoftwarePotDefaultValueAfterStore As String = Nothing
    <DisplayName("")>
    <Category("SoftwareKnobs_CATEGORY")>
    <Description("")>
    <TypeConverter(GetType(RestoreAfterPotConverter))>
    Public Property RestoreSoftwarePotDefaultValueAfterStore As String
        Get
            Return m_RestoreSoftwarePotDefaultValueAfterStore
        End Get
        Set(value As String)
            m_RestoreSoftwarePotDefaultValueAfterStore = value
            OnPropertyChanged(New PropertyChangedEventArgs("RestoreSoftwarePotDefaultValueAfterStore"))
        End Set
    End Property

    ''' <summary>
    ''' Grid choices come from DisplayState.HistoryItems through FixedAreaDisplaysConverter.
    ''' </summary>
    Private m_FixedAreaDisplays As String = ""
    <DisplayName("")>
    <Description("")>
    <Category("Display_CATEGORY")>
    <TypeConverter(GetType(FixedAreaDisplaysConverter))>
    Public Property FixedAreaDisplays As String
        Get
            Return m_FixedAreaDisplays
        End Get
        Set(value As String)
            m_FixedAreaDisplays = value
            OnPropertyChanged(New PropertyChangedEventArgs("FixedAreaDisplays"))
        End Set
    End Property

    ''' <summary>
    ''' Grid choices come from DisplayState.WarningMessages through OpeningMethodConverter. The
    ''' value starts as Nothing.
    ''' </summary>
    Private m_DefaultOpeningMethod As String = Nothing
    <DisplayName("")>
    <Description("")>
    <TypeConverter(GetType(OpeningMethodConverter))>
    <Category("Display_CATEGORY")>
    Public Property DefaultOpeningMethod As String
        Get
            Return m_DefaultOpeningMethod
        End Get
        Set(value As String)
            m_DefaultOpeningMethod = value
            OnPropertyChanged(New PropertyChangedEventArgs("DefaultOpeningMethod"))
        End Set
    End Property


    ''' <summary>
    ''' The grid offers an empty entry first, followed by the serial ports present when the
    ''' drop-down opens. A stored port name that is no longer present stays in the property
    ''' unchanged.
    ''' </summary>
    Private m_COMPortName As String = Nothing
    <DisplayName("COM port")>
    <Description("")>
    <Category("ExternalKnobs_CATEGORY")>
    <TypeConverter(GetType(COMPortConverter))>
    Public Property COMPortName As String
        Get
            Return m_COMPortName
        End Get
        Set(value As String)
            m_COMPortName = value
            OnPropertyChanged(New PropertyChangedEventArgs("COMPortName"))
        End Set
    End Property

    ''' <summary>
    ''' The baud rate is kept as a string. Any numeric use must parse it.
    ''' </summary>
    Private m_COMPortBaudrate As String = Nothing
    <DisplayName("COM port baudrate")>
    <Description("")>
    <Category("ExternalKnobs_CATEGORY")>
    <TypeConverter(GetType(COMPortBaudrateConverter))>
    Public Property COMPortBaudrate As String
        Get
            Return m_COMPortBaudrate
        End Get
        Set(value As String)
            m_COMPortBaudrate = value
            OnPropertyChanged(New PropertyChangedEventArgs("COMPortBaudrate"))
        End Set
    End Property

    ''' <summary>
    ''' PropertyIntegerEditor(1024, 49151) limits grid entry to that range. The setter itself
    ''' accepts any Integer, including the initial 0.
    ''' </summary>
    Private m_TCPIPPort As Integer = 0
    <DisplayName("TCPIP")>
    <Category("ExternalKnobs_CATEGORY")>
    <Description("TCPIP")>
    <PropertyIntegerEditor(1024, 49151)>
    Public Property TCPIPPort As Integer
        Get
            Return m_TCPIPPort
        End Get
        Set(value As Integer)
            m_TCPIPPort = value
            OnPropertyChanged(New PropertyChangedEventArgs("TCPIPPort"))
        End Set
    End Property

#End Region
#Region "Subclasses"

#Region "Settings converters"
    ''' <summary>
    ''' Returning True from both Supported and Exclusive turns the grid cell into a fixed drop-down
    ''' list, so the user can pick only from GetStandardValues and cannot type free text.
    ''' </summary>
    Public Class ExternalKnobCommunicationTypeConverter
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim SliderNames As New List(Of String)
            ' Both options are looked up through MdiController.GetLocalizedText under the
            ' "frmSetCom" section. The list order is RS232 first, then TCPIP.
            SliderNames.Add(MdiController.GetLocalizedText("frmSetCom", "ExternalKnobCommunicationType_RS232_OPTION", Nothing))
            SliderNames.Add(MdiController.GetLocalizedText("frmSetCom", "ExternalKnobCommunicationType_TCPIP_OPTION", Nothing))

            Return New StandardValuesCollection(SliderNames)
        End Function
    End Class

    ''' <summary>
    ''' Same fixed drop-down behaviour as the other converters, fed from
    ''' DisplayState.RestoreSoftwarePotDefalutValueList.
    ''' </summary>
    Public Class RestoreAfterPotConverter
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim SliderNames As New List(Of String)
            ' The list is copied from DisplayState.RestoreSoftwarePotDefalutValueList each time the drop-down
            ' opens. A stored value that has since left that list is still kept in the property.
            For Each Slider As String In DisplayState.RestoreSoftwarePotDefalutValueList
                SliderNames.Add(Slider)
            Next
            Return New StandardValuesCollection(SliderNames)
        End Function
    End Class
    ''' <summary>
    ''' Fixed drop-down fed from DisplayState.HistoryItems. The list is rebuilt on every call, so it
    ''' reflects the history at the moment the grid asks.
    ''' </summary>
    Public Class FixedAreaDisplaysConverter
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim SliderNames As New List(Of String)
            ' If HistoryItems is empty, the drop-down is empty and the user cannot choose a value
            ' from the grid.
            For Each Slider As String In DisplayState.HistoryItems
                SliderNames.Add(Slider)
            Next
            Return New StandardValuesCollection(SliderNames)
        End Function
    End Class

    ''' <summary>
    ''' Fixed drop-down fed from DisplayState.WarningMessages. It is rebuilt on every call in the
    ''' same way as the other converters.
    ''' </summary>
    Public Class OpeningMethodConverter
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim SliderNames As New List(Of String)
            For Each Slider As String In DisplayState.WarningMessages
                SliderNames.Add(Slider)
            Next
            Return New StandardValuesCollection(SliderNames)
        End Function
    End Class
#End Region

#Region "CommX converters"
    ''' <summary>
    ''' Exclusive drop-down of serial port names. The leading empty entry lets the user select no
    ''' port.
    ''' </summary>
    Public Class COMPortConverter
        Inherits StringConverter

        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Dim COMPortList As New List(Of String)
            COMPortList.Add("")
            ' Port names are added in the order the system reports them. No sorting or
            ' de-duplication is done.
            For Each sp As String In My.Computer.Ports.SerialPortNames
                COMPortList.Add(sp)
            Next
            Return New StandardValuesCollection(COMPortList)
        End Function
    End Class

    ''' <summary>
    ''' Exclusive drop-down offering only the two literal baud rates.
    ''' </summary>
    Public Class COMPortBaudrateConverter
        Inherits StringConverter

        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Dim COMPortList As New List(Of String)
            ' Because the list is exclusive, a grid user can store only "9600" or "19200". Code
            ' can still assign other strings directly.
            COMPortList.Add("9600")
            COMPortList.Add("19200")

            Return New StandardValuesCollection(COMPortList)
        End Function
    End Class
#End Region

#End Region

#Region "Property changed event"
    ''' <summary>
    ''' Raised synchronously on whichever thread runs the setter. Handlers that touch UI must be on
    ''' the UI thread or marshal to it.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Overridable so a derived class can intercept or suppress notifications. Every property
    ''' setter in this class routes through this method.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub
#End Region

End Class
End Namespace
