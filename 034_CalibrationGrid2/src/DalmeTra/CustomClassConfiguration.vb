' Supplies objects for a DotNetBar property grid: an editor factory that shows an integer property
' as a slider, and a settings class whose options raise PropertyChanged on every set. The factory
' keeps Minimum and Maximum and copies them into each slider it creates. The slider exposes its
' TrackBar value as EditValue and raises EditValueChanged whenever that value moves. Two string
' options use converters that offer a closed dropdown built from
' App.Data.StartupModule.ColumnHeaders at the moment the grid asks for it.
Imports System.ComponentModel

Namespace DalmeTra
Public Class TrackBarPropertyEditor
    Inherits DevComponents.DotNetBar.PropertyValueEditor

    ''' <summary>
    ''' VB runs the field initializers (0 and 100) before the body of this constructor, so the
    ''' arguments replace them; New TrackBarPropertyEditor(10, 50) gives sliders running from 10 to
    ''' 50.
    ''' </summary>
    Public Sub New(ByVal minimum As Integer, ByVal maximum As Integer)
        MyBase.New()
        Me.Minimum = minimum
        Me.Maximum = maximum
    End Sub

    ''' <summary>
    ''' These public bounds are read only inside CreateEditor, so changing them affects only sliders
    ''' created afterwards, not ones already shown.
    ''' </summary>
    Public Minimum As Integer = 0
    Public Maximum As Integer = 100

    ''' <summary>
    ''' Builds a fresh slider on each call and ignores both the descriptor and the target object, so
    ''' every property using one editor instance gets the same range.
    ''' </summary>
    Public Overrides Function CreateEditor(ByVal propertyDescriptor_Renamed As PropertyDescriptor, ByVal targetObject As Object) As DevComponents.DotNetBar.IPropertyValueEditor
        Dim editor As New TrackBarValueEditor()
        editor.Minimum = Me.Minimum
        editor.Maximum = Me.Maximum
        ' With no ticks and AutoSize off, the TrackBar keeps the fixed 20-pixel height instead of
        ' sizing itself, which lets it fit a grid row.
        editor.TickStyle = System.Windows.Forms.TickStyle.None
        editor.AutoSize = False
        editor.Height = 20
        Return editor
    End Function

    ''' <summary>
    ''' Adapts a standard TrackBar to the DotNetBar editor contract, so the grid reads and writes
    ''' the slider through EditValue, EditorFont and the focus members.
    ''' </summary>
    Private Class TrackBarValueEditor
        Inherits TrackBar
        Implements DevComponents.DotNetBar.IPropertyValueEditor

        Public Event EditValueChanged As EventHandler Implements DevComponents.DotNetBar.IPropertyValueEditor.EditValueChanged

        Public Property EditValue As Object Implements DevComponents.DotNetBar.IPropertyValueEditor.EditValue

            Get
                ' Returns the slider position as a boxed Integer, whatever type was last assigned.
                Return Me.Value
            End Get


            Set(value As Object)
                ' Fix truncates toward zero before the Integer conversion, so 7.9 becomes 7 and
                ' -7.9 becomes -7; a result outside Minimum..Maximum makes the TrackBar Value
                ' setter throw ArgumentOutOfRangeException.
                Me.Value = CInt(Fix(value))
            End Set
        End Property

        ''' <summary>
        ''' Fires the grid's EditValueChanged before the base call, so grid listeners hear about the
        ''' new value before ordinary ValueChanged subscribers do; this runs for user drags and for
        ''' writes through EditValue alike.
        ''' </summary>
        Protected Overrides Sub OnValueChanged(e As EventArgs)
            RaiseEvent EditValueChanged(Me, e)
            MyBase.OnValueChanged(e)
        End Sub

        ''' <summary>
        ''' Maps the grid's font onto the control's own Font, so setting either one changes both.
        ''' </summary>
        Public Property EditorFont As Font Implements DevComponents.DotNetBar.IPropertyValueEditor.EditorFont
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
            End Set
        End Property

        Public Sub FocusEditor() Implements DevComponents.DotNetBar.IPropertyValueEditor.FocusEditor
            MyBase.Focus()
        End Sub

        ''' <summary>
        ''' True only while the slider control itself holds input focus.
        ''' </summary>
        Public ReadOnly Property IsEditorFocused As Boolean Implements DevComponents.DotNetBar.IPropertyValueEditor.IsEditorFocused
            Get
                Return MyBase.Focused
            End Get
        End Property

    End Class

End Class

''' <summary>
''' Holds user options for display in a property grid; every flag starts False and both key fields
''' start as Nothing. Each setter stores the value and raises PropertyChanged even when the value is
''' unchanged, passing a literal name that has to match the property name for bound listeners to
''' react.
''' </summary>
Public Class CustomClass
    Implements INotifyPropertyChanged

    Private learnCalibrationEnableValue As Boolean = False
    Private setupCalibrationEnableValue As Boolean = False
    Private customCalibrationEnableValue As Boolean = False
    Private showAllBpValue As Boolean = False
    Private editBpFollowsWorkingBpValue As Boolean = False
    Private f8onlineValue As Boolean = False
    Private f8offlineValue As Boolean = False
    Private showArrayInfoValue As Boolean = False
    Private compareAlwaysValue As Boolean = False
    Private changeNameAndDateValue As Boolean = False
    Private nameAndDateChangeConfirmationRequestValue As Boolean = False
    Private curveAxesSwapValue As Boolean = False
    Private mapAxesSwapValue As Boolean = False

    ''' <summary>
    ''' Category groups the option in the grid, and DisplayName and Description supply the label and
    ''' help text shown there.
    ''' </summary>
    <CategoryAttribute("Learn")>
    <Description("Learn calibration enable")>
    <DisplayName("Learn calibration enable")>
    Public Property LearnCalibrationEnable As Boolean
        Get
            Return learnCalibrationEnableValue
        End Get
        Set(value As Boolean)
            learnCalibrationEnableValue = value
            ' No equality check comes first, so setting True twice notifies listeners twice.
            OnPropertyChanged(New PropertyChangedEventArgs("LearnCalibrationEnable"))
        End Set
    End Property

    <CategoryAttribute("Setup")>
    <Description("Setup calibration enable")>
    <DisplayName("Setup calibration enable")>
    Public Property SetupCalibrationEnable As Boolean
        Get
            Return setupCalibrationEnableValue
        End Get
        Set(value As Boolean)
            setupCalibrationEnableValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("SetupCalibrationEnable"))
        End Set
    End Property

    <CategoryAttribute("Custom")>
    <Description("Custom calibration enable")>
    <DisplayName("Custom calibration enable")>
    Public Property CustomCalibrationEnable As Boolean
        Get
            Return customCalibrationEnableValue
        End Get
        Set(value As Boolean)
            customCalibrationEnableValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("CustomCalibrationEnable"))
        End Set
    End Property

    ''' <summary>
    ''' Arrays-category flags are only stored and reported here; any effect they have depends on
    ''' code that reads them or listens for PropertyChanged.
    ''' </summary>
    <CategoryAttribute("Arrays")>
    <Description("Show all bp")>
    <DisplayName("Show all bb")>
    Public Property ShowAllBp As Boolean
        Get
            Return showAllBpValue
        End Get
        Set(value As Boolean)
            showAllBpValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("ShowAllBp"))
        End Set
    End Property

    <CategoryAttribute("Arrays")>
    <Description("Edit point follows working point")>
    <DisplayName("Edit point follows working point")>
    Public Property EditBpFollowsWorkingBp As Boolean
        Get
            Return editBpFollowsWorkingBpValue
        End Get
        Set(value As Boolean)
            editBpFollowsWorkingBpValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("EditBpFollowsWorkingBp"))
        End Set
    End Property

    <CategoryAttribute("Arrays")>
    <Description("use F8 to confirm online changes")>
    <DisplayName("use F8 to confirm online changes")>
    Public Property F8online As Boolean
        Get
            Return f8onlineValue
        End Get
        Set(value As Boolean)
            f8onlineValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("F8online"))
        End Set
    End Property

    <CategoryAttribute("Arrays")>
    <Description("use F8 to confirm offline changes")>
    <DisplayName("use F8 to confirm offline changes")>
    Public Property F8offline As Boolean
        Get
            Return f8offlineValue
        End Get
        Set(value As Boolean)
            f8offlineValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("F8offline"))
        End Set
    End Property

    <CategoryAttribute("Arrays")>
    <Description("show array info")>
    <DisplayName("show array info")>
    Public Property ShowArrayInfo As Boolean
        Get
            Return showArrayInfoValue
        End Get
        Set(value As Boolean)
            showArrayInfoValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("ShowArrayInfo"))
        End Set
    End Property

    <CategoryAttribute("Arrays")>
    <Description("compare always")>
    <DisplayName("compare always")>
    Public Property CompareAlways As Boolean
        Get
            Return compareAlwaysValue
        End Get
        Set(value As Boolean)
            compareAlwaysValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("CompareAlways"))
        End Set
    End Property

    ''' <summary>
    ''' The two NameAndDate flags are independent fields, and nothing in this class ties the
    ''' confirmation request to ChangeNameAndDate.
    ''' </summary>
    <CategoryAttribute("NameAndDate")>
    <Description("change name and date")>
    <DisplayName("change name and date")>
    Public Property ChangeNameAndDate As Boolean
        Get
            Return changeNameAndDateValue
        End Get
        Set(value As Boolean)
            changeNameAndDateValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("ChangeNameAndDate"))
        End Set
    End Property

    <CategoryAttribute("NameAndDate")>
    <Description("name and date change confirmation request")>
    <DisplayName("name and date change confirmation request")>
    Public Property NameAndDateChangeConfirmationRequest As Boolean
        Get
            Return nameAndDateChangeConfirmationRequestValue
        End Get
        Set(value As Boolean)
            nameAndDateChangeConfirmationRequestValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("NameAndDateChangeConfirmationRequest"))
        End Set
    End Property

    ''' <summary>
    ''' The ArraysAxes flags are plain stored values; this class swaps nothing itself.
    ''' </summary>
    <CategoryAttribute("ArraysAxes")>
    <Description("show curve values vertically")>
    <DisplayName("show curve values vertically")>
    Public Property CurveAxesSwap As Boolean
        Get
            Return curveAxesSwapValue
        End Get
        Set(value As Boolean)
            curveAxesSwapValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("CurveAxesSwap"))
        End Set
    End Property

    <CategoryAttribute("ArraysAxes")>
    <Description("Map axes are swapped")>
    <DisplayName("Map axes are swapped")>
    Public Property MapAxesSwap As Boolean
        Get
            Return mapAxesSwapValue
        End Get
        Set(value As Boolean)
            mapAxesSwapValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("MapAxesSwap"))
        End Set
    End Property


    ''' <summary>
    ''' The TypeConverter attribute makes the grid draw this string as a dropdown of column headers
    ''' instead of a free text box.
    ''' </summary>
    Private cdfxKeyFieldValue As String = Nothing
    <CategoryAttribute("CDFX_CATEGORY")>
    <Description("")>
    <DisplayName("")>
    <TypeConverter(GetType(CDFXKeyFiledConverter))>
    Public Property CDFXKeyField As String
        Get
            Return Me.cdfxKeyFieldValue
        End Get
        Set(value As String)
            Me.cdfxKeyFieldValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("CDFXKeyField"))
        End Set
    End Property

    ''' <summary>
    ''' Uses its own converter type, but that converter reads the same header source, so both key
    ''' fields offer identical choices.
    ''' </summary>
    Private ecsxKeyFieldValue As String = Nothing
    <CategoryAttribute("ECSX_CATEGORY")>
    <Description("")>
    <DisplayName("")>
    <TypeConverter(GetType(ECSXKeyFiledConverter))>
    Public Property ECSXKeyField As String
        Get
            Return Me.ecsxKeyFieldValue
        End Get
        Set(value As String)
            Me.ecsxKeyFieldValue = value
            OnPropertyChanged(New PropertyChangedEventArgs("ECSXKeyField"))
        End Set
    End Property

    ''' <summary>
    ''' Supported returning True makes the grid show a dropdown, and Exclusive returning True limits
    ''' entry to the listed values, so typed text cannot go beyond them.
    ''' </summary>
    Public Class CDFXKeyFiledConverter
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Dim keyList = New List(Of String)
            ' Copies the headers into a new list on every call, so the dropdown reflects
            ' ColumnHeaders as it is when opened; if there are no headers, the list is empty.
            For Each key In App.Data.StartupModule.ColumnHeaders
                keyList.Add(key)
            Next
            Return New StandardValuesCollection(keyList)
        End Function
    End Class

    ''' <summary>
    ''' Same logic as the CDFX converter, reading the same header source.
    ''' </summary>
    Public Class ECSXKeyFiledConverter
        Inherits StringConverter
        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Dim keyList = New List(Of String)
            For Each key In App.Data.StartupModule.ColumnHeaders
                keyList.Add(key)
            Next
            Return New StandardValuesCollection(keyList)
        End Function
    End Class

    ''' <summary>
    ''' Listeners added here receive the literal property names passed by each setter.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Overridable so a subclass can intercept or extend notifications; RaiseEvent does nothing
    ''' when no handler is attached.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

End Class
End Namespace
