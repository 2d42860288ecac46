' Builds and runs the property editor for the calibration array record selected in
' MyNavigator.BindingSource. The constructor hides the control, wires key handling, loads status
' images and localized labels, and fills ArrayBar with property groups. It then subscribes
' HandlePropertyChanged to ArrayBar.SomethingHasHappened. Each accepted edit is written into the
' current DataRow, then derived values are recomputed and the record is reloaded into the editor.
' Edits are ignored while ControlRegistry says controls are being filled or values are not yet
' bound.
Imports TorriRix.Generico
Imports ValnoTix
Imports ECTDbClassLibrary
Imports IxneLor
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits UserControl

    ''' <summary>
    ''' Cleared in the constructor; TypeNameList is handed to the "Type" item as its list of
    ''' choices.
    ''' </summary>
    Public TypeNameList As New List(Of String)
    Public TypeIDList As New List(Of Integer)

    Private _isInitialized As Boolean = False
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Visible = False
        ' PreviewKeyDown on the inner control of RICERCATO_Array is routed to
        ' CalibrationImporter.AllowInputKeyOnPreview, which decides how those keys are handled.
        AddHandler RICERCATO_Array.Control.PreviewKeyDown, AddressOf CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_Array.ToolTipText = CalibrationImporter.LanguageCode
        ' Image order fixes the indexes: 0 is the exclamation mark, 1 is wrong and 2 is good, so
        ' reordering these Add calls changes what every index shows.
        _arrayImages = New ImageList
        _arrayImages.Images.Clear()
        _arrayImages.Images.Add(My.Resources.ExclamationMark)
        _arrayImages.Images.Add(My.Resources.Wrong)
        _arrayImages.Images.Add(My.Resources.Good)

        CalibrationImporter.ApplyTabOrderScheme(Me)

        ' Localized texts come from the "frmDeviceEditor" section for the selected language, the
        ' same section used for every label below.
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        MainBand.Tooltip = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND")

        ' Both lists are emptied before the "Type" item is built with TypeNameList.
        TypeNameList.Clear()
        TypeIDList.Clear()
        ArrayBar.Init("", 1, contextMenuTableAsDictionary)

        ' Groups are keyed 0, 1, 6 and 7. Dictionary.Add throws on a repeated key, so each group
        ' key and each item key must be new within its own dictionary. The item keys become the
        ' eitemID that HandlePropertyChanged passes back to ArrayBar.ChangeItem.
        Dim propertyGroupList As New Dictionary(Of Integer, Types.propertyGroup)

        Dim propertyItemListGenerale As New Dictionary(Of Integer, Types.propertyItem)
        ' The name strings such as "FactoryName" are the DataRow column names that
        ' HandlePropertyChanged reads and writes through eitem.Name.
        propertyItemListGenerale.Add(0, New Types.propertyItem("FactoryName", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_FACTORYNAME"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, Not ActiveDevice.CurrentDevice.ElfOriented, True, ArrayBar.EnabledControlForeColor))
        propertyItemListGenerale.Add(30, New Types.propertyItem("Type", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_TYPE"), Types.PROPERTYCONTROL_ITEMTYPE.EditableStaticStringList, Nothing, Nothing, TypeNameList, True, True))
        propertyItemListGenerale.Add(1, New Types.propertyItem("Address", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_ADDRESS"), Types.PROPERTYCONTROL_ITEMTYPE.StaticString, Nothing, Nothing, Nothing, False, ActiveDevice.CurrentDevice.ElfOriented, ArrayBar.EnabledControlForeColor))
        ' Offset ranges from 0 to 2^31-1, which is 2147483647, the largest Int32 value.
        propertyItemListGenerale.Add(3, New Types.propertyItem("OffsetByte", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_OFFSETBYTE"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, Not ActiveDevice.CurrentDevice.ElfOriented, True, ArrayBar.EnabledControlForeColor, , , 0, 2 ^ 31 - 1))
        ' NByte uses the same upper bound but starts at 1, unlike the offset's 0.
        Dim MIN_VALUE As Double = 1
        Dim MAX_VALUE As Double = 2 ^ 31 - 1
        propertyItemListGenerale.Add(5, New Types.propertyItem("NByte", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_NBYTE"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, Not ActiveDevice.CurrentDevice.ElfOriented, True, ArrayBar.EnabledControlForeColor, , , MIN_VALUE, MAX_VALUE))
        propertyItemListGenerale.Add(7, New Types.propertyItem("UseMaxSize", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_USEMAXSIZE"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, True, ActiveDevice.CurrentDevice.ElfOriented, ArrayBar.EnabledControlForeColor))
        propertyItemListGenerale.Add(8, New Types.propertyItem("Signed", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_SIGNED"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, Not ActiveDevice.CurrentDevice.ElfOriented, True, ArrayBar.EnabledControlForeColor))
        propertyItemListGenerale.Add(9, New Types.propertyItem("Float", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_FLOAT"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, False, ActiveDevice.CurrentDevice.ElfOriented, ArrayBar.EnabledControlForeColor))
        propertyItemListGenerale.Add(12, New Types.propertyItem("NByteSingleValue", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_NBYTESINGLEVALUE"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, False, True, ArrayBar.EnabledControlForeColor))
        propertyItemListGenerale.Add(10, New Types.propertyItem("EquiSpaced", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_EQUISPACED"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, True, True, ArrayBar.EnabledControlForeColor))
        ' This item has an empty name, so HandlePropertyChanged skips any event it raises and
        ' nothing is written back to the row.
        propertyItemListGenerale.Add(11, New Types.propertyItem("", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_THEORETICALSIZE"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, False, True, ArrayBar.EnabledControlForeColor))
        propertyGroupList.Add(0, New Types.propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP"), propertyItemListGenerale, True, True))

        Dim propertyItemListNames As New Dictionary(Of Integer, Types.propertyItem)
        ' Str puts a leading space before a positive number and Trim removes it, so language 2
        ' gives the column "VarNameL2" and, on the next line, "DescL2".
        propertyItemListNames.Add(15, New Types.propertyItem(String.Concat("VarNameL", Trim(Str(SharedVars.extern_Selected_Language))), VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, True, True))
        propertyItemListNames.Add(16, New Types.propertyItem(String.Concat("DescL", Trim(Str(SharedVars.extern_Selected_Language))), VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_DESCRIPTION"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, Nothing, Nothing, True, True))
        ' Both the enabled and visible arguments follow whether the device is ASAP3 compatible, so
        ' these two items only take part for such devices.
        propertyItemListNames.Add(17, New Types.propertyItem("ASAPName", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_ASAP3"), Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Nothing, String.Empty, Nothing, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, ArrayBar.EnabledControlForeColor))
        propertyItemListNames.Add(18, New Types.propertyItem("ASAP3UsesELFAddress", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3USESELFADDRESS"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, ArrayBar.EnabledControlForeColor))
        propertyGroupList.Add(1, New Types.propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP"), propertyItemListNames, True, True))

        Dim propertyItemListEV As New Dictionary(Of Integer, Types.propertyItem)
        propertyItemListEV.Add(60, New Types.propertyItem("Exportable", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTTOASAP2"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, True, ActiveDevice.CurrentDevice.ElfOriented))
        ' The final argument gives the item the "OPENVARIABLE" tooltip from the "ToolTip" section.
        propertyItemListEV.Add(61, New Types.propertyItem("Open", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE"), Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag, Nothing, Nothing, Nothing, True, True, , , , , , VoceDiDatabaseMenu(SharedVars, "ToolTip", "OPENVARIABLE")))
        propertyGroupList.Add(6, New Types.propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP"), propertyItemListEV, True, True))

        Dim propertyItemListNotes As New Dictionary(Of Integer, Types.propertyItem)
        propertyItemListNotes.Add(70, New Types.propertyItem("Notes", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_NOTES"), Types.PROPERTYCONTROL_ITEMTYPE.DescriptionTextBox, Nothing, String.Empty, Nothing, True, True, , , , , , VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "DOUBLE_CLICK_TO_EDIT")))
        propertyGroupList.Add(7, New Types.propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_NOTESGROUP"), propertyItemListNotes, True, True))


        ArrayBar.AddGroups(propertyGroupList)
        ' The handler is attached only after all groups are added.
        AddHandler ArrayBar.SomethingHasHappened, AddressOf HandlePropertyChanged
    End Sub

    ''' <summary>
    ''' Reads the item that raised the event from the sending PropertyControl and saves its new
    ''' value into the current row, choosing the save path by item type. Nothing happens unless the
    ''' item has a non-empty Name and is enabled. When a save succeeds, derived values are
    ''' recomputed and the editor is reloaded.
    ''' </summary>
    Private Sub HandlePropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim theControl As PropertyControl = CType(sender, PropertyControl)
        Dim etype As Integer
        Dim egroup As Types.propertyGroup = Nothing
        Dim eitemID As Integer
        Dim eitem As Types.propertyItem = Nothing
        Dim eitemName As String = ""
        Dim econtrolName As String = ""
        Dim econtrolValue As Object = Nothing
        ' Fills the local variables by reference with the attributes of the last event from that
        ' control.
        theControl.GetLatestEventAttributes(etype, egroup, eitemID, eitem, eitemName, econtrolName, econtrolValue)

        Dim fore As Color = SystemColors.WindowText
        Dim toEdit As Boolean = False, recordUpdated As Boolean = False

        If Not ControlRegistry.EditorFlagFillingControls Then
            If ControlRegistry.EditorFlagValuesBound Then
                If eitem.Name <> "" And eitem.Enabled Then
                    Select Case eitem.PropertyItemType
                        Case Types.PROPERTYCONTROL_ITEMTYPE.EditableStaticStringList
                            Select Case eitem.Name
                                Case "Type"
                                    ' The chosen name is turned into a type id, and work is done
                                    ' only when that id differs from the row's current variable
                                    ' type.
                                    Dim NewType As Integer = GetTypeIdByName(CStr(econtrolValue))
                                    If NewType <> CalibrationImporter.GetVariableType(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row) Then
                                        Dim SelectedBlockTypeID As Integer = NewType
                                        Dim newString As String = ""
                                        TYPES_LIST_SelectedIndexChanged_Code(SelectedBlockTypeID)

                                        ' If the id differs after
                                        ' TYPES_LIST_SelectedIndexChanged_Code runs, the item
                                        ' shows the id as two digits, so 7 becomes "07". Otherwise
                                        ' only newString is passed.
                                        If SelectedBlockTypeID <> NewType Then
                                            ArrayBar.ChangeItem(eitemID, Nothing, CStr(SelectedBlockTypeID).PadLeft(2, "0"c), , , , , , , , newString)
                                        Else
                                            ArrayBar.ChangeItem(eitemID, Nothing, , , , , , , , , newString)
                                        End If

                                        recordUpdated = True
                                    End If
                            End Select
                        Case Types.PROPERTYCONTROL_ITEMTYPE.TextBox
                            Dim textValue As String = CStr(econtrolValue)
                            ' SaveTextValue writes the text into the column named by eitem.Name
                            ' and returns True when it saved. Only then is the item's displayed
                            ' text updated.
                            If CalibrationImporter.SaveTextValue(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, eitem.Name, textValue, True, fore, toEdit, False, False) Then
                                ArrayBar.ChangeItem(eitemID, Nothing, textValue)
                                recordUpdated = True
                            End If
                        Case Types.PROPERTYCONTROL_ITEMTYPE.DescriptionTextBox
                            Dim textValue As String = CStr(econtrolValue)
                            ' Description text goes through the same SaveTextValue call as plain
                            ' text boxes.
                            If CalibrationImporter.SaveTextValue(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, eitem.Name, textValue, True, fore, toEdit, False, False) Then
                                ArrayBar.ChangeItem(eitemID, Nothing, textValue)
                                recordUpdated = True
                            End If
                        Case Types.PROPERTYCONTROL_ITEMTYPE.EditableFlag
                            Dim b As Boolean = CBool(econtrolValue)
                            ' The row is written only when the flag really changes, so sending
                            ' back the same value does not set the change flag.
                            If Convert.ToBoolean(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row(eitem.Name)) <> b Then
                                ' The refresh runs between SaveSuperGridState and
                                ' RestoreSuperGridState for ARRAY_ALL, so the grid state saved
                                ' before the write is restored after it.
                                CalibrationImporter.SaveSuperGridState(ARRAY_ALL)
                                DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row(eitem.Name) = b
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                CalibrationImporter.UpdateChangeFlagAndRefresh()
                                CalibrationImporter.RestoreSuperGridState(ARRAY_ALL)
                                recordUpdated = True
                            End If
                    End Select
                    ' Representation and min/max are recomputed first, then address and size are
                    ' checked. The reload runs last so the editor shows the recomputed values.
                    If recordUpdated Then
                        ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row)
                        VerificaIndirizzoESizePerDatabaseNonELF_array(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row)
                        LoadDataOfCurrentCalibrationArrayRecord()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skipped while CalibrationImporter.ShowDetails is set. Empty text is never bound to the row.
    ''' </summary>
    Private Sub HandleTypeTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ArrayTypeJocker.TextChanged
        If CalibrationImporter.ShowDetails Then Exit Sub
        If ArrayTypeJocker.Text <> "" Then
            CalibrationImporter.BindTextBoxValue(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, ArrayTypeJocker, False, "", False, False)
            LoadDataOfCurrentCalibrationArrayRecord()
        End If
    End Sub

    ''' <summary>
    ''' Updates the single-value byte count first, then the theoretical size for the table named by
    ''' NomeTabella.
    ''' </summary>
    Public Sub RicalcolaSize()
        AggiornaNBytesSingleValueArray()
        AggiornaSizeTeoricaArray(NomeTabella)
    End Sub

    ''' <summary>
    ''' The navigator's delete button passes straight to DeleteCalibationArrayItemCode.
    ''' </summary>
    Private Sub HandleDeleteItem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Array_Navigator_Elimina.Click
        DeleteCalibationArrayItemCode()
    End Sub

End Class
End Namespace
