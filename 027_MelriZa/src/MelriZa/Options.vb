' Builds a settings window on a DevComponents property grid. On load it reads each option from
' shared state (DisplayState, BitSequenceHelper, DeviceLinkModule, CalibrationWindowLoader and
' stored settings) and gives each one a PropertySettings entry with a localized name, hint and
' category. It then copies the option's current value into one CustomClass instance that the grid
' displays. When the user edits a row, CustomObjectPropertyChanged writes the value back into the
' same shared state and saves it through DeviceXmlStore.Salva_Settaggi or
' AppSettings.SetGeneralSetting. Many options are integer flags where only 1 means enabled, and
' text choices are matched against the same localized strings used on load.
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports LandaVik
Imports App.Devices
Imports AppState
Imports BitSequenceConversion
Imports ControlConfiguration
Imports DeviceLink
Imports StreamCopy
Imports ZenmeRix
Imports CalibrationNotifications

Namespace MelriZa
''' <summary>
''' The form keeps no option values in its own fields. Every value passes between the designer-built
''' ApplicationPropertyGrid, the CustomClass instance bound to it, and the shared modules that hold
''' and save the settings.
''' </summary>
Public Class Options

    ''' <summary>
    ''' InitializeComponent creates ApplicationPropertyGrid and the other designer controls, so it
    ''' must run before the Load handler, which uses the grid right away.
    ''' </summary>
    Public Sub New()
        ' Chiamata richiesta da Progettazione finestre.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs when the form loads and does all grid setup: localized grid texts first, then one
    ''' PropertySettings per option, added in the order shown, and finally the CustomClass instance
    ''' is bound. The names given to PropertySettings also appear as Case labels in
    ''' CustomObjectPropertyChanged, so renaming an option means changing both places.
    ''' </summary>
    Private Sub frmSetCom_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Every localized text in this form comes from the "frmSetCom" section, including the
        ' choice texts that the change handler later compares against.
        Me.Text = MdiController.GetLocalizedText("frmSetCom", "WINNAME", Nothing)

        ' The search watermark uses one localized key and is set both on the toolbar search item
        ' and in the grid's SystemText.
        ApplicationPropertyGrid.SearchTextBoxItem.WatermarkText = MdiController.GetLocalizedText("frmSetCom", "ToolBar_SearchBoxWatermarkText", Nothing)
        ApplicationPropertyGrid.SystemText.SearchBoxWatermarkText = MdiController.GetLocalizedText("frmSetCom", "ToolBar_SearchBoxWatermarkText", Nothing)
        ' The grid's own toolbar tooltips and its error tooltip for a rejected value are
        ' localized, each under its own key.
        ApplicationPropertyGrid.SystemText.CategorizeToolbarTooltip = MdiController.GetLocalizedText("frmSetCom", "CategorizeToolbarTooltip", Nothing)
        ApplicationPropertyGrid.SystemText.AlphabeticalToolbarTooltip = MdiController.GetLocalizedText("frmSetCom", "AlphabeticalToolbarTooltip", Nothing)
        ApplicationPropertyGrid.SystemText.ErrorSettingPropertyValueTooltip = MdiController.GetLocalizedText("frmSetCom", "ErrorSettingPropertyValueTooltip", Nothing)

        'popola elenco possibile default opening method
        Dim DefaultOpeningMethod As New List(Of String)
        ' The order matters: entries 0, 1 and 2 line up with the DisplayState.MinHeight codes 0, 1
        ' and 2 used to load and save RestoreSoftwarePotDefaultValueAfterStore.
        DefaultOpeningMethod.Add(MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValue_Disabled", Nothing))
        DefaultOpeningMethod.Add(MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValueAndDisablePot", Nothing))
        DefaultOpeningMethod.Add(MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValueAndDoNotDisablePot", Nothing))
        ' The list is stored on DisplayState rather than kept local. Its texts are the same
        ' strings the change handler compares when turning a choice back into a code.
        DisplayState.RestoreSoftwarePotDefalutValueList = DefaultOpeningMethod

        'popola elenco possibile openingmodeset
        Dim OpeningModeList As New List(Of String)
        ' The first text corresponds to DisplayOpeningMode.MDIChild and the second to Float, and
        ' the change handler maps them back the same way.
        OpeningModeList.Add(MdiController.GetLocalizedText("frmSetCom", "DisplayOpensAsMDIChild", Nothing))
        OpeningModeList.Add(MdiController.GetLocalizedText("frmSetCom", "DisplayOpensAsFloatingWindow", Nothing))
        DisplayState.WarningMessages = OpeningModeList

        'popola elenco possibile default area display deviceset
        Dim FixedAreaDisplayList As New List(Of String)
        ' The list holds Right and then Bottom. FixedAreaPosition.None can only be set through a
        ' separate FixedAreaDisplays_Disabled text that the change handler checks.
        FixedAreaDisplayList.Add(MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Right", Nothing))
        FixedAreaDisplayList.Add(MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Bottom", Nothing))
        DisplayState.HistoryItems = FixedAreaDisplayList


        'popolo la proprietà grid
        Dim myCustomObj As New CustomClass

        'OPENING METHOD option
        Dim bOpt As New DevComponents.DotNetBar.PropertySettings("DefaultOpeningMethod")
        ' The localization key can differ from the property name (as with
        ' DynamicChangeSliderEnabled below); only the key decides which _OPTION and _HINT texts
        ' are shown.
        PrepareProperty(bOpt, "frmSetCom", "DefaultOpeningMethod")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Display_CATEGORY", Nothing)
        ' The enum value is turned into its localized choice text. A DisplayMode that is neither
        ' MDIChild nor Float matches no case, and the property keeps CustomClass's own default.
        Select Case DisplayState.DisplayMode
            Case DisplayState.DisplayOpeningMode.MDIChild
                myCustomObj.DefaultOpeningMethod = MdiController.GetLocalizedText("frmSetCom", "DisplayOpensAsMDIChild", Nothing)
            Case DisplayState.DisplayOpeningMode.Float
                myCustomObj.DefaultOpeningMethod = MdiController.GetLocalizedText("frmSetCom", "DisplayOpensAsFloatingWindow", Nothing)
        End Select

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'FIXEDAREADISPLAYS option
        bOpt = New DevComponents.DotNetBar.PropertySettings("FixedAreaDisplays")
        PrepareProperty(bOpt, "frmSetCom", "FixedAreaDisplays")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Display_CATEGORY", Nothing)
        ' Position None, or any other value, matches neither case, so the FixedAreaDisplays
        ' property keeps its default text.
        Select Case DisplayState.ViewMode
            Case DisplayState.FixedAreaPosition.Bottom
                myCustomObj.FixedAreaDisplays = MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Bottom", Nothing)
            Case DisplayState.FixedAreaPosition.Right
                myCustomObj.FixedAreaDisplays = MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Right", Nothing)
        End Select

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        ' This is set after Add on the same object, so it still applies to the row just added. The
        ' FixedAreaDisplays row is visible only while MdiController.IsTransferBusy is True when
        ' the form loads.
        bOpt.Visible = MdiController.IsTransferBusy

        'RestoreSoftwarePotDefaultValueAfterStore
        bOpt = New DevComponents.DotNetBar.PropertySettings("RestoreSoftwarePotDefaultValueAfterStore")
        PrepareProperty(bOpt, "frmSetCom", "RestoreSoftwarePotDefaultValueAfterStore")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "SoftwareKnobs_CATEGORY", Nothing)
        ' MinHeight holds a code from 0 to 2 for this option. For example, code 1 shows the
        ' RestoreSoftwarePotDefalutValueAndDisablePot text. Any other code matches no case, and
        ' the property keeps its default.
        Select Case DisplayState.MinHeight
            Case 0
                myCustomObj.RestoreSoftwarePotDefaultValueAfterStore = MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValue_Disabled", Nothing)
            Case 1
                myCustomObj.RestoreSoftwarePotDefaultValueAfterStore = MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValueAndDisablePot", Nothing)
            Case 2
                myCustomObj.RestoreSoftwarePotDefaultValueAfterStore = MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValueAndDoNotDisablePot", Nothing)
        End Select

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'PotSideGridColumnCount
        bOpt = New DevComponents.DotNetBar.PropertySettings("PotSideGridColumnCount")
        PrepareProperty(bOpt, "frmSetCom", "PotSideGridColumnCount")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Knobs_CATEGORY", Nothing)
        ' The integer is copied as it is. The change handler writes it back only when the edited
        ' value differs.
        myCustomObj.PotSideGridColumnCount = DisplayState.PotSideGridColumnCount

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'Learn functions
        bOpt = New DevComponents.DotNetBar.PropertySettings("LearnFunctionsEnable")
        PrepareProperty(bOpt, "frmSetCom", "LearnFunctionsEnable")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Learn_CATEGORY", Nothing)
        ' All boolean rows share one converter, which may replace the displayed True/False text
        ' depending on the language; see Bool_ConvertSettingValueToString.
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' The option is stored as an integer flag, and only ZoomLevel = 1 reads as enabled, so 0,
        ' 2 or -1 all show False. The change handler writes back only 1 or 0.
        myCustomObj.LearnFunctionsEnable = (DisplayState.ZoomLevel = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'DynamicChangeSliderEnable
        bOpt = New DevComponents.DotNetBar.PropertySettings("DynamicChangeSliderEnable")
        ' The property name is DynamicChangeSliderEnable, but the localization key is
        ' DynamicChangeSliderEnabled; the two are independent.
        PrepareProperty(bOpt, "frmSetCom", "DynamicChangeSliderEnabled")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "DynamicChange_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' The same 1-means-on flag rule applies, here with DisplayState.BaseDelay.
        myCustomObj.DynamicChangeSliderEnable = (DisplayState.BaseDelay = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'ImmediatelyApplySliderChange
        bOpt = New DevComponents.DotNetBar.PropertySettings("ImmediatelyApplySliderChange")
        ' The display name and hint come from this long localization key, not from the property
        ' name.
        PrepareProperty(bOpt, "frmSetCom", "MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "DynamicChange_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        myCustomObj.ImmediatelyApplySliderChange = (DisplayState.ItemsPerPage = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'MaximumPercentageDifferenceBetweenCurrentAndTheNewValue
        bOpt = New DevComponents.DotNetBar.PropertySettings("MaximumPercentageDifferenceBetweenCurrentAndTheNewValue")
        PrepareProperty(bOpt, "frmSetCom", "MaxStepBetweenCurrentValueAndNewValue")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "DynamicChange_CATEGORY", Nothing)
        ' The integer is taken directly from ScrollOffset without a range check, and edits are
        ' written back the same way.
        myCustomObj.MaximumPercentageDifferenceBetweenCurrentAndTheNewValue = DisplayState.ScrollOffset

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'communication
        bOpt = New DevComponents.DotNetBar.PropertySettings("AsynchronousCommunication")
        PrepareProperty(bOpt, "frmSetCom", "AsynchronousCommunication")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Communication_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' This option and the two logging options below read Boolean fields of BitSequenceHelper
        ' directly instead of integer flags. They are saved through AppSettings.SetGeneralSetting
        ' instead of DeviceXmlStore.
        myCustomObj.AsynchronousCommunication = BitSequenceHelper.IsBusyCheckEnabled

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'Logger
        bOpt = New DevComponents.DotNetBar.PropertySettings("CustomLogFileName")
        PrepareProperty(bOpt, "frmSetCom", "CustomLogFileName")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Logger_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' The CustomLogFileName row shows and edits BitSequenceHelper.IsAlarmEnabled.
        myCustomObj.CustomLogFileName = BitSequenceHelper.IsAlarmEnabled

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'Task123 Modifica Log compressioni e decompressioni
        bOpt = New DevComponents.DotNetBar.PropertySettings("RemoveDuplicateChannelsFromLog")
        PrepareProperty(bOpt, "frmSetCom", "RemoveDuplicateChannelsFromLogFile")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Logger_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' The RemoveDuplicateChannelsFromLog row shows and edits
        ' BitSequenceHelper.bRemoveDuplicateChannelsFromRecording.
        myCustomObj.RemoveDuplicateChannelsFromLog = BitSequenceHelper.bRemoveDuplicateChannelsFromRecording

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'bln_QuickPropertyAccess

        bOpt = New DevComponents.DotNetBar.PropertySettings("QuickPropertyAccess")
        PrepareProperty(bOpt, "frmSetCom", "QuickPropertyAccess")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Edit_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' Integer flag DisplayState.CurrentPage, where 1 means enabled.
        myCustomObj.QuickPropertyAccess = (DisplayState.CurrentPage = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings
        bOpt = New DevComponents.DotNetBar.PropertySettings("AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings")
        PrepareProperty(bOpt, "frmSetCom", "AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Edit_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' Integer flag DisplayState.PageCount, where 1 means enabled.
        myCustomObj.AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings = (DisplayState.PageCount = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'bln_DockedTabsEnable

        Dim bln_CaricatoAlmenoUnaVirtualDisplay As Boolean = False
        ' The loops run up to UBound, so an empty FormStates array (UBound of -1) skips them.
        For variabile = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(variabile).Loaded Then
                bln_CaricatoAlmenoUnaVirtualDisplay = True
                Exit For
            End If
        Next
        Dim bln_CaricatoAlmenoUnaVirtualDisplayNonASpalla As Boolean = False
        ' This loop looks for a loaded form state whose DisplayForms entry at the same index is
        ' not active. If the index is past the end of DisplayForms, or DisplayForms is Nothing,
        ' the entry counts as not active. For example, three FormStates and two DisplayForms, with
        ' only entry 2 loaded, give True.
        For variabile = 0 To UBound(DisplayState.FormStates)
            Dim bln_Spalla As Boolean = False
            If DisplayState.DisplayForms IsNot Nothing Then
                If variabile < DisplayState.DisplayForms.Count() Then
                    bln_Spalla = DisplayState.DisplayForms(variabile).IsActive
                End If
            End If
            If DisplayState.FormStates(variabile).Loaded And bln_Spalla = False Then
                bln_CaricatoAlmenoUnaVirtualDisplayNonASpalla = True
                Exit For
            End If
        Next

        bOpt = New DevComponents.DotNetBar.PropertySettings("DockedTabsEnable")
        PrepareProperty(bOpt, "frmSetCom", "DockedDisplays")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Display_CATEGORY", Nothing)
        ' If any such display is loaded, the DockedTabsEnable row is read-only, so docking cannot
        ' be switched while one is open.
        bOpt.ReadOnly = bln_CaricatoAlmenoUnaVirtualDisplayNonASpalla
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' Integer flag DisplayState.RefreshCounter, where 1 means docked tabs are enabled.
        myCustomObj.DockedTabsEnable = (DisplayState.RefreshCounter = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'bln_DisplayPreview

        bOpt = New DevComponents.DotNetBar.PropertySettings("ShowDisplayPreview")
        PrepareProperty(bOpt, "frmSetCom", "DisplayPreview")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "DisplayPreview_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' This flag lives on CalibrationWindowLoader.DebugLevel, not on DisplayState, and 1 means
        ' the preview is shown.
        myCustomObj.ShowDisplayPreview = (CalibrationWindowLoader.DebugLevel = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)


        bOpt = New DevComponents.DotNetBar.PropertySettings("PreviewSize")
        PrepareProperty(bOpt, "frmSetCom", "PreviewSize")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "DisplayPreview_CATEGORY", Nothing)
        ' CalibrationWindowLoader.Height is used as the preview size. The change handler saves it
        ' as text under DisplayPreviewImage / MaxSize.
        myCustomObj.PreviewSize = CalibrationWindowLoader.Height

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'ShowAllCalibrationArrayBreakPoints
        bOpt = New DevComponents.DotNetBar.PropertySettings("ShowAllCalibrationArrayBreakPoints")
        PrepareProperty(bOpt, "frmSetCom", "ShowAllCalibrationArrayBreakPoints")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "CalibrationArray_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' Integer flag DisplayState.SelectedCount. Changing it later also triggers breakpoint
        ' verification and a notification.
        myCustomObj.ShowAllCalibrationArrayBreakPoints = (DisplayState.SelectedCount = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'gest_Editor_Dynamic_Edit_Point
        bOpt = New DevComponents.DotNetBar.PropertySettings("EditPointAutomaticallyFollowsTheWorkingPoint")
        PrepareProperty(bOpt, "frmSetCom", "EditPointAutomaticallyFollowsTheWorkingPoint")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "CalibrationArray_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' Integer flag DisplayState.TickCount, where 1 means the edit point follows the working
        ' point.
        myCustomObj.EditPointAutomaticallyFollowsTheWorkingPoint = (DisplayState.TickCount = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'bln_ConfirmCalibrationArrayChange_Online
        bOpt = New DevComponents.DotNetBar.PropertySettings("UseF8ToConfirmChanges")
        PrepareProperty(bOpt, "frmSetCom", "UseF8ToConfirmChanges")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "CalibrationArray_CATEGORY", Nothing)
        AddHandler bOpt.ConvertPropertyValueToString, AddressOf Bool_ConvertSettingValueToString
        ' Integer flag DisplayState.MinWidth, where 1 means F8 confirmation is used.
        myCustomObj.UseF8ToConfirmChanges = (DisplayState.MinWidth = 1)

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)


        'ExternalKnobCommunicationType
        bOpt = New DevComponents.DotNetBar.PropertySettings("ExternalKnobCommunicationType")
        PrepareProperty(bOpt, "frmSetCom", "ExternalKnobCommunicationType")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobs_CATEGORY", Nothing)
        ' ConnectionMode 0 shows the RS232 text, and any other value shows the TCP/IP text. This
        ' matches the change handler, which writes 0 for the RS232 text and 1 for anything else.
        If DeviceLinkModule.ConnectionMode = 0 Then
            myCustomObj.ExternalKnobCommunicationType = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobCommunicationType_RS232_OPTION", Nothing)
        Else
            myCustomObj.ExternalKnobCommunicationType = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobCommunicationType_TCPIP_OPTION", Nothing)
        End If
        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'COMPortName

        bOpt = New DevComponents.DotNetBar.PropertySettings("COMPortName")
        PrepareProperty(bOpt, "frmSetCom", "COMPortName")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobs_CATEGORY", Nothing)

        'porta di comunicazione con il pannello sin.
        Integer.TryParse(MdiController.AppSettings.GetGeneralSetting("SerialPortAddress", "0").settingValue, DisplayState.ColumnWidth)

        ' The property stays empty unless a serial port with the matching name is present right
        ' now, so a saved port that is not currently available shows blank.
        myCustomObj.COMPortName = ""
        If (DisplayState.ColumnWidth > -1) Then
            For Each dev As String In My.Computer.Ports.SerialPortNames
                ' Str puts a leading space before positive numbers, so Trim is needed. For
                ' example, index 2 builds "COM3", which must exactly match a name from
                ' SerialPortNames, case included.
                If dev = "COM" & Trim(Str(DisplayState.ColumnWidth + 1)) Then
                    myCustomObj.COMPortName = dev
                    Exit For
                End If
            Next
        End If

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'COMPortBaudRate

        bOpt = New DevComponents.DotNetBar.PropertySettings("COMPortBaudrate")
        PrepareProperty(bOpt, "frmSetCom", "COMPortBaudrate")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobs_CATEGORY", Nothing)

        'porta di comunicazione con il pannello sin.
        Integer.TryParse(MdiController.AppSettings.GetGeneralSetting("SerialPortBaudRate", "0").settingValue, DisplayState.RowHeight)

        ' The empty assignment is always overwritten by one of the two branches below.
        myCustomObj.COMPortBaudrate = ""
        If DisplayState.RowHeight = 0 Then
            myCustomObj.COMPortBaudrate = "9600"
        Else
            myCustomObj.COMPortBaudrate = "19200"
        End If
        ApplicationPropertyGrid.PropertySettings.Add(bOpt)


        'TCPIP portname

        'porta di comunicazione con il pannello sin.
        Try
            ' Val reads the leading numeric part of the stored text and returns 0 for text that is
            ' not a number. Such a value then fails the range check below rather than reaching the
            ' Catch.
            DeviceLinkModule.TcpPort = CInt(Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager,
                                                                                                    MdiController.CurrentAlterDeviceMode,
                                                                                                    AppUtilities.LastStatusText,
                                                                                                    "ExternalKnobs",
                                                                                                    "Port", False)))
        Catch ex As Exception
            ' Any exception while reading or converting falls back to port 2020 without saving it.
            ' The range check below then passes, so the fallback is not written to the store.
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            DeviceLinkModule.TcpPort = 2020
        End Try
        ' A port outside 1024 to 49151 is replaced by 2020 and saved at once, before the user
        ' changes anything. For example, a stored 80 becomes 2020 on disk.
        If DeviceLinkModule.TcpPort < 1024 Or
            DeviceLinkModule.TcpPort > 49151 Then
            DeviceLinkModule.TcpPort = 2020
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager,
                    MdiController.CurrentAlterDeviceMode,
                    AppUtilities.LastStatusText,
                        "ExternalKnobs",
                        "Port",
                        DeviceLinkModule.TcpPort, False, False)
        End If
        bOpt = New DevComponents.DotNetBar.PropertySettings("TCPIPPort")
        PrepareProperty(bOpt, "frmSetCom", "TCPIPPort")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobs_CATEGORY", Nothing)

        ' The grid shows the port after any correction made above.
        myCustomObj.TCPIPPort = DeviceLinkModule.TcpPort

        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        'DEFAULT FONT
        bOpt = New DevComponents.DotNetBar.PropertySettings("DefaultFont")
        PrepareProperty(bOpt, "frmSetCom", "DefaultFont")
        bOpt.Category = MdiController.GetLocalizedText("frmSetCom", "Look_CATEGORY", Nothing)

        ' The current display font object is handed to the grid. Edits come back through the
        ' DefaultFont branch of the change handler.
        myCustomObj.DefaultFont = DisplayState.DisplayFont
        ApplicationPropertyGrid.PropertySettings.Add(bOpt)

        ' The handler is attached last, after every initial assignment above, so filling the grid
        ' saves nothing. Every later edit in the grid arrives through this single handler.
        AddHandler myCustomObj.PropertyChanged, AddressOf CustomObjectPropertyChanged
        'set property grid value
        ApplicationPropertyGrid.SelectedObject = myCustomObj
    End Sub
    ''' <summary>
    ''' The display name is the NomeProprieta_OPTION text. The description is the NomeProprieta_HINT
    ''' text, or the display name when the hint is empty.
    ''' </summary>
    Private Sub PrepareProperty(ByVal bOpt As PropertySettings, NomeFormEle As String, NomeProprieta As String)
        bOpt.DisplayName = MdiController.GetLocalizedText(NomeFormEle, NomeProprieta & "_OPTION", Nothing)
        bOpt.Description = PrepareHintText(MdiController.GetLocalizedText(NomeFormEle, NomeProprieta & "_HINT", Nothing), MdiController.GetLocalizedText(NomeFormEle, NomeProprieta & "_OPTION", Nothing))
    End Sub

    ''' <summary>
    ''' Returns s1, or s2 when s1 is empty, then turns each literal two-character \n sequence into
    ''' Environment.NewLine. For example, "Line A\nLine B" splits into two parts and is rejoined
    ''' with a real line break.
    ''' </summary>
    Private Function PrepareHintText(s1 As String, s2 As String) As String
        Dim ss1 As String
        If s1 <> "" Then
            ss1 = s1
        Else
            ss1 = s2
        End If
        'CONVERTO LE SEQUENZA DI ESCAPE \n nellla stringa CHR
        Dim sVett() As String = Split(ss1, "\n")
        ' Without any \n, Split returns a single element and the text is returned unchanged, so
        ' the Join is skipped.
        If sVett.Length > 1 Then
            ss1 = Join(sVett, Environment.NewLine)
        End If
        Return ss1
    End Function

    ''' <summary>
    ''' Only when LanguageIndex is 0 are boolean rows shown as Vero or Falso and marked as
    ''' converted. For any other language IsConverted stays unset, and the grid shows its own text
    ''' for the value.
    ''' </summary>
    Private Sub Bool_ConvertSettingValueToString(ByVal sender As Object, ByVal e As ConvertValueEventArgs)
        If DisplayState.LanguageIndex = 0 Then
            If Convert.ToBoolean(e.TypedValue) Then
                e.StringValue = "Vero"
                e.IsConverted = True
            Else
                e.StringValue = "Falso"
                e.IsConverted = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised by the bound CustomClass instance after a grid edit. Each branch reads the new value
    ''' by name from SelectedObject through TypeDescriptor, updates the shared field and saves it.
    ''' Most boolean and integer branches save only when the value changed, while the font,
    ''' text-choice and port branches save on every edit.
    ''' </summary>
    Private Sub CustomObjectPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        Select Case e.PropertyName

            Case "DefaultFont"
                ' The font is read from the grid object, stored in DisplayState, and saved as text
                ' from AppLevelECTSetting.FontToString under Look / DefaultFont.
                DisplayState.DisplayFont = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)
                Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager,
                                                    MdiController.CurrentAlterDeviceMode,
                                                    AppUtilities.LastStatusText,
                                                    "Look",
                                                    "DefaultFont",
                                                    AppLevelECTSetting.FontToString(DisplayState.DisplayFont), False, False)

            Case "LearnFunctionsEnable"
                ' GetValue returns Object, which is converted implicitly to Boolean here.
                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                ' The comparison uses the 1-means-on reading. For example, a stored 2 with the box
                ' unticked counts as unchanged, so the 2 is left as it is and nothing is saved.
                If state <> (DisplayState.ZoomLevel = 1) Then
                    If state = True Then
                        DisplayState.ZoomLevel = 1
                    Else
                        DisplayState.ZoomLevel = 0
                    End If
                    ' Saved as integer 1 or 0 under section Learn, key Enabled.
                    Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Learn", "Enabled", DisplayState.ZoomLevel, False, False)

                End If

            Case "DynamicChangeSliderEnable"
                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.BaseDelay = 1) Then
                    If state = True Then
                        DisplayState.BaseDelay = 1
                    Else
                        DisplayState.BaseDelay = 0
                    End If
                    ' Saved under section ValueSlider, key Enabled.
                    Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "ValueSlider", "Enabled", DisplayState.BaseDelay, False, False)
                End If
            Case "ImmediatelyApplySliderChange"
                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.ItemsPerPage = 1) Then
                    If state = True Then
                        DisplayState.ItemsPerPage = 1
                    Else
                        DisplayState.ItemsPerPage = 0
                    End If
                    ' Saved under a section named after the full sentence, key Enabled.
                    Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "MouseOrSliderDrivenChangesToAValueInTheEditBoxAreAppliedImmediately", "Enabled", DisplayState.ItemsPerPage, False, False)
                End If

            Case "MaximumPercentageDifferenceBetweenCurrentAndTheNewValue"

                ' The edited value is converted with CInt and stored without any bounds.
                Dim state As Integer = CInt(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                If state <> DisplayState.ScrollOffset Then
                    DisplayState.ScrollOffset = state
                    Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "SliderValueMaxChangeStep", "Value", DisplayState.ScrollOffset, False, False)
                End If

            Case "RestoreSoftwarePotDefaultValueAfterStore"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' The text is trimmed before the comparison, so the localized texts must match
                ' exactly apart from surrounding spaces.
                state = state.Trim

                ' Text to code: Disabled gives 0, AndDisablePot gives 1, AndDoNotDisablePot gives
                ' 2. A text that matches none leaves MinHeight unchanged, but it is still saved
                ' below.
                If state = MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValue_Disabled", Nothing) Then
                    DisplayState.MinHeight = 0
                ElseIf state = MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValueAndDisablePot", Nothing) Then
                    DisplayState.MinHeight = 1
                ElseIf state = MdiController.GetLocalizedText("frmSetCom", "RestoreSoftwarePotDefalutValueAndDoNotDisablePot", Nothing) Then
                    DisplayState.MinHeight = 2
                End If

                Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "RestoreSoftwarePotDefaultValueAfterStore", "Enabled", DisplayState.MinHeight, False, False)

            Case "FixedAreaDisplays"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                state = state.Trim

                ' The Disabled text maps to None, and the Right and Bottom texts to their
                ' positions. An unmatched text keeps the previous ViewMode, which is still saved.
                If state = MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Disabled", Nothing) Then
                    DisplayState.ViewMode = DisplayState.FixedAreaPosition.None
                ElseIf state = MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Right", Nothing) Then
                    DisplayState.ViewMode = DisplayState.FixedAreaPosition.Right
                ElseIf state = MdiController.GetLocalizedText("frmSetCom", "FixedAreaDisplays_Bottom", Nothing) Then
                    DisplayState.ViewMode = DisplayState.FixedAreaPosition.Bottom
                End If

                ' The enum is saved as its integer value under Display / FixedAreaDisplays.
                Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Display", "FixedAreaDisplays", CInt(DisplayState.ViewMode), False, False)
            Case "DefaultOpeningMethod"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                state = state.Trim

                ' An unmatched text keeps the previous DisplayMode, which is still saved as its
                ' integer value.
                If state = MdiController.GetLocalizedText("frmSetCom", "DisplayOpensAsMDIChild", Nothing) Then
                    DisplayState.DisplayMode = DisplayState.DisplayOpeningMode.MDIChild
                ElseIf state = MdiController.GetLocalizedText("frmSetCom", "DisplayOpensAsFloatingWindow", Nothing) Then
                    DisplayState.DisplayMode = DisplayState.DisplayOpeningMode.Float
                End If

                Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Display", "DefaultOpeningMethod", CInt(DisplayState.DisplayMode), False, False)

            Case "PotSideGridColumnCount"

                ' The integer is written back and saved only when it differs from
                ' DisplayState.PotSideGridColumnCount.
                Dim state As Integer = CInt(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                If state <> DisplayState.PotSideGridColumnCount Then
                    DisplayState.PotSideGridColumnCount = state
                    Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Pot", "SideGridColumnCount", DisplayState.PotSideGridColumnCount, False, False)
                End If

            Case "AsynchronousCommunication"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                ' The Boolean field is the state itself. The setting is written as
                ' Boolean.TrueString or Boolean.FalseString under the key Async.
                If state <> BitSequenceHelper.IsBusyCheckEnabled Then
                    BitSequenceHelper.IsBusyCheckEnabled = state
                    If BitSequenceHelper.IsBusyCheckEnabled Then
                        MdiController.AppSettings.SetGeneralSetting("Async", New AppLevelECTSetting(Boolean.TrueString))
                    Else
                        MdiController.AppSettings.SetGeneralSetting("Async", New AppLevelECTSetting(Boolean.FalseString))
                    End If
                End If

            Case "CustomLogFileName"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                ' Saved under a general setting key with the same name as the property.
                If state <> BitSequenceHelper.IsAlarmEnabled Then
                    BitSequenceHelper.IsAlarmEnabled = state
                    If BitSequenceHelper.IsAlarmEnabled Then
                        MdiController.AppSettings.SetGeneralSetting("CustomLogFileName", New AppLevelECTSetting(Boolean.TrueString))
                    Else
                        MdiController.AppSettings.SetGeneralSetting("CustomLogFileName", New AppLevelECTSetting(Boolean.FalseString))
                    End If
                End If
            Case "RemoveDuplicateChannelsFromLog"
                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)
                ' Saved under RemoveDuplicateChannelsFromRecording, not under the grid property's
                ' name.
                If state <> BitSequenceHelper.bRemoveDuplicateChannelsFromRecording Then
                    BitSequenceHelper.bRemoveDuplicateChannelsFromRecording = state
                    If BitSequenceHelper.bRemoveDuplicateChannelsFromRecording Then
                        MdiController.AppSettings.SetGeneralSetting("RemoveDuplicateChannelsFromRecording", New AppLevelECTSetting(Boolean.TrueString))
                    Else
                        MdiController.AppSettings.SetGeneralSetting("RemoveDuplicateChannelsFromRecording", New AppLevelECTSetting(Boolean.FalseString))
                    End If
                End If
            Case "QuickPropertyAccess"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                ' Same flag pattern as above: the flag becomes 1 or 0, saved under
                ' QuickPropertyAccess / Enabled.
                If state <> (DisplayState.CurrentPage = 1) Then

                    If state = True Then
                        DisplayState.CurrentPage = 1
                    Else
                        DisplayState.CurrentPage = 0
                    End If
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "QuickPropertyAccess", "Enabled", DisplayState.CurrentPage, False, False)
                End If

            Case "AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.PageCount = 1) Then

                    If state = True Then
                        DisplayState.PageCount = 1
                    Else
                        DisplayState.PageCount = 0
                    End If
                    ' Saved under the DefaultDatabaseSynchronizationMode section, whose name
                    ' differs from the property name.
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "DefaultDatabaseSynchronizationMode", "Enabled", DisplayState.PageCount, False, False)
                End If
            Case "DockedTabsEnable"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.RefreshCounter = 1) Then

                    If state = True Then
                        DisplayState.RefreshCounter = 1
                    Else
                        DisplayState.RefreshCounter = 0
                    End If
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "DockedTabs", "Enabled", DisplayState.RefreshCounter, False, False)
                    ' The pages are rearranged right after the save, so the new docking setting
                    ' takes effect at once.
                    MainModule.ArrangePages()
                End If

            Case "ShowDisplayPreview"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                ' This flag is on CalibrationWindowLoader rather than DisplayState, saved under
                ' DisplayPreviewImage / Enabled.
                If state <> (CalibrationWindowLoader.DebugLevel = 1) Then

                    If state = True Then
                        CalibrationWindowLoader.DebugLevel = 1
                    Else
                        CalibrationWindowLoader.DebugLevel = 0
                    End If
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "DisplayPreviewImage", "Enabled", CalibrationWindowLoader.DebugLevel, False, False)
                End If

            Case "PreviewSize"

                Dim state As Integer = CInt(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                If state <> CalibrationWindowLoader.Height Then
                    CalibrationWindowLoader.Height = state
                    ' Saved as trimmed text of the number, because Str adds a leading space before
                    ' positive values.
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "DisplayPreviewImage", "MaxSize", Trim(Str(CalibrationWindowLoader.Height)), False, False)
                End If


            Case "ShowAllCalibrationArrayBreakPoints"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.SelectedCount = 1) Then
                    If state = True Then
                        DisplayState.SelectedCount = 1
                    Else
                        DisplayState.SelectedCount = 0
                    End If
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "EditorShowAllBP", "Enabled", DisplayState.SelectedCount, False, False)
                    ' After saving, the calibration breakpoints are checked again and open windows
                    ' are notified so they can show the new visibility.
                    Call MdiController.VerifyCalibrationBp()
                    Call WindowMessageNotifier.NotifyBreakPointVisibilityChanged()
                End If

            Case "EditPointAutomaticallyFollowsTheWorkingPoint"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.TickCount = 1) Then
                    If state = True Then
                        DisplayState.TickCount = 1
                    Else
                        DisplayState.TickCount = 0
                    End If
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Editor_Dynamic_Edit_Point", "Enabled", DisplayState.TickCount, False, False)
                    ' Open windows are notified so the dynamic edit point behaviour changes right
                    ' away.
                    Call WindowMessageNotifier.NotifyDynamicEditPointChanged()
                End If

            Case "UseF8ToConfirmChanges"

                Dim state As Boolean = TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject)

                If state <> (DisplayState.MinWidth = 1) Then
                    If state = True Then
                        DisplayState.MinWidth = 1
                    Else
                        DisplayState.MinWidth = 0
                    End If
                    MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "ConfirmCalibrationArrayChange_Online", "Enabled", DisplayState.MinWidth, False, False)
                    ' Windows are notified and calibration controls refreshed, so the F8
                    ' confirmation setting applies without reopening them.
                    Call WindowMessageNotifier.NotifyConfirmationsChanged()
                    Call MdiController.RefreshCalibrationControls()

                End If

            Case "ExternalKnobCommunicationType"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                ' Any text other than the RS232 option selects mode 1. InterfaceActive is set True
                ' and the type is saved on every edit, even when it did not change.
                If state = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobCommunicationType_RS232_OPTION", Nothing) Then
                    DeviceLinkModule.ConnectionMode = 0
                Else
                    DeviceLinkModule.ConnectionMode = 1
                End If
                DeviceLinkModule.InterfaceActive = True
                Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "ExternalKnobs", "Type", DeviceLinkModule.ConnectionMode, False, False)

            Case "COMPortName"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                Dim tr As String
                Dim pos_ok_start As Integer
                Dim pos_ok_end As Integer
                Dim tr_vla As Integer

                If state <> "" Then
                    tr = ""
                    ' Appending @ gives a closing delimiter, so the part after COM can be cut out.
                    ' For example, "COM3" becomes "COM3@", which yields "3" and is stored as index
                    ' 2. Matching ignores case.
                    Call EstrapolaStringaFraDelimitatori(1, state & "@", "COM", "@", tr, pos_ok_start, pos_ok_end, StringComparison.OrdinalIgnoreCase)
                    If tr <> "" Then
                        tr_vla = -1
                        ' If the extracted part is not an integer, ColumnWidth keeps its previous
                        ' value, and that value is still saved below.
                        If Integer.TryParse(tr, tr_vla) Then
                            DisplayState.ColumnWidth = tr_vla - 1
                        End If
                    End If
                Else
                    ' A blank port name stores -1, which the load code treats as no port through
                    ' its greater-than -1 test.
                    DisplayState.ColumnWidth = -1
                End If
                ' The index is saved as text under SerialPortAddress, which the load code parses
                ' back with Integer.TryParse.
                MdiController.AppSettings.SetGeneralSetting("SerialPortAddress", New AppLevelECTSetting(DisplayState.ColumnWidth.ToString()))

            Case "COMPortBaudrate"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                ' Only the exact text 9600 gives code 0. Anything else, including 19200, gives
                ' code 1.
                If state = "9600" Then
                    DisplayState.RowHeight = 0
                Else
                    DisplayState.RowHeight = 1 '"19200"
                End If
                MdiController.AppSettings.SetGeneralSetting("SerialPortBaudRate", New AppLevelECTSetting(DisplayState.RowHeight.ToString()))

            Case "TCPIPPort"

                Dim state As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))

                Dim v As Integer
                ' Text that is not a number is ignored. A parsed number is stored and saved
                ' without the 1024 to 49151 check used on load, so a port outside that range is
                ' replaced by 2020 the next time the form opens.
                If Integer.TryParse(state, v) Then
                    DeviceLinkModule.TcpPort = v
                    Call MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "ExternalKnobs", "Port", DeviceLinkModule.TcpPort, False, False)
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Escape closes the form, and every other key is ignored.
    ''' </summary>
    Private Sub frmSetCom_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
        End Select
    End Sub
End Class
End Namespace
