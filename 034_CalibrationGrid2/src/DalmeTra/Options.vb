' Shows the application's Boolean and key-field options in a DotNetBar property grid. When the
' user edits a value, it is written back to shared application state and saved to the device XML
' store. On load, each option gets a PropertySettings row with localized name, hint and category.
' Each matching property on a CustomClass instance is then seeded from ApplicationState or
' CalibrationGridModule. The PropertyChanged handler is attached only after seeding and just
' before the object is bound to the grid, so only later user edits reach the store. Each edit
' updates the shared field, persists it and, for some options, tells CalibrationBridge so open
' displays can refresh.
Imports LandaVik.LorneNex
Imports LandaVik.ECTDeviceFunctions
Imports ECTBaseClassLibrary.Calibration
Imports ECTBaseClassLibrary.Calibration.Communication
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.ComponentFactory
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.Editors
Imports GallaNor.MathModule
Imports RemoteDeviceManagementInterface
Imports System.ComponentModel
Imports App.State
Imports App.Data
Imports App.Menus
Imports App.Security
Imports BpGridLayout
Imports CalibrationGrid2
Imports CalibrationMessaging
Imports DeviceHelpers

Namespace DalmeTra
''' <summary>
''' Options dialog form. Its grid rows and its CustomClass object are rebuilt on every Load, and the
''' handlers below dispatch on the property names registered there.
''' </summary>
Public Class Options

    Public Sub New()
        InitializeComponent()
        ' The size read here is the designer size set by InitializeComponent, so scaling must come
        ' after that call.
        Dim formSize As System.Drawing.Size = Me.Size
        ' Each dimension is multiplied by its own scale factor and rounded with CInt (banker's
        ' rounding). For example, a width of 301 at ScaleX 1.5 gives 451.5, which becomes 452.
        Me.Size = New System.Drawing.Size(CInt(formSize.Width * ApplicationState.ScaleX), CInt(formSize.Height * ApplicationState.ScaleY))
    End Sub

    ''' <summary>
    ''' Fills a row's display name and tooltip from the localized menu text for pSection. The name
    ''' comes from pKey &amp; "_OPTION" and the tooltip from pKey &amp; "_HINT". pKey need not match
    ''' the row's property name, as with EditBpFollowsWorkingBp, which uses
    ''' EDIT_POINT_WORKING_POINT.
    ''' </summary>
    Private Sub InitializeConfiguration(ByVal PodSetings As PropertySettings, ByVal pSection As String, Optional ByVal pKey As String = "")
        ' With the default empty pKey the lookup key is just "_OPTION".
        PodSetings.DisplayName = MenuTextHelper.GetMenuItemText(pSection, pKey & "_OPTION", Nothing)
        ' The option text is passed as the fallback, so a row with no hint text shows its own
        ' display name as the tooltip.
        PodSetings.Description = MultilineTooltipTextFilter(MenuTextHelper.GetMenuItemText(pSection, pKey & "_HINT", Nothing), MenuTextHelper.GetMenuItemText(pSection, pKey & "_OPTION", Nothing))
    End Sub

    ''' <summary>
    ''' Picks the tooltip text, or the default when it is empty, then turns literal backslash-n
    ''' markers into real line breaks.
    ''' </summary>
    Private Function MultilineTooltipTextFilter(ByVal pTooltipText As String, ByVal pDefault As String) As String
        Dim _ritorno As String
        ' In Visual Basic a Nothing string compares equal to "", so a missing hint also falls back
        ' to pDefault.
        If pTooltipText = "" Then
            _ritorno = pDefault
        Else
            _ritorno = pTooltipText
        End If

        'multiline tooltip description
        Dim RowString As String() = Split(_ritorno, "\n")
        ' Split looks for the two characters backslash and n, because Visual Basic string literals
        ' have no escape sequences. "Line one\nLine two" splits into two rows and is rejoined with
        ' Environment.NewLine. Text without the marker yields one row and is returned unchanged.
        If RowString.Length > 1 Then
            _ritorno = Join(RowString, Environment.NewLine)
        End If

        ' Returns either the chosen text unchanged or the same text with its markers replaced by
        ' line breaks.
        Return _ritorno
    End Function

    ''' <summary>
    ''' Builds the whole grid: localized captions first, then one PropertySettings row per option,
    ''' and finally the data object bound last so the grid picks up every row already registered.
    ''' </summary>
    Private Sub Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every caption on this form is looked up under the "frmSetCom" section.
        Me.Text = MenuTextHelper.GetMenuItemText("frmSetCom", "WINNAME", Nothing)

        ' The watermark is set both on the search box item and in SystemText, using the same
        ' localized text.
        ApplicationPropertyGrid.SearchTextBoxItem.WatermarkText = MenuTextHelper.GetMenuItemText("frmSetCom", "ToolBar_SearchBoxWatermarkText", Nothing)
        ApplicationPropertyGrid.SystemText.SearchBoxWatermarkText = MenuTextHelper.GetMenuItemText("frmSetCom", "ToolBar_SearchBoxWatermarkText", Nothing)
        ApplicationPropertyGrid.SystemText.CategorizeToolbarTooltip = MenuTextHelper.GetMenuItemText("frmSetCom", "CategorizeToolbarTooltip", Nothing)
        ApplicationPropertyGrid.SystemText.AlphabeticalToolbarTooltip = MenuTextHelper.GetMenuItemText("frmSetCom", "AlphabeticalToolbarTooltip", Nothing)
        ApplicationPropertyGrid.SystemText.ErrorSettingPropertyValueTooltip = MenuTextHelper.GetMenuItemText("frmSetCom", "ErrorSettingPropertyValueTooltip", Nothing)

        ' Replaces the shared list on each load. Its order (factory name, display name, ASAP name)
        ' matches the three texts offered for the CDFX and ECSX key-field rows below.
        StartupModule.ColumnHeaders = New List(Of String)
        StartupModule.ColumnHeaders.Add(MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_FactoryName", Nothing))
        StartupModule.ColumnHeaders.Add(MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_DisplayName", Nothing))
        StartupModule.ColumnHeaders.Add(MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_ASAPName", Nothing))

        ' Each option row below follows the same steps: create PropertySettings named after a
        ' CustomClass property, localize it, set its category, hook the Boolean display converter,
        ' seed the property's value, then add the row to the grid.
        Dim onlinemadrev As New CustomClass
        'Abilitazione macro-classi di calibrazione
        Dim PodSetings As PropertySettings = New DevComponents.DotNetBar.PropertySettings("LearnCalibrationEnable")
        ' Rows sharing a category string are grouped together when the grid is categorized.
        InitializeConfiguration(PodSetings, "frmSetCom", "LearnCalibrationEnable")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "EnabledCalibrationTypes_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' Integer flags in shared state map to True only when equal to 1. Any other value, such as
        ' 0 or 2, shows as False.
        onlinemadrev.LearnCalibrationEnable = If(ApplicationState.NewMapLearnLevel = 1, True, False)
        ' Seeding happens before the PropertyChanged handler is attached, so these initial
        ' assignments save nothing to the store.
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)
        PodSetings = New DevComponents.DotNetBar.PropertySettings("SetupCalibrationEnable")
        InitializeConfiguration(PodSetings, "frmSetCom", "SetupCalibrationEnable")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "EnabledCalibrationTypes_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        onlinemadrev.SetupCalibrationEnable = If(ApplicationState.NewMapSetupLevel = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)
        PodSetings = New DevComponents.DotNetBar.PropertySettings("CustomCalibrationEnable")
        InitializeConfiguration(PodSetings, "frmSetCom", "CustomCalibrationEnable")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "EnabledCalibrationTypes_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        onlinemadrev.CustomCalibrationEnable = If(ApplicationState.NewMapCustomLevel = 1, True, False)
        ' PodSetings still points at the CustomCalibrationEnable row here, so the following
        ' visibility check hides that row alone. Its value is still seeded.
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)
        'gestione opzione customcalibration visibile solo se abilitata
        If Not CustomCalibrationIsEnabled Then PodSetings.Visible = False

        'Abilitazione pulsante VisualizzaTutti per gestione array dati
        PodSetings = New DevComponents.DotNetBar.PropertySettings("ShowAllBp")
        InitializeConfiguration(PodSetings, "frmSetCom", "ShowAllBp")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "Arrays_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' ShowAllBp is read from CalibrationGridModule.CalibrationStepSize, and the handler writes
        ' 1 or 0 back to it.
        onlinemadrev.ShowAllBp = If(CalibrationGridModule.CalibrationStepSize = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        PodSetings = New DevComponents.DotNetBar.PropertySettings("EditBpFollowsWorkingBp")
        ' The localization key differs from the row name, so text lookups use
        ' EDIT_POINT_WORKING_POINT while the handler dispatches on "EditBpFollowsWorkingBp".
        InitializeConfiguration(PodSetings, "frmSetCom", "EDIT_POINT_WORKING_POINT")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "Arrays_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' This flag, like the two F8 flags below, is already Boolean and is copied without
        ' conversion.
        onlinemadrev.EditBpFollowsWorkingBp = CalibrationGridModule.EditPointEnabled
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        'F8OnLine
        PodSetings = New DevComponents.DotNetBar.PropertySettings("F8online")
        InitializeConfiguration(PodSetings, "frmSetCom", "F8_TO_CONFIRM_ONLINE_CHANGES")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "Arrays_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' Slot 1 of ItemFlags backs the online-confirmation option. Slot 0 is used for the offline
        ' one below, and the handler uses the same indices.
        onlinemadrev.F8online = CalibrationGridModule.ItemFlags(1)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        'F8offline
        PodSetings = New DevComponents.DotNetBar.PropertySettings("F8offline")
        InitializeConfiguration(PodSetings, "frmSetCom", "F8_TO_CONFIRM_OFFLINE_CHANGES")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "Arrays_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' Offline counterpart of the row above, backed by ItemFlags(0).
        onlinemadrev.F8offline = CalibrationGridModule.ItemFlags(0)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        'Abilita visualizzazione di informazioni relative agli assi, interpolazine e estrapolazione
        PodSetings = New DevComponents.DotNetBar.PropertySettings("ShowArrayInfo")
        InitializeConfiguration(PodSetings, "frmSetCom", "SHOW_ARRAY_INFO")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "Arrays_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' ShowArrayInfoFlag uses the same 1 means True rule.
        onlinemadrev.ShowArrayInfo = If(ApplicationState.ShowArrayInfoFlag = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)

        'Scambio assi curve
        PodSetings = New DevComponents.DotNetBar.PropertySettings("CurveAxesSwap")
        InitializeConfiguration(PodSetings, "frmSetCom", "CURVE_AXES_SWAP")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "GROUP_GRIDAXES_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' The curve axis option is stored in ApplicationState.PageIndex, and the handler writes 1
        ' or 0 back to that field.
        onlinemadrev.CurveAxesSwap = If(ApplicationState.PageIndex = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)

        PodSetings = New DevComponents.DotNetBar.PropertySettings("MapAxesSwap")
        InitializeConfiguration(PodSetings, "frmSetCom", "MAP_AXES_SWAP")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "GROUP_GRIDAXES_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' The map axis option is stored in ApplicationState.MaxIterations with the same 1 or 0
        ' rule.
        onlinemadrev.MapAxesSwap = If(ApplicationState.MaxIterations = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        PodSetings = New DevComponents.DotNetBar.PropertySettings("CompareAlways")
        InitializeConfiguration(PodSetings, "frmSetCom", "COMPARE_ALWAYS")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "Comparison_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' CompareAlways is kept in ApplicationState.SaveStep.
        onlinemadrev.CompareAlways = If(ApplicationState.SaveStep = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)

        'Modifica data e nome
        PodSetings = New DevComponents.DotNetBar.PropertySettings("ChangeNameAndDate")
        InitializeConfiguration(PodSetings, "frmSetCom", "ChangeNameAndDate")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "GROUP_NAMEDATE_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        ' ChangeNameAndDate is kept in ApplicationState.ItemCount. The confirmation row below
        ' depends on that same field.
        onlinemadrev.ChangeNameAndDate = If(ApplicationState.ItemCount = 1, True, False)
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        'richiedi conferma pacchetto mappa
        PodSetings = New DevComponents.DotNetBar.PropertySettings("NameAndDateChangeConfirmationRequest")
        InitializeConfiguration(PodSetings, "frmSetCom", "NameAndDateChangeConfirmationRequest")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "GROUP_NAMEDATE_CATEGORY", Nothing)
        AddHandler PodSetings.ConvertPropertyValueToString, AddressOf ConvertCustomPropertyValueToString
        onlinemadrev.NameAndDateChangeConfirmationRequest = If(ApplicationState.NameDateConfirmFlag = 1, True, False)
        ' The confirmation row is shown only while ItemCount is 1. The handler re-applies this
        ' rule after every ChangeNameAndDate event.
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)
        'gestione opzione conferma pacchetto mappa visibile solo se abilitata modifica data nome
        ApplicationPropertyGrid.PropertySettings.Item("NameAndDateChangeConfirmationRequest").Visible = If(ApplicationState.ItemCount = 1, True, False)

        ' The key-field rows hold display strings rather than Booleans, so no converter handler is
        ' attached to them.
        PodSetings = New DevComponents.DotNetBar.PropertySettings("CDFXKeyField")
        InitializeConfiguration(PodSetings, "frmSetCom", "CDFXKeyField")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "CDFX_CATEGORY", Nothing)
        ' Translates the stored enum into its localized text. If the enum matches none of the
        ' three cases, CDFXKeyField keeps whatever value CustomClass starts with.
        Select Case ApplicationState.PrimaryKeyField
            Case Is = KeyFieldEnum.FACTORYNAME
                onlinemadrev.CDFXKeyField = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_FactoryName", Nothing)
            Case Is = KeyFieldEnum.DISPLAYNAME
                onlinemadrev.CDFXKeyField = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_DisplayName", Nothing)
            Case Is = KeyFieldEnum.ASAPNAME
                onlinemadrev.CDFXKeyField = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_ASAPName", Nothing)
        End Select

        ' The row is added after its value is seeded, the same order as the Boolean rows.
        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)


        ' Same mapping as the CDFX row, applied to SecondaryKeyField.
        PodSetings = New DevComponents.DotNetBar.PropertySettings("ECSXKeyField")
        InitializeConfiguration(PodSetings, "frmSetCom", "ECSXKeyField")
        PodSetings.Category = MenuTextHelper.GetMenuItemText("frmSetCom", "ECSX_CATEGORY", Nothing)
        ' The localized texts used here must equal those in the handler, which maps text back to
        ' enum by exact match after trimming.
        Select Case ApplicationState.SecondaryKeyField
            Case Is = KeyFieldEnum.FACTORYNAME
                onlinemadrev.ECSXKeyField = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_FactoryName", Nothing)
            Case Is = KeyFieldEnum.DISPLAYNAME
                onlinemadrev.ECSXKeyField = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_DisplayName", Nothing)
            Case Is = KeyFieldEnum.ASAPNAME
                onlinemadrev.ECSXKeyField = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_ASAPName", Nothing)
        End Select

        ApplicationPropertyGrid.PropertySettings.Add(PodSetings)

        ' Attached only after all seeding, so only changes made afterwards, such as edits in the
        ' grid, trigger saves.
        AddHandler onlinemadrev.PropertyChanged, AddressOf OnlineMadRev_PropertyChanged
        ' Binding is the last step, so the grid can apply the settings rows collected above to the
        ' object's properties.
        ApplicationPropertyGrid.SelectedObject = onlinemadrev

    End Sub

    ''' <summary>
    ''' Changes how Boolean rows display their values. Only when LanguageIndex is 0 does it return
    ''' "Vero" or "Falso". Otherwise IsConverted stays False and the grid uses its own text.
    ''' </summary>
    Private Sub ConvertCustomPropertyValueToString(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ConvertValueEventArgs)
        If ApplicationState.LanguageIndex = 0 Then
            ' Convert.ToBoolean maps a Nothing value to False, so an unset value displays as
            ' "Falso".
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
    ''' Dispatches on the changed property name. Each Boolean case reads the new value back from the
    ''' bound object and compares it with the shared field. Only on a difference does it set the
    ''' field, save it through Salva_Settaggi and, for some options, notify CalibrationBridge. Names
    ''' not listed here are ignored.
    ''' </summary>
    Private Sub OnlineMadRev_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Dim newvalue As Boolean
        Select Case e.PropertyName
            Case Is = "LearnCalibrationEnable"
                ' The value is read through TypeDescriptor from the grid's SelectedObject, by
                ' property name. The sender argument is not used.
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' Comparing first skips both the save and the notification when the value matches
                ' what is already stored.
                If newvalue <> If(ApplicationState.NewMapLearnLevel = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.NewMapLearnLevel = 1
                    Else
                        ApplicationState.NewMapLearnLevel = 0
                    End If
                    ' Saved under the "Learn" section with key "Enabled" and value "1" or "0",
                    ' taken from the field just set.
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "Learn", "Enabled", CStr(ApplicationState.NewMapLearnLevel), False, False)
                End If
            Case Is = "SetupCalibrationEnable"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                If newvalue <> If(ApplicationState.NewMapSetupLevel = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.NewMapSetupLevel = 1
                    Else
                        ApplicationState.NewMapSetupLevel = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "SetupMap", "Enabled", CStr(ApplicationState.NewMapSetupLevel), False, False)
                End If
            Case Is = "CustomCalibrationEnable"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                If newvalue <> If(ApplicationState.NewMapCustomLevel = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.NewMapCustomLevel = 1
                    Else
                        ApplicationState.NewMapCustomLevel = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "CustomMap", "Enabled", CStr(ApplicationState.NewMapCustomLevel), False, False)
                End If
            Case Is = "ShowAllBp"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' Same guard as above, here against CalibrationStepSize.
                If newvalue <> If(CalibrationGridModule.CalibrationStepSize = 1, True, False) Then
                    If newvalue Then
                        CalibrationGridModule.CalibrationStepSize = 1
                    Else
                        CalibrationGridModule.CalibrationStepSize = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "EditorShowAllBP", "Enabled", CStr(CalibrationGridModule.CalibrationStepSize), False, False)
                    ' Notification follows the save, so anything it triggers already sees the
                    ' updated CalibrationStepSize.
                    CalibrationBridge.NotifyDisplayBpVisibilityChanged()
                End If
            Case Is = "EditBpFollowsWorkingBp"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' Boolean fields are compared directly, with no 1/0 mapping.
                If newvalue <> CalibrationGridModule.EditPointEnabled Then
                    If newvalue Then
                        CalibrationGridModule.EditPointEnabled = True
                    Else
                        CalibrationGridModule.EditPointEnabled = False
                    End If
                    ' BoolToInt01 turns the flag into an integer before saving, so the store
                    ' receives "1" or "0" like the integer-backed options.
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "Editor_Dynamic_Edit_Point", "Enabled", CStr(CInt(BoolToInt01(CalibrationGridModule.EditPointEnabled))), False, False)
                    CalibrationBridge.NotifyDisplayDynamicEditPointChanged()
                End If
            Case Is = "F8online"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' The online confirmation flag in ItemFlags(1). The offline case below repeats
                ' this logic for ItemFlags(0) and the same notification.
                If newvalue <> CalibrationGridModule.ItemFlags(1) Then
                    If newvalue Then
                        CalibrationGridModule.ItemFlags(1) = True
                    Else
                        CalibrationGridModule.ItemFlags(1) = False
                    End If
                    ' Saved under "ConfirmCalibrationArrayChange_Online". The offline case uses
                    ' the "_Offline" section.
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "ConfirmCalibrationArrayChange_Online", "Enabled", CStr(CInt(BoolToInt01(CalibrationGridModule.ItemFlags(1)))), False, False)
                    CalibrationBridge.NotifyDisplayConfirmationsChanged()
                End If
            Case Is = "F8offline"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' Offline counterpart, backed by ItemFlags(0).
                If newvalue <> CalibrationGridModule.ItemFlags(0) Then
                    If newvalue Then
                        CalibrationGridModule.ItemFlags(0) = True
                    Else
                        CalibrationGridModule.ItemFlags(0) = False
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "ConfirmCalibrationArrayChange_Offline", "Enabled", CStr(CInt(BoolToInt01(CalibrationGridModule.ItemFlags(0)))), False, False)
                    CalibrationBridge.NotifyDisplayConfirmationsChanged()
                End If
            Case Is = "ShowArrayInfo"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' ShowArrayInfoFlag is saved under a section of the same name. No display
                ' notification follows.
                If newvalue <> If(ApplicationState.ShowArrayInfoFlag = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.ShowArrayInfoFlag = 1
                    Else
                        ApplicationState.ShowArrayInfoFlag = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "ShowArrayInfo", "Enabled", CStr(ApplicationState.ShowArrayInfoFlag), False, False)
                End If
            Case Is = "CompareAlways"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' CompareAlways updates ApplicationState.SaveStep and saves it under
                ' "CompareAlways".
                If newvalue <> If(ApplicationState.SaveStep = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.SaveStep = 1
                    Else
                        ApplicationState.SaveStep = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "CompareAlways", "Enabled", CStr(ApplicationState.SaveStep), False, False)
                End If
            Case Is = "ChangeNameAndDate"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' ItemCount backs ChangeNameAndDate and is saved under the "NameAndDateChange"
                ' section.
                If newvalue <> If(ApplicationState.ItemCount = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.ItemCount = 1
                    Else
                        ApplicationState.ItemCount = 0
                    End If
                    ' After this block, visibility of the confirmation row is re-applied even when
                    ' the value did not change.
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "NameAndDateChange", "Enabled", CStr(ApplicationState.ItemCount), False, False)
                End If
                'gestione opzione conferma pacchetto mappa visibile solo se abilitata modifica data nome
                ApplicationPropertyGrid.PropertySettings.Item("NameAndDateChangeConfirmationRequest").Visible = If(ApplicationState.ItemCount = 1, True, False)

            ' Only takes effect while ChangeNameAndDate is on, because the row is otherwise
            ' hidden.
            Case Is = "NameAndDateChangeConfirmationRequest"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                If newvalue <> If(ApplicationState.NameDateConfirmFlag = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.NameDateConfirmFlag = 1
                    Else
                        ApplicationState.NameDateConfirmFlag = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(ApplicationState.NameDateConfirmFlag), False, False)
                End If

            ' Curve axis swap is saved as PageIndex under "SwapCurveAxes".
            Case Is = "CurveAxesSwap"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                If newvalue <> If(ApplicationState.PageIndex = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.PageIndex = 1
                    Else
                        ApplicationState.PageIndex = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "SwapCurveAxes", "Enabled", CStr(ApplicationState.PageIndex), False, False)
                End If
            ' Map axis swap is saved as MaxIterations under "SwapMapAxes".
            Case Is = "MapAxesSwap"
                newvalue = CBool(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                If newvalue <> If(ApplicationState.MaxIterations = 1, True, False) Then
                    If newvalue Then
                        ApplicationState.MaxIterations = 1
                    Else
                        ApplicationState.MaxIterations = 0
                    End If
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "SwapMapAxes", "Enabled", CStr(ApplicationState.MaxIterations), False, False)
                End If
            ' Key-field cases convert the chosen text back into KeyFieldEnum. Unlike the Boolean
            ' cases, they save without a change check.
            Case Is = "CDFXKeyField"

                ' CStr turns a Nothing value into an empty string, so the Trim below gets a
                ' string.
                Dim keyfield As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                ' Case expressions are tested top to bottom against fresh lookups of the same
                ' localized texts used on load. Text that matches none leaves PrimaryKeyField as
                ' it was.
                Select Case keyfield.Trim
                    Case Is = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_FactoryName", Nothing)
                        ApplicationState.PrimaryKeyField = KeyFieldEnum.FACTORYNAME
                    Case Is = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_DisplayName", Nothing)
                        ApplicationState.PrimaryKeyField = KeyFieldEnum.DISPLAYNAME
                    Case Is = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_ASAPName", Nothing)
                        ApplicationState.PrimaryKeyField = KeyFieldEnum.ASAPNAME
                End Select

                ' The enum is saved as its integer value under section "CDFX" and key "KeyField".
                ' This runs even when no case matched, so the current value is written again.
                StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "CDFX", "KeyField", CStr(CInt(ApplicationState.PrimaryKeyField)), False, False)

            ' Same mapping as the CDFX case, applied to SecondaryKeyField and saved under section
            ' "ECSX".
            Case Is = "ECSXKeyField"

                Dim keyfield As String = CStr(TypeDescriptor.GetProperties(ApplicationPropertyGrid.SelectedObject)(e.PropertyName).GetValue(ApplicationPropertyGrid.SelectedObject))
                Select Case keyfield.Trim
                    Case Is = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_FactoryName", Nothing)
                        ApplicationState.SecondaryKeyField = KeyFieldEnum.FACTORYNAME
                    Case Is = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_DisplayName", Nothing)
                        ApplicationState.SecondaryKeyField = KeyFieldEnum.DISPLAYNAME
                    Case Is = MenuTextHelper.GetMenuItemText("frmSetCom", "KeyField_ASAPName", Nothing)
                        ApplicationState.SecondaryKeyField = KeyFieldEnum.ASAPNAME
                End Select

                ' Saved as an integer under "ECSX", even when the text matched none of the
                ' options.
                StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.STRINGH_TIPO_RIC, "ECSX", "KeyField", CStr(CInt(ApplicationState.SecondaryKeyField)), False, False)

        End Select

    End Sub

    ''' <summary>
    ''' Handles keys at form level. Only Escape acts, and every other key is ignored.
    ''' </summary>
    Private Sub frmSetCom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            ' Escape closes the form through the normal path, so the Closing handler below still
            ' runs.
            Case Keys.Escape
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Runs as the dialog closes, after any option changes have already been saved by the
    ''' PropertyChanged handler.
    ''' </summary>
    Private Sub Options_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Minimum width is adjusted on every close, before the layout check.
        CalibrationCommands.AdjustMinimumWidth()

        ' The panel layout is re-applied only when CountNonReferenceWindows reports zero.
        If CalibrationWindowManager.CountNonReferenceWindows() = 0 Then StartupModule.ApplyPanelLayout()
    End Sub

End Class
End Namespace
