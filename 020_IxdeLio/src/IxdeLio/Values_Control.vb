' Sets up a WinForms user control for editing values: it localizes its buttons, builds lookup
' lists, and fills the ValuesBar property grid with groups of editable items. Almost every caption
' comes from VoceDiDatabaseMenu, keyed by the current descriptor name or "frmDeviceEditor". The
' type and subtype name lists come from the active device's ValuesTypes table and from the
' checksum helper, and the representation-type lists come from the entries returned by
' LoadLanguageOptions. The order of steps matters: SignedTypeName and each lookup list are filled
' before the lists or property items that use them are built. HandlePropertyItemChanged is
' subscribed only after every group has been added to ValuesBar.
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits System.Windows.Forms.UserControl

    Private _isBulkUpdating As Boolean = False

    ''' <summary>
    ''' Names shown in the "Type" combo; filled from the same ValuesTypes rows as TypeIDList, so the
    ''' same index in both lists refers to the same row.
    ''' </summary>
    Public TypeNameList As New List(Of String)
    Public TypeIDList As New List(Of Integer)
    Public SubTypeNameList As New List(Of String)
    ''' <summary>
    ''' Holds the checksum type identifiers in the same order as SubTypeNameList, so index i in one
    ''' list matches index i in the other.
    ''' </summary>
    Public SubTypeIDList As New List(Of ZalreTra.CheckSum.SolteViaSumTypeId)

    ''' <summary>
    ''' Pairs of (label, code) built in the constructor from the loaded calibration entries; the
    ''' FULL, NUMBER and TEXT lists are different subsets and orders of those entries.
    ''' </summary>
    Public CalibrationValues_FULL_RepresentationType_Tuple_List As New List(Of Tuple(Of String, Integer))
    Public CalibrationValues_TEXT_RepresentationType_Tuple_List As New List(Of Tuple(Of String, Integer))
    Public CalibrationValues_NUMBER_RepresentationType_Tuple_List As New List(Of Tuple(Of String, Integer))

#Region "Metodi"

    ''' <summary>
    ''' Does all the setup in one pass, because each later step reads state that an earlier step
    ''' fills in.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        'AGGIUNTA CONTROLLI ADDIZIONALI 
        SignedTypeName = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "DECIMALREPRESENTATION")

        'RICERCA DEL LABEL
        AddHandler RICERCATO_Value.Control.PreviewKeyDown, AddressOf DeviceCalibration.CalibrationImporter.AllowInputKeyOnPreview

        ' The language code from CalibrationImporter is used as the search field's tooltip text.
        RICERCATO_Value.ToolTipText = DeviceCalibration.CalibrationImporter.LanguageCode
        ' Tab order and localized form texts are applied after InitializeComponent, once the
        ' designer controls exist.
        Call DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)
        IxneLor.FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, True)
        Values_Navigator.Visible = True

        ' Button captions use the current descriptor name as the menu section, whereas the
        ' property items further down use the fixed "frmDeviceEditor" section.
        Values_Pulsante_validazione.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD45")
        Values_pulsante_eredita.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_INHERITS")

        Values_Pulsante_Aggiungi.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        Values_Pulsante_CompleteWithDevice.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE")
        Values_pulsante_Esporta.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_EXPORT")
        Values_Pulsante_Elimina.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")

        DeviceCalibration.CalibrationImporter.SetNavigatorTooltips(Values_Navigator)
        'definizione array checksum type
        TypeNameList.Clear()
        ' Both lists are cleared together so their indexes stay aligned as they are refilled.
        TypeIDList.Clear()

        Dim row As DataRow

        ' Reads a DefaultView.ToTable() copy, so the rows come in the view's current sort and
        ' filter order.
        For Each row In DeviceContext.ActiveDevice.CurrentDevice.ValuesTypes.DefaultView.ToTable().Rows
            ' Str puts a leading space before a positive number and Trim removes it, so language 2
            ' gives " 2", then "2", then column "L2".
            TypeNameList.Add(row("L" & Trim(Str(Generico.SharedVars.extern_Selected_Language))))
            TypeIDList.Add(row("ID"))

        Next

        ' CheckSum Sub Type
        SubTypeNameList.Clear()
        ' Cleared as a pair, for the same index alignment as TypeNameList and TypeIDList.
        SubTypeIDList.Clear()

        Dim cks_prv As New ZalreTra.CheckSum
        ' The returned count bounds the loop below over _checkSumTypes; if it is zero or less,
        ' both subtype lists stay empty and the "SubType" combo gets no options.
        _checkSumTypeCount = cks_prv.GetCheckSumTypes(_checkSumTypes)

        If _checkSumTypeCount > 0 Then

            ' Runs from 0 to count - 1, so a count of 3 reads entries 0, 1 and 2.
            For counter = 0 To _checkSumTypeCount - 1
                SubTypeNameList.Add(_checkSumTypes(counter).Name)
                SubTypeIDList.Add(_checkSumTypes(counter).Type)

            Next

        End If

        ' The lists below index this result from 0 to 5, so it must hold at least six entries.
        _calibrationEntries = DeviceCalibration.CalibrationImporter.LoadLanguageOptions()

        'CREA ELENCO LIST list
        CalibrationValues_FULL_RepresentationType_Tuple_List = New List(Of Tuple(Of String, Integer))({_calibrationEntries(0), _calibrationEntries(1), _calibrationEntries(2), _calibrationEntries(5), _calibrationEntries(4), _calibrationEntries(3)})
        ' The first entry is a new pair made from SignedTypeName and the code 1000; it is not
        ' taken from _calibrationEntries. That is why SignedTypeName has to be set at the top of
        ' the constructor.
        CalibrationValues_NUMBER_RepresentationType_Tuple_List = New List(Of Tuple(Of String, Integer))({New Tuple(Of String, Integer)(SignedTypeName, 1000), _calibrationEntries(2), _calibrationEntries(5), _calibrationEntries(3)})
        ' The text list holds one option only, entry 4.
        CalibrationValues_TEXT_RepresentationType_Tuple_List = New List(Of Tuple(Of String, Integer))({_calibrationEntries(4)})


        'Creazione delle righe con tutte le Property da visualizzare nella form
        ValuesBar.Init(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND"), 1.0F, Generico.contextMenuTableAsDictionary)

        ' Group keys are added in the order 0, 1, 3, 2, 6 and 7; the whole dictionary is handed to
        ' ValuesBar in a single AddGroups call.
        Dim propertyGroupDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyGroup)
        'GRUPPO Descrizione_Group
        '--------------------
        Dim Main_property_Dictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        'Proprietà in Main-1
        Main_property_Dictionary.Add(0, New ValnoTix.Types.propertyItem("FactoryName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_FACTORYNAME"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True, ValuesBar.EnabledControlForeColor))
        ' TypeNameList is filled by this point, so the combo gets the localized type names.
        Main_property_Dictionary.Add(30, New ValnoTix.Types.propertyItem("Type", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_TYPE"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.OPTION_COMBO_TEXT, Nothing, Nothing, TypeNameList, True, True))
        'Proprietà in Main-1
        Main_property_Dictionary.Add(31, New ValnoTix.Types.propertyItem("SubType", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_SUBTYPE"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.OPTION_COMBO_TEXT, Nothing, Nothing, SubTypeNameList, True, True))
        'Proprietà in Main-1
        Main_property_Dictionary.Add(1, New ValnoTix.Types.propertyItem("Address", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ADDRESS"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT_BOX, Nothing, Nothing, Nothing, False, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, ValuesBar.EnabledControlForeColor))
        'Offset byte
        Dim OffsetByte_minimum As Double = 0
        Dim OffsetByte_maximum As Double = 7
        ' OffsetByte_minimum and OffsetByte_maximum are not passed here; this item gets the
        ' literal limits 0 and Int32.MaxValue instead.
        Main_property_Dictionary.Add(3, New ValnoTix.Types.propertyItem("OffsetByte", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OFFSETBYTE"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True, ValuesBar.EnabledControlForeColor, Nothing, -1, 0, Int32.MaxValue))
        'Offset bit
        ' A seconda di dove viene aperto il device, ramo Elf o CTD+, dall'albero dei device la Property Offset_bit puo essere modificata o meno
        Main_property_Dictionary.Add(4, New ValnoTix.Types.propertyItem("OffsetBit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OFFSETBIT"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True, ValuesBar.EnabledControlForeColor, Nothing, -1, 0, Int32.MaxValue))
        'Numero totale dei Bytes
        Dim Nbyte_minimum As Double = 0
        Dim Nbyte_maximum As Double = Int16.MaxValue
        ' Nbyte_maximum is Int16.MaxValue, so the limits passed for NByte are 0 to 32767.
        Main_property_Dictionary.Add(5, New ValnoTix.Types.propertyItem("NByte", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NBYTE"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True, ValuesBar.EnabledControlForeColor, Nothing, -1, Nbyte_minimum, Nbyte_maximum))
        ' A seconda di dove viene aperto il device, ramo Elf o CTD+, dall'albero dei device la Property NumeroTotaleDeiBit puo essere modificata o meno
        Main_property_Dictionary.Add(6, New ValnoTix.Types.propertyItem("NBit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NBIT"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True, ValuesBar.EnabledControlForeColor, Nothing, -1, 0, Int32.MaxValue))
        ' UseMaxSize passes True and then ElfOriented, whereas the items above pass Not
        ' ElfOriented and then True, so the device's ElfOriented flag affects these flags in the
        ' opposite way.
        Main_property_Dictionary.Add(7, New ValnoTix.Types.propertyItem("UseMaxSize", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_USEMAXSIZE"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_LOGIC, Nothing, Nothing, Nothing, True, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, ValuesBar.EnabledControlForeColor))
        Main_property_Dictionary.Add(8, New ValnoTix.Types.propertyItem("Signed", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_SIGNED"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_LOGIC, Nothing, Nothing, Nothing, Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True))
        ' Float passes False and then ElfOriented, the same pattern as Address.
        Main_property_Dictionary.Add(9, New ValnoTix.Types.propertyItem("Float", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_FLOAT"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_LOGIC, Nothing, Nothing, Nothing, False, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented))

        propertyGroupDictionary.Add(0, New ValnoTix.Types.propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP"), Main_property_Dictionary, True, True))

        'propertyGroup Titles
        '--------------------
        Dim Titles_property_Dictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        ' The property name uses the same Trim(Str(...)) form as the type names, so with language
        ' 2 it binds to "VarNameL2"; DescL works the same way.
        Titles_property_Dictionary.Add(15, New ValnoTix.Types.propertyItem("VarNameL" & Trim(Str(Generico.SharedVars.extern_Selected_Language)), VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, True, True))
        Titles_property_Dictionary.Add(16, New ValnoTix.Types.propertyItem("DescL" & Trim(Str(Generico.SharedVars.extern_Selected_Language)), VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DESCRIPTION"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, True, True))
        ' Both flag arguments of the ASAP items follow Device_da_editare_compatibile_ASAP_3, so
        ' the two flags always match each other.
        Titles_property_Dictionary.Add(17, New ValnoTix.Types.propertyItem("ASAPName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ASAP3"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, "", Nothing, DeviceContext.ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, DeviceContext.ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3))
        Titles_property_Dictionary.Add(18, New ValnoTix.Types.propertyItem("ASAP3UsesELFAddress", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3USESELFADDRESS"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_LOGIC, Nothing, Nothing, Nothing, DeviceContext.ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, DeviceContext.ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3))
        propertyGroupDictionary.Add(1, New ValnoTix.Types.propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP"), Titles_property_Dictionary, True, True))

        'propertyGroup UI
        '--------------------
        Dim UI_property_Dictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        ' Datasets whose CalibrationValues table has no Var_RepresentationType column get no key
        ' 32, and the UI group then holds only Var_Format and Var_Unit.
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("Var_RepresentationType") Then
            ' Its options are the labels of all the entries in their loaded order, not the
            ' reordered FULL list.
            UI_property_Dictionary.Add(32, New ValnoTix.Types.propertyItem("Var_RepresentationType", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT28"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.OPTION_COMBO_TEXT, Nothing, "", DeviceCalibration.CalibrationImporter.ExtractLabels(_calibrationEntries), True, True))
        End If

        UI_property_Dictionary.Add(33, New ValnoTix.Types.propertyItem("Var_Format", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT24"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, True, True))
        UI_property_Dictionary.Add(34, New ValnoTix.Types.propertyItem("Var_Unit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT25"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, True, True))
        propertyGroupDictionary.Add(3, New ValnoTix.Types.propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP"), UI_property_Dictionary, True, True))

        'propertyGroup Values
        '--------------------
        Dim Values_property_Dictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        ' Gestione caso Fixed
        ' -------------------
        ' la variabile scalName serve per permettere l'apertura della lista degli scaling nel caso di fixed
        ' se la variabile scalName resta vuota la tabella cerca sempre la lista degli scaling
        Dim scalName As String = ""

        ' This row control is passed to the Var_ScalingOrFormulaID item below as its custom
        ' editor; it is created here so its font and tooltips can be set first.
        Dim SetToolTipEditScalingOrFormula As New ValnoTix.EditSelectScalingAndFormulaRowControl With {.Name = "Var_ScalingID"}
        ' Keeps the font family and multiplies the size by ValuesBar.FontScale, so an 8-point font
        ' with a scale of 1.5 becomes 12 points.
        SetToolTipEditScalingOrFormula.ScalingFormula_Name.Font = New System.Drawing.Font(SetToolTipEditScalingOrFormula.ScalingFormula_Name.Font.FontFamily, SetToolTipEditScalingOrFormula.ScalingFormula_Name.Font.Size * ValuesBar.FontScale)
        SetToolTipEditScalingOrFormula.ScalingFormula_Name.Text = scalName

        ' Each of the three buttons in the row control gets its own localized tooltip.
        GetToolTipComponent().SetToolTip(SetToolTipEditScalingOrFormula.EditScalingOrFormula, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA"))
        GetToolTipComponent().SetToolTip(SetToolTipEditScalingOrFormula.SelectScaling, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST"))
        GetToolTipComponent().SetToolTip(SetToolTipEditScalingOrFormula.SelectFormula, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_FORMULA_LIST"))

        ' End fixed
        ' --------------------------

        ' scale Or formula
        Values_property_Dictionary.Add(20, New ValnoTix.Types.propertyItem("Var_ScalingOrFormulaID", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_SCALINGID"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.SCALING_OR_FORMULA, SetToolTipEditScalingOrFormula, Nothing, Nothing, True, True))
        ' Var_Min and Var_Max are TEXT_BOX items with the first flag False, while the custom
        ' Var_MinEdit and Var_MaxEdit entries are STANDARD_TEXT with True. The keys 21, 22, 25 and
        ' 26 are not consecutive.
        Values_property_Dictionary.Add(21, New ValnoTix.Types.propertyItem("Var_Min", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MINVAL"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT_BOX, Nothing, Nothing, Nothing, False, True, ValuesBar.EnabledControlForeColor))
        Values_property_Dictionary.Add(22, New ValnoTix.Types.propertyItem("Var_MinEdit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MINCUST"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, True, True))
        Values_property_Dictionary.Add(25, New ValnoTix.Types.propertyItem("Var_MaxEdit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAXCUST"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_TEXT, Nothing, Nothing, Nothing, True, True))
        Values_property_Dictionary.Add(26, New ValnoTix.Types.propertyItem("Var_Max", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAXVAL"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT_BOX, Nothing, Nothing, Nothing, False, True, ValuesBar.EnabledControlForeColor))

        propertyGroupDictionary.Add(2, New ValnoTix.Types.propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP"), Values_property_Dictionary, True, True))

        'propertyGroup events
        '--------------------
        Dim event_property_Dictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        ' Exportable uses True and ElfOriented, the same flag pattern as UseMaxSize.
        event_property_Dictionary.Add(60, New ValnoTix.Types.propertyItem("Exportable", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTTOASAP2"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_LOGIC, Nothing, Nothing, Nothing, True, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented))
        ' The empty positions skip optional parameters so that the localized tooltip lands in the
        ' last argument.
        event_property_Dictionary.Add(61, New ValnoTix.Types.propertyItem("Open", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE"), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.STANDARD_LOGIC, Nothing, Nothing, Nothing, True, True, , , , , , VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "OPENVARIABLE")))

        propertyGroupDictionary.Add(6, New ValnoTix.Types.propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP"), event_property_Dictionary, True, True))

        'propertyGroup Notes
        '--------------------
        Dim notes_property_Dictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        Dim notes_Header_value As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NOTES")
        ' The item's last argument is the localized "double click to edit" menu entry, and its
        ' initial value is an empty string.
        notes_property_Dictionary.Add(70, New ValnoTix.Types.propertyItem("Notes", notes_Header_value, ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.OPEN_DIALOGX_NOTES, Nothing, "", Nothing, True, True, , , , , , VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "DOUBLE_CLICK_TO_EDIT")))
        propertyGroupDictionary.Add(7, New ValnoTix.Types.propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NOTESGROUP"), notes_property_Dictionary, True, True))

        ' All groups go to the bar in one call, after every item dictionary has been filled.
        ValuesBar.AddGroups(propertyGroupDictionary)
        ' End of propertyGroup
        '----------------------------------------------

        AddHandler ValuesBar.SomethingHasHappened, AddressOf HandlePropertyItemChanged

    End Sub


#End Region

End Class
End Namespace
