' Sets up the channel editor control. After designer initialisation it localises its own text and
' toolbar tooltips, then refills CalibrationImporter's CalibrationNames, FactoryNames and
' CorrectionTypes lists from numbered menu keys. It then describes eight property groups and hands
' them to ChannelsBar. Several item flags are fixed here from ActiveDevice.CurrentDevice
' (ElfOriented, ASAP compatibility and the columns of its Channels table) and from the selected
' language, so a current device must exist before the control is created. The lists and
' LanguageOptions are filled before the groups that use them, and HandlePropertyControlEvent is
' attached only after every group has been added.
Imports System.Resources
Imports DorroLio.IxdeLioSharedFunctionsModule
Imports ValnoTix
Imports ValnoTix.Types
Imports TorriRix.Types
Imports DorroLio
Imports GallaNor.EvneZa
Imports IxneLor
Imports DeviceCalibration
Imports DeviceContext

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits UserControl

    Private _addingChannels As Boolean = False
    Private _pendingSelectIndex As Integer = -1

#Region "Component settings"

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' PreviewKeyDown is raised before KeyDown, so CalibrationImporter.AllowInputKeyOnPreview
        ' sees each key press on the control hosted by RICERCATO_Channel before that control
        ' handles it.
        AddHandler RICERCATO_Channel.Control.PreviewKeyDown, AddressOf CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_Channel.ToolTipText = CalibrationImporter.LanguageCode

        CalibrationImporter.ApplyTabOrderScheme(Me)
        ' Carico_lingua_form receives this control under the frmDeviceEditor key, and every text
        ' lookup below uses the same key and the same selected language.
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        ' The list is cleared first, so any entries already in CalibrationNames are replaced
        ' rather than appended to a second time.
        CalibrationImporter.CalibrationNames.Clear()
        Dim index As Short = 0
        Dim sEx As String
        Dim TestoEx As Boolean
        ' Keys are built as LISTDTYPE0, LISTDTYPE1 and so on. CStr of a Short has no leading
        ' space, so Trim leaves the digits unchanged.
        sEx = GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTDTYPE" & CStr(index).Trim, "", Nothing, TestoEx)
        ' The loop runs while the lookup leaves TestoEx True and stops at the first missing index.
        ' For example, if LISTDTYPE0 to LISTDTYPE2 exist but LISTDTYPE3 does not, the list holds
        ' three names, each at the position of its suffix. If LISTDTYPE0 is missing, the list
        ' stays empty.
        Do While TestoEx
            CalibrationImporter.CalibrationNames.Add(sEx)
            index = index + 1
            sEx = GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTDTYPE" & CStr(index).Trim, "", Nothing, TestoEx)
        Loop

        ' LanguageOptions must be loaded here, because the RepresentationType item further down
        ' builds its choices from ExtractLabels(LanguageOptions).
        CalibrationImporter.LanguageOptions = CalibrationImporter.LoadLanguageOptions()

        CalibrationImporter.FactoryNames.Clear()
        index = 0

        ' This follows the same numbered-key pattern as above, using the LISTPER prefix. index is
        ' reset to 0 first, so numbering starts again from zero.
        sEx = GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTPER" & CStr(index).Trim, "", Nothing, TestoEx)
        Do While TestoEx
            CalibrationImporter.FactoryNames.Add(sEx)
            index = index + 1
            sEx = GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTPER" & CStr(index).Trim, "", Nothing, TestoEx)
        Loop
        ' The UNDEFINED_VALUE text is appended after the loop, whatever the loop found. A literal
        ' False stands in the found-flag slot, so no flag is read back. For example, with LISTPER0
        ' to LISTPER3 present, FactoryNames ends with five entries and the undefined text sits at
        ' index 4.
        CalibrationImporter.FactoryNames.Add(GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "UNDEFINED_VALUE", "", Nothing, False))

        ' The correction list is rebuilt with the same clear-then-loop pattern using LISTCORRTDTB
        ' keys. The ListaCorrezioni item offers it as its choices.
        CalibrationImporter.CorrectionTypes.Clear()
        index = 0
        sEx = GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTCORRTDTB" & CStr(index).Trim, "", Nothing, TestoEx)
        Do While TestoEx
            CalibrationImporter.CorrectionTypes.Add(sEx)
            index = index + 1
            sEx = GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTCORRTDTB" & CStr(index).Trim, "", Nothing, TestoEx)
        Loop

        ' Each toolbar button gets its tooltip from VoceDiDatabaseMenu under the frmDeviceEditor
        ' section, so the tooltips follow the language selected in SharedVars.
        Me.ChannelsNavigator_DeleteItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_DELETE", Nothing)
        Me.ChannelsNavigator_AddNewItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_CHANNEL_APPEND", Nothing)
        Me.ChannelsNavigator_Inherits.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_INHERITS", Nothing)
        Me.ChannelsNavigator_CompleteWithDevice.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE", Nothing)
        Me.ChannelsNavigator_ImportFromA2l.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_ADD_FROM_A2L", Nothing)
        Me.ChannelsNavigator_GestioneVariabiliELF.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "CMD31", Nothing)
        Me.ChannelsNavigator_TSSizeChecker.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_CHANNEL_SIZECHECKER", Nothing)
        Me.ChannelsNavigator_Links.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_LINKS", Nothing)
        Me.cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35", Nothing)
        Me.Filterlabel.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FILTER", Nothing)

        ' Init runs before any group is built. The items below read
        ' ChannelsBar.EnabledControlForeColor and ChannelsBar.FontScale.
        ChannelsBar.Init(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND", Nothing), 1.0F, Generico.contextMenuTableAsDictionary)


        ' Group keys run from 0 to 7 in display-group order. Item keys are sparse and grouped by
        ' tens (0–9, 15–17, 20–26, 30–35, 40–41, 50–53, 60–62, 70), and none of them repeats
        ' across groups. Dictionary.Add throws on a duplicate key, so a new item needs an unused
        ' number.
        Dim GroupsDict As New Dictionary(Of Integer, propertyGroup)
        Dim DescriptionDictionary As New Dictionary(Of Integer, propertyItem)
        ' The seventh argument is Not ElfOriented here, so FactoryName flips that flag with the
        ' device type. The eighth is always True.
        DescriptionDictionary.Add(0, New propertyItem("FactoryName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_FACTORYNAME", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, Not ActiveDevice.CurrentDevice.ElfOriented, True, ChannelsBar.EnabledControlForeColor, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        ' Address and TabAdr take opposite values in the eighth argument. On an ElfOriented device
        ' Address gets True and TabAdr False; otherwise it is the reverse.
        DescriptionDictionary.Add(1, New propertyItem("Address", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ADDRESS", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, False, ActiveDevice.CurrentDevice.ElfOriented, ChannelsBar.EnabledControlForeColor, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        DescriptionDictionary.Add(2, New propertyItem("TabAdr", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_INDEX", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, True, Not ActiveDevice.CurrentDevice.ElfOriented, ChannelsBar.EnabledControlForeColor, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        ' These bounds go into the two Double arguments of NByte. NByte is the only item given
        ' finite values there; every other item passes Double.NaN.
        Dim minIntN As Double = 1
        Dim MaxIntN As Double = 255
        DescriptionDictionary.Add(5, New propertyItem("NByte", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NBYTE", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, Not ActiveDevice.CurrentDevice.ElfOriented, True, ChannelsBar.EnabledControlForeColor, Color.Empty, -1, minIntN, MaxIntN, "", False, False))
        ' UseMaxSize passes Nothing as its initial value, whereas Signed and Float pass False. All
        ' three take ElfOriented as their eighth argument.
        DescriptionDictionary.Add(7, New propertyItem("UseMaxSize", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_USEMAXSIZE", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, Nothing, Nothing, True, ActiveDevice.CurrentDevice.ElfOriented, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        DescriptionDictionary.Add(8, New propertyItem("Signed", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_SIGNED", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, False, ActiveDevice.CurrentDevice.ElfOriented, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        DescriptionDictionary.Add(9, New propertyItem("Float", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_FLOAT", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, False, ActiveDevice.CurrentDevice.ElfOriented, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        GroupsDict.Add(0, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP", Nothing), DescriptionDictionary, True, True))

        Dim LanguageDependentNamesDict As New Dictionary(Of Integer, propertyItem)
        ' Str puts a leading space before a non-negative number, and Trim removes it. For example,
        ' language 2 gives the field name VarNameL2. The name is fixed when the control is
        ' constructed.
        LanguageDependentNamesDict.Add(15, New propertyItem("VarNameL" & Trim(Str(Generico.SharedVars.extern_Selected_Language)), VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        LanguageDependentNamesDict.Add(16, New propertyItem("DescL" & Trim(Str(Generico.SharedVars.extern_Selected_Language)), VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DESCRIPTION", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        ' Both flags of ASAPName come from Device_da_editare_compatibile_ASAP_3, so they are both
        ' True or both False for the current device.
        LanguageDependentNamesDict.Add(17, New propertyItem("ASAPName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ASAP3", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        GroupsDict.Add(1, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP", Nothing), LanguageDependentNamesDict, True, True))

        Dim EngValDictionary As New Dictionary(Of Integer, propertyItem)
        Dim scaliID As String = ""
        ' This row control is the only value passed in the fourth argument, which every other item
        ' leaves as Nothing. Its Name matches the Channel_ScalingID field name given to the item.
        Dim VarControl As New EditSelectRowControl
        VarControl.Name = "Channel_ScalingID"
        ' The font is rescaled by ChannelsBar.FontScale. For example, an 8.25-point font with a
        ' scale of 1.2 becomes 9.9 points.
        VarControl.VariableName.Font = New Font(VarControl.VariableName.Font.FontFamily, VarControl.VariableName.Font.Size * ChannelsBar.FontScale)
        ' scaliID is empty, so the row starts with no scaling name shown.
        VarControl.VariableName.Text = scaliID
        ' Only the edit and select buttons are shown; the clear button stays hidden. The next two
        ' lines give those two buttons their localised tooltips.
        VarControl.ClearCommand.Visible = False
        VarControl.EditCommand.Visible = True
        VarControl.SelectCommand.Visible = True
        GetToolTip().SetToolTip(VarControl.EditCommand, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA", Nothing))
        GetToolTip().SetToolTip(VarControl.SelectCommand, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST", Nothing))


        ' The ComplexControl type makes this item host VarControl instead of a plain value editor.
        EngValDictionary.Add(20, New propertyItem("Channel_ScalingID", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_SCALINGID", Nothing), PROPERTYCONTROL_ITEMTYPE.ComplexControl, VarControl, Nothing, Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        ' Min and Max use HexadecimalValue with False as the seventh argument, while MinGraph and
        ' MaxGraph are plain strings with both flags True.
        EngValDictionary.Add(21, New propertyItem("Min", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MINVAL", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, False, True, ChannelsBar.EnabledControlForeColor, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        EngValDictionary.Add(22, New propertyItem("MinGraph", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MINCUST", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        EngValDictionary.Add(23, New propertyItem("CanDatiDefault_Scalato", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT27", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        EngValDictionary.Add(24, New propertyItem("WriteDefaultValueIfDisabled", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_WRITEDEFAULTVALUEIFDISABLED", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))

        EngValDictionary.Add(25, New propertyItem("MaxGraph", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAXCUST", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        EngValDictionary.Add(26, New propertyItem("Max", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAXVAL", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, False, True, ChannelsBar.EnabledControlForeColor, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))

        GroupsDict.Add(2, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP", Nothing), EngValDictionary, True, True))

        Dim UIDictionary As New Dictionary(Of Integer, propertyItem)
        ' ValueInList items take their choices from the lists filled above, so those lists must be
        ' complete before this point.
        UIDictionary.Add(30, New propertyItem("SelDataType", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT26", Nothing), PROPERTYCONTROL_ITEMTYPE.ValueInList, Nothing, "", CalibrationImporter.CalibrationNames, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        UIDictionary.Add(32, New propertyItem("RepresentationType", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT28", Nothing), PROPERTYCONTROL_ITEMTYPE.ValueInList, Nothing, "", CalibrationImporter.ExtractLabels(CalibrationImporter.LanguageOptions), True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        UIDictionary.Add(33, New propertyItem("Format", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT24", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        UIDictionary.Add(34, New propertyItem("Unit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT25", Nothing), PROPERTYCONTROL_ITEMTYPE.StringValue, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        ' ListaCorrezioni draws its choices from the CorrectionTypes list built from the
        ' LISTCORRTDTB keys.
        UIDictionary.Add(35, New propertyItem("ListaCorrezioni", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_CORRECTION", Nothing), PROPERTYCONTROL_ITEMTYPE.ValueInList, Nothing, "", CalibrationImporter.CorrectionTypes, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        GroupsDict.Add(3, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP", Nothing), UIDictionary, True, True))

        Dim LoggerDictionary As New Dictionary(Of Integer, propertyItem)
        LoggerDictionary.Add(40, New propertyItem("Logger", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DATALOGGERENABLE", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        ' LoggerNBytes offers FactoryNames, including the undefined entry appended at its end.
        LoggerDictionary.Add(41, New propertyItem("LoggerNBytes", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT31", Nothing), PROPERTYCONTROL_ITEMTYPE.ValueInList, Nothing, "", CalibrationImporter.FactoryNames, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        GroupsDict.Add(4, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DATALOGGERPROPERTYGROUP", Nothing), LoggerDictionary, True, True))

        Dim OnlineDictionary As New Dictionary(Of Integer, propertyItem)
        ' The three online items have an empty field name. They alone pass explicit colours,
        ' Color.White and RGB(0,128,128), where other items pass EnabledControlForeColor or
        ' Color.Empty.
        OnlineDictionary.Add(50, New propertyItem("", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT4", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, False, True, System.Drawing.Color.White, System.Drawing.Color.FromArgb(0, 128, 128), -1, Double.NaN, Double.NaN, "", False, False))
        OnlineDictionary.Add(51, New propertyItem("", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT14", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, False, True, System.Drawing.Color.White, System.Drawing.Color.FromArgb(0, 128, 128), -1, Double.NaN, Double.NaN, "", False, False))
        OnlineDictionary.Add(52, New propertyItem("", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT18", Nothing), PROPERTYCONTROL_ITEMTYPE.HexadecimalValue, Nothing, "", Nothing, False, True, System.Drawing.Color.White, System.Drawing.Color.FromArgb(0, 128, 128), -1, Double.NaN, Double.NaN, "", False, False))
        ' For the SetButton item the caption is empty, and the CMD15 text is passed in the value
        ' argument instead.
        OnlineDictionary.Add(53, New propertyItem("", "", PROPERTYCONTROL_ITEMTYPE.SetButton, Nothing, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "CMD15", Nothing), Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))
        GroupsDict.Add(5, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ONLINEPROPERTYGROUP", Nothing), OnlineDictionary, True, True))

        Dim EVDictionary As New Dictionary(Of Integer, propertyItem)
        EVDictionary.Add(60, New propertyItem("Exportable", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTTOASAP2", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))

        ' Open is the only item whose extra text comes from the ToolTip section rather than
        ' frmDeviceEditor.
        EVDictionary.Add(61, New propertyItem("Open", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "OPENVARIABLE", Nothing), False, False))

        ' The eighth flag of Oscilloscope is True only when the Channels table has an Oscilloscope
        ' column. Tables("Channels") returns Nothing when that table is absent, and Columns would
        ' then throw, so the current device's data set must contain a Channels table.
        EVDictionary.Add(62, New propertyItem("Oscilloscope", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OSCILLOSCOPE", Nothing), PROPERTYCONTROL_ITEMTYPE.CheckedComboBoxValue, Nothing, False, Nothing, True, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("Oscilloscope"), Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, "", False, False))

        GroupsDict.Add(6, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP", Nothing), EVDictionary, True, True))
        Dim Notedictionary As New Dictionary(Of Integer, propertyItem)
        Dim NoteDescription As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NOTES", Nothing)
        ' Notes is the only Text item, and it carries the DOUBLE_CLICK_TO_EDIT string in the same
        ' argument where Open carries its tooltip.
        Notedictionary.Add(70, New propertyItem("Notes", NoteDescription, PROPERTYCONTROL_ITEMTYPE.Text, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "DOUBLE_CLICK_TO_EDIT", Nothing), False, False))
        GroupsDict.Add(7, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NOTESGROUP", Nothing), Notedictionary, True, True))
        ' All eight groups are passed in one call, after every dictionary is complete.
        ChannelsBar.AddGroups(GroupsDict)

        ' The handler is attached only after AddGroups, so any SomethingHasHappened events raised
        ' while the groups are being added do not reach HandlePropertyControlEvent.
        AddHandler ChannelsBar.SomethingHasHappened, AddressOf HandlePropertyControlEvent
    End Sub
#End Region

End Class
End Namespace
