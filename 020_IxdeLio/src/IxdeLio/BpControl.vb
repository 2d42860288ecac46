' Edits one prefixed group of columns ("Var_", "BreakPoint1_" to "BreakPoint3_") of the current
' calibration row, taken from the shared-axes, curves, maps or cuboids navigator that _bpKind
' selects. The constructor builds the BpBar groups and items, keyed by propertyNumber.
' BpBarSomethingHasHappened routes every edit or button event by item type and name to a row
' write, a picker dialog or a jump to another tab. After a change it re-runs checks
' (VerificaMinimoMassimoBP, VerificaCorrettezzaFormat, reference-channel checks) that set per-item
' error flags, and EsaminaStatoDelPrefisso folds those flags into one validity state, raising
' BPPrefixStatusChanged only when that state flips. Shared-axis state (BPAsseCondiviso,
' righessecondiviso) redirects some reads to the first shared row's BreakPoint1_ columns.
Imports LandaVik
Imports ECTDbClassLibrary
Imports GallaNor
Imports IxneLor
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports IxdeLio.TableAdapterModule
Imports System.Data.EnumerableRowCollectionExtensions
Imports System.ComponentModel
Imports IxdeLio.PublicModule
Imports IxdeLio.Generico
Imports ValnoTix
Imports ValnoTix.Types
Imports RemoteDeviceManagementInterface
Imports DeviceEditorControlRegistry
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorHost

Namespace IxdeLio
Public Class BpControl

    ''' <summary>
    ''' Display names of the monotonicity choices, paired by index with MonotonicityIDList: entry i
    ''' of one list matches entry i of the other, so both lists must be filled together and in the
    ''' same order. This same List instance is handed to the Monotonicity combo item in the
    ''' constructor.
    ''' </summary>
    Public MonotonicityNameList As New List(Of String)
    ''' <summary>
    ''' Enum values paired by index with MonotonicityNameList; the lookups in both directions scan
    ''' this pair of lists linearly.
    ''' </summary>
    Public MonotonicityIDList As New List(Of LandaVik.LorneNex.MonotonicityEnum)

    ''' <summary>
    ''' True when this panel shows a shared axis; it is set through SetBpAsseCondiviso. It makes
    ''' GetItemValue read from righessecondiviso, blocks the write in BpSU_LostFocus, is passed as
    ''' the Enabled state of IncrementID after a clear or select, and disables the formula selector.
    ''' </summary>
    Private BPAsseCondiviso As Boolean

    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so the Length checks in GetItemValue and in
    ''' the reference-channel checks work before any shared rows are assigned; only element 0 is
    ''' ever read, and GetItemValue uses it only when there is exactly one row.
    ''' </summary>
    Public righessecondiviso() As DataRow = {} 'array che contiene eventuali righe che definiscono Asse condiviso

    ''' <summary>
    ''' Chooses the navigator whose current row this panel edits: 0 shared axes, 1 curves, 2 maps, 3
    ''' cuboids, as in GetBindingSource. Any other value makes GetBindingSource return Nothing.
    ''' </summary>
    Friend _bpKind As Byte
    ''' <summary>
    ''' Section given at construction and returned by GetSection; a value other than 0, together
    ''' with Type 72 to 75, disables the Min/Max and reference-channel items.
    ''' </summary>
    Private BpSezione As ControlRegistry.BpSection

    ''' <summary>
    ''' The keys of the panel's property items.
    ''' </summary>
    Private Enum propertyNumber
        ''' <summary>
        ''' Each value is the key of one BpBar item; ChangeItem, SetItemIsInError and
        ''' GetItemIsInError address items by these numbers whatever group holds them, so the
        ''' numbers must stay unique across all groups built in the constructor.
        ''' </summary>
        varLabel = 90
        varBPCount = 91
        varMonotonicity = 92
        varReferenceChannel = 93
        varReferenceChannelScaling = 94
        varIncrementID = 95
        varFactoryName = 96
        varScalingOrFormula = 20
        varMin = 21
        varMinEdit = 22
        varMaxEdit = 25
        varMax = 26
        varFormat = 33
        varUnit = 34
    End Enum
    ''' <summary>
    ''' Column prefix such as "Var_" or "BreakPoint1_". Every item name and row column this panel
    ''' touches is _prefix plus a suffix: "BreakPoint2_" &amp; "MinEdit" gives the column
    ''' BreakPoint2_MinEdit, which is also the item name the event handler matches.
    ''' </summary>
    Friend _prefix As String

    ''' <summary>
    ''' Last validity state reported through BPPrefixStatusChanged. It starts True, so the first
    ''' check raises the event only if the prefix turns out invalid.
    ''' </summary>
    Private PrefixCorrect As Boolean

    'eventi che servono verso l'esterno e la finestra chiamante
    Public Event BPCountChanged()    'caulerà quando entra o esce un BP dall'array dei BP, ovvero viene incrementato/decrementato il contatore

    ''' <summary>
    ''' Raised only by EsaminaStatoDelPrefisso, with the prefix and True for valid, and only when
    ''' the computed state differs from PrefixCorrect.
    ''' </summary>
    Public Event BPPrefixStatusChanged(Prefisso As String, PrefissoOk As Boolean)   'cambia lo stato di validità del prefisso: common, bp1, bp2, bp3

    Public Event ReloadArrayItemFromBP()

    ''' <summary>
    ''' Raised in the SelectScaling branch after a new scaling has been written to the row.
    ''' </summary>
    Public Event CheckExportToAsap2()

    ''' <summary>
    ''' Nothing in this class assigns it. Until it is True, the event handler does nothing,
    ''' EsaminaStatoDelPrefisso returns at once, CurrentBPUsesFormula returns False and the
    ''' reference-channel checks are skipped.
    ''' </summary>
    Public Navigator_inizializzato As Boolean

    Friend Function GetSection() As ControlRegistry.BpSection
        Return BpSezione
    End Function
    Public Sub SetBpAsseCondiviso(ByVal valore As Boolean)
        BPAsseCondiviso = valore
    End Sub
    Public Function GetBpAsseCondiviso() As Boolean
        Return BPAsseCondiviso
    End Function
    ''' <summary>
    ''' Returns True when the current row's Type lies in 72 to 75 inclusive, and False when there is
    ''' no current row or the Type is outside that range. VerificaMinimoMassimoBP tests the same
    ''' range on its own.
    ''' </summary>
    Public Function GetBpSenzaAssi() As Boolean
        Dim TipoSenzaAsse As Boolean = False

        Dim BSDr As DataRowView = GetBindingSource()

        If BSDr IsNot Nothing Then

            Select Case CInt(BSDr.Row.Item("Type"))
                Case 72 To 75
                    TipoSenzaAsse = True

            End Select
        End If


        Return TipoSenzaAsse
    End Function
    ''' <summary>
    ''' Builds the four property groups of BpBar. InitializeComponent must run first because BpBar
    ''' and ToolTip1 are used below, and _prefix must be stored before any item is created, since
    ''' each item name embeds it.
    ''' </summary>
    Friend Sub New(ByVal Tipo As Byte, ByVal Sezione As ControlRegistry.BpSection, ByVal ExtPrefisso As String)

        ' La chiamata è richiesta da Progettazione finestre.
        InitializeComponent()

        CalibrationImporter.ApplyTabOrderScheme(Me)

        _prefix = ExtPrefisso

        _bpKind = Tipo
        BpSezione = Sezione

        PrefixCorrect = True


        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, EditorStartup.CurrentDescriptor.Name, True)

        'preparazione della struttura che contiene i vari monotonicity che si possono applicare per il dato dell'engineering e poi per il VE
        MonotonicityNameList.Clear()
        MonotonicityIDList.Clear()
        ' The monotonicity lists are filled before the combo item is built because that item
        ' receives MonotonicityNameList itself; clearing first makes both lists restart from index
        ' 0 so names and IDs stay aligned.
        MonotonicityNameList.Add(VoceDiDatabaseMenu(SharedVars, "Lists", "MONOTONICITY101"))
        MonotonicityIDList.Add(LandaVik.LorneNex.MonotonicityEnum.monoticityDecreasing)
        MonotonicityNameList.Add(VoceDiDatabaseMenu(SharedVars, "Lists", "MONOTONICITY102"))
        MonotonicityIDList.Add(LandaVik.LorneNex.MonotonicityEnum.monotonicityIncreasing)

        BpBar.Init("", 1, contextMenuTableAsDictionary)

        ' Group dictionary keyed 0, 2, 3 and 8; each group holds an item dictionary keyed by
        ' propertyNumber values.
        Dim previousSetupGroupList As New Dictionary(Of Integer, propertyGroup)
        Dim previousSetupItemList As New Dictionary(Of Integer, propertyItem)

        ' FactoryName shows only its select button, which the event handler answers by opening the
        ' shared-axis picker in CaricaAsseCondiviso.
        Dim _FactoryName As New EditSelectRowControl()
        _FactoryName.Name = "FactoryName"
        ' Each embedded control's font is rebuilt at the bar's FontScale so it matches the scaled
        ' text of the bar.
        _FactoryName.Font = New Font(_FactoryName.Font.FontFamily, _FactoryName.Font.Size * BpBar.FontScale)
        _FactoryName.ClearCommand.Visible = False
        _FactoryName.EditCommand.Visible = False
        _FactoryName.SelectCommand.Visible = True
        previousSetupItemList.Add(propertyNumber.varFactoryName, New propertyItem(_prefix & "FactoryName", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_FACTORYNAME"), PROPERTYCONTROL_ITEMTYPE.editselectrow, _FactoryName, Nothing, Nothing, True, False))

        previousSetupItemList.Add(propertyNumber.varLabel, New propertyItem(_prefix & "Label", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_LABEL"), PROPERTYCONTROL_ITEMTYPE.edit, Nothing))

        ' The count item gets the range 1 to 65535, passed as the last two arguments of its
        ' propertyItem.
        Dim bpcount_rangeStart As Double = 1
        Dim bpcount_rangeEnd As Double = 65535
        previousSetupItemList.Add(propertyNumber.varBPCount, New propertyItem(_prefix & "Count", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_BPCOUNT"), PROPERTYCONTROL_ITEMTYPE.edit, Nothing, Nothing, Nothing, True, False, Nothing, Nothing, -1, bpcount_rangeStart, bpcount_rangeEnd))

        ' IncrementID shows clear, edit and select buttons; the event handler treats them as
        ' clearing the ID, jumping to the increments tab and choosing from the increment list.
        Dim _IncrementID As New EditSelectRowControl()
        _IncrementID.Name = "IncrementID"
        _IncrementID.Font = New Font(_IncrementID.Font.FontFamily, _IncrementID.Font.Size * BpBar.FontScale)
        _IncrementID.ClearCommand.Visible = True
        _IncrementID.EditCommand.Visible = True
        _IncrementID.SelectCommand.Visible = True
        ToolTip1.SetToolTip(_IncrementID.EditCommand, VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_COMMON_GO_TO_INCREMENT"))
        ToolTip1.SetToolTip(_IncrementID.SelectCommand, VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_COMMON_INCREMENT_LIST"))
        previousSetupItemList.Add(propertyNumber.varIncrementID, New propertyItem(_prefix & "IncrementID", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_USEDINCREMENTID"), PROPERTYCONTROL_ITEMTYPE.editselectrow, _IncrementID, Nothing, Nothing, True, True))

        ' Combo item whose choices are MonotonicityNameList; the selected text is mapped back to
        ' an enum value by GetIDMonotonicyDaDescrizioneMonotonicity.
        previousSetupItemList.Add(propertyNumber.varMonotonicity, New propertyItem(_prefix & "Monotonicity", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_MONO"), PROPERTYCONTROL_ITEMTYPE.comboBoxString, Nothing, Nothing, MonotonicityNameList, True, True, BpBar.EnabledControlForeColor))

        previousSetupGroupList.Add(0, New propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP"), previousSetupItemList))

        Dim actualSetupItemList As New Dictionary(Of Integer, propertyItem)

        Dim _SF As EditSelectScalingAndFormulaRowControl

        Dim PrefixString As String = ""

        ' The control is named after the ScalingID column while its item is named
        ' ScalingOrFormulaID. The event handler matches the item name and then the button Type
        ' strings EditScalingOrFormula, SelectScaling and SelectFormula.
        _SF = New EditSelectScalingAndFormulaRowControl() With {.Name = _prefix & "ScalingID"}
        _SF.ScalingFormula_Name.Font = New Font(_SF.ScalingFormula_Name.Font.FontFamily, _SF.ScalingFormula_Name.Font.Size * BpBar.FontScale)
        ' PrefixString is empty here, so the name label starts blank.
        _SF.ScalingFormula_Name.Text = PrefixString

        ToolTip1.SetToolTip(_SF.EditScalingOrFormula, VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA"))
        ToolTip1.SetToolTip(_SF.SelectScaling, VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST"))
        ToolTip1.SetToolTip(_SF.SelectFormula, VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_COMMON_FORMULA_LIST"))

        actualSetupItemList.Add(propertyNumber.varScalingOrFormula, New propertyItem(_prefix & "ScalingOrFormulaID", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_SCALINGID"), PROPERTYCONTROL_ITEMTYPE.editselectrow, _SF, Nothing, Nothing, True, True))
        ' Min and Max are read-only items; their text is set by VerificaMinimoMassimoBP and by the
        ' SelectScaling branch.
        actualSetupItemList.Add(propertyNumber.varMin, New propertyItem(_prefix & "Min", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_MIN"), PROPERTYCONTROL_ITEMTYPE.edittext_read_only, Nothing, Nothing, Nothing, False, True, BpBar.EnabledControlForeColor))
        actualSetupItemList.Add(propertyNumber.varMinEdit, New propertyItem(_prefix & "MinEdit", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_MINEDIT"), PROPERTYCONTROL_ITEMTYPE.edit, Nothing, Nothing, Nothing, True, True))
        actualSetupItemList.Add(propertyNumber.varMaxEdit, New propertyItem(_prefix & "MaxEdit", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_MAXEDIT"), PROPERTYCONTROL_ITEMTYPE.edit, Nothing, Nothing, Nothing, True, True))
        actualSetupItemList.Add(propertyNumber.varMax, New propertyItem(_prefix & "Max", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_MAX"), PROPERTYCONTROL_ITEMTYPE.edittext_read_only, Nothing, Nothing, Nothing, False, True, BpBar.EnabledControlForeColor))

        previousSetupGroupList.Add(2, New propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP"), actualSetupItemList))

        Dim thirdSetupItemList As New Dictionary(Of Integer, propertyItem)

        thirdSetupItemList.Add(propertyNumber.varFormat, New propertyItem(_prefix & "Format", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_FORMAT"), PROPERTYCONTROL_ITEMTYPE.edit, Nothing, Nothing, Nothing, True, True))
        thirdSetupItemList.Add(propertyNumber.varUnit, New propertyItem(_prefix & "Unit", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_UNIT"), PROPERTYCONTROL_ITEMTYPE.edit, Nothing, Nothing, Nothing, True, True))
        previousSetupGroupList.Add(3, New propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP"), thirdSetupItemList))

        Dim fourthSetupItemList As New Dictionary(Of Integer, propertyItem)

        ' The reference channel offers select and clear but no edit; selecting goes through
        ' ChangeReferenceChannel_Code and clearing through ClearReferenceChannel_Code.
        Dim _RC As New EditSelectRowControl()
        _RC.Name = "ReferenceChannel"
        _RC.Font = New Font(_RC.Font.FontFamily, _RC.Font.Size * BpBar.FontScale)
        _RC.SelectCommand.Visible = True
        _RC.ClearCommand.Visible = True
        _RC.EditCommand.Visible = False

        fourthSetupItemList.Add(propertyNumber.varReferenceChannel, New propertyItem(_prefix & "ReferenceChannel", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL"), PROPERTYCONTROL_ITEMTYPE.editselectrow, _RC))
        ' This item has an empty name, so the event handler's name check ignores any event from
        ' it; it is only written from code, to show the reference channel's own scaling.
        fourthSetupItemList.Add(propertyNumber.varReferenceChannelScaling, New propertyItem("", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNELSCALING"), PROPERTYCONTROL_ITEMTYPE.edittext_read_only, Nothing, Nothing, Nothing, False, False, BpBar.EnabledControlForeColor))
        previousSetupGroupList.Add(8, New propertyGroup(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_CH_REFERENCECHANNELPROPERTYGROUP"), fourthSetupItemList))

        BpBar.AddGroups(previousSetupGroupList)

        ' Every edit and button event of the bar funnels into BpBarSomethingHasHappened.
        AddHandler BpBar.SomethingHasHappened, AddressOf BpBarSomethingHasHappened

    End Sub

    ''' <summary>
    ''' Handles every edit and button event of BpBar. Work is done only when EditorFlagFillingControls is off,
    ''' the navigator is initialised, ShowDetails is off, a current record exists, and the item has
    ''' a name and is enabled.
    ''' </summary>
    Private Sub BpBarSomethingHasHappened(sender As Object, e As EventArgs)
        Dim senderBar As PropertyControl = sender

        Dim groupNumber As Integer = 0
        Dim currentGroup As propertyGroup = Nothing
        Dim itemNumber As Integer = 0
        Dim currentitem As propertyItem = Nothing
        Dim phase As String = ""
        Dim Type As String = ""
        Dim value As Object = Nothing


        ' Fills the locals above with the group, the item, the event source Type (a button name
        ' such as "SelectCommand"), the phase (such as "Click") and the value of the event just
        ' raised.
        senderBar.GetLatestEventAttributes(groupNumber, currentGroup, itemNumber, currentitem, Type, phase, value)

        'inizializzo
        Dim ctrlvalcolor As Color = SystemColors.WindowText

        ' Updatevar and ctrlvalcolor are only passed through to SaveTextValue. MaxMinEditUpdate
        ' records whether any branch changed the row, and it gates the shared follow-up block at
        ' the end.
        Dim Updatevar As Boolean = False
        Dim MaxMinEditUpdate As Boolean = False

        If Not ControlRegistry.EditorFlagFillingControls Then
            If Navigator_inizializzato Then
                If Not CalibrationImporter.ShowDetails Then
                    If GetBindingSource() IsNot Nothing Then
                        ' Items with an empty name, such as the reference-channel scaling display,
                        ' and disabled items are ignored.
                        If Not currentitem.Name = "" And currentitem.Enabled = True Then
                            Select Case currentitem.PropertyItemType
                                Case PROPERTYCONTROL_ITEMTYPE.edit, PROPERTYCONTROL_ITEMTYPE.comboBoxBoleano
                                    ' The text columns in the first case list are saved as typed;
                                    ' any other edit or boolean combo item takes the numeric path.
                                    Dim myValue As String = CStr(value)
                                    Select Case currentitem.Name
                                        Case "Var_Label", "Var_Unit", "Var_Format",
                                             "BreakPoint1_Label", "BreakPoint1_Unit", "BreakPoint1_Format",
                                             "BreakPoint2_Label", "BreakPoint2_Unit", "BreakPoint2_Format",
                                             "BreakPoint3_Label", "BreakPoint3_Unit", "BreakPoint3_Format"
                                            ' The follow-up block is enabled, and the bar
                                            ' refreshed with the saved text, only when
                                            ' SaveTextValue reports True.
                                            If CalibrationImporter.SaveTextValue(GetBindingSource().Row, currentitem.Name, myValue, True, ctrlvalcolor, Updatevar, False, False) Then
                                                MaxMinEditUpdate = True
                                                BpBar.ChangeItem(itemNumber, Value:=myValue)
                                            End If

                                        Case Else
                                            Dim tempValue As String = myValue
                                            ' Numeric path: the typed text is parsed once, then
                                            ' one of three rules produces the string stored in the
                                            ' row.
                                            Dim numericToSave As Object = ValVirgoleDouble(tempValue)

                                            ' Count is converted with Convert.ToInt32, which
                                            ' rounds half to even, so 2.5 is stored as "2" and 3.5
                                            ' as "4".
                                            If currentitem.Name.Contains("Count") Then
                                                myValue = Convert.ToString(Convert.ToInt32(numericToSave))
                                            ElseIf (currentitem.Name.Contains("MinEdit") Or currentitem.Name.Contains("MaxEdit")) AndAlso Values_Control.TextIsNotANumber(tempValue) Then
                                                ' Text that is not a number keeps the stored limit.
                                                myValue = PreciseRepresentation(CDbl(GetBindingSource().Row(currentitem.Name)))
                                            Else
                                                ' All other numeric edits, including valid MinEdit
                                                ' and MaxEdit values, are passed through
                                                ' ApplyScalingToValue for this prefix and then
                                                ' rendered with PreciseRepresentation.
                                                CalibrationImporter.ApplyScalingToValue(_prefix, GetBindingSource(), numericToSave)
                                                myValue = PreciseRepresentation(CDbl(numericToSave))
                                            End If

                                            If CalibrationImporter.SaveTextValue(GetBindingSource().Row, currentitem.Name, myValue, True, ctrlvalcolor, Updatevar, False, False) Then
                                                MaxMinEditUpdate = True
                                            End If

                                            ' The item is refreshed with myValue whether or not
                                            ' the save reported a change, so it shows the
                                            ' normalised string, for example "2" after typing 2.5
                                            ' into Count.
                                            BpBar.ChangeItem(itemNumber, Value:=myValue)

                                    End Select

                                Case PROPERTYCONTROL_ITEMTYPE.editselectrow
                                    ' Button events of the select-row items are dispatched by item
                                    ' name, then by button Type, then by phase.
                                    Dim myValue As String = StringaNonNull(value)   'pres esempio da Asse Condiviso
                                    Select Case currentitem.Name
                                        ' FactoryName first clears MaxMinEditUpdate and sets it
                                        ' again only when the shared-axis picker changed the row's
                                        ' FactoryName, found by comparing snapshots taken before
                                        ' and after.
                                        Case _prefix & "FactoryName"
                                            MaxMinEditUpdate = False
                                            Select Case Type
                                                Case "SelectCommand"
                                                    Select Case phase
                                                        Case "Click"
                                                            myValue = CStr(GetBindingSource().Row.Item(_prefix & "FactoryName"))
                                                            Dim previousFactoryName As String = myValue
                                                            ' CaricaAsseCondiviso saves the row itself for
                                                            ' curves and maps and raises BPCountChanged; this
                                                            ' branch only compares the column afterwards.
                                                            CaricaAsseCondiviso(myValue)
                                                            If previousFactoryName <> CStr(GetBindingSource().Row.Item(_prefix & "FactoryName")) Then
                                                                MaxMinEditUpdate = True
                                                            End If
                                                    End Select
                                            End Select
                                        Case _prefix & "IncrementID"
                                            Select Case Type
                                                Case "ClearCommand"
                                                    ' Clear_Increment_Code asks for confirmation and
                                                    ' returns True only on Yes; the empty ID is then
                                                    ' saved and the prefix state re-examined.
                                                    If Clear_Increment_Code(myValue) Then
                                                        If CalibrationImporter.SaveTextValue(GetBindingSource.Row, currentitem.Name, "", True, ctrlvalcolor, Updatevar, False, False) Then
                                                            BpBar.ChangeItem(itemNumber, Value:="", Enabled:=BPAsseCondiviso)
                                                            MaxMinEditUpdate = True
                                                            EsaminaStatoDelPrefisso()
                                                        End If
                                                    End If

                                                Case "EditCommand"
                                                    Select Case phase
                                                        Case "Click"
                                                            ' Switches to the increments tab and selects the row
                                                            ' whose ID equals the item's value.
                                                            JumpToIncrements(myValue)

                                                    End Select
                                                Case "SelectCommand"
                                                    Select Case phase
                                                        Case "Click"
                                                            ' The current ID is read from the row, not from the
                                                            ' event value, and SelectIncrement may replace it.
                                                            ' The row is written only if the result differs from
                                                            ' the stored ID.
                                                            myValue = CStr(GetBindingSource().Row.Item(_prefix & "IncrementID"))
                                                            CalibrationImporter.SelectIncrement(myValue)

                                                            If CStr(GetBindingSource().Row.Item(_prefix & "IncrementID")) <> myValue Then
                                                                BpBar.ChangeItem(itemNumber, Value:=myValue, Enabled:=BPAsseCondiviso)
                                                                GetBindingSource().Row.Item(_prefix & "IncrementID") = myValue

                                                                CalibrationImporter.DoNothing()

                                                                ' The device is marked as changed right after the
                                                                ' direct column write, because this path writes the
                                                                ' column itself instead of going through
                                                                ' SaveTextValue.
                                                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                                                                ' Re-validates the new ID against the Increments
                                                                ' table so an unknown ID is flagged at once.
                                                                VerificaCorrettezzaIncrements()
                                                                MaxMinEditUpdate = True

                                                            End If
                                                    End Select

                                            End Select

                                        Case _prefix & "ReferenceChannel"
                                            Select Case Type
                                                Case "ClearCommand"
                                                    ' Both reference-channel helpers take the value
                                                    ' ByRef and have already saved the row when they
                                                    ' return; the bar is updated only when the helper
                                                    ' changed the value.
                                                    Dim referencechannel_value As String = myValue
                                                    ClearReferenceChannel_Code(referencechannel_value)
                                                    If myValue <> referencechannel_value Then

                                                        BpBar.ChangeItem(itemNumber, Value:=referencechannel_value)
                                                        ' Clearing the channel also blanks and disables the
                                                        ' scaling display; selecting enables it only when a
                                                        ' non-empty channel came back.
                                                        BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=False)
                                                        MaxMinEditUpdate = True
                                                    End If
                                                Case "SelectCommand"
                                                    Dim referencechannel_value As String = myValue
                                                    ChangeReferenceChannel_Code(referencechannel_value)
                                                    If myValue <> referencechannel_value Then
                                                        BpBar.ChangeItem(itemNumber, Value:=referencechannel_value)
                                                        BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Enabled:=(referencechannel_value <> ""))
                                                        MaxMinEditUpdate = True

                                                    End If

                                            End Select
                                            ' Runs after every button event of this item, changed
                                            ' or not, and ends by re-checking scaling coherence
                                            ' through
                                            ' TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel.
                                            CheckReferenceChannelValidity()

                                        Case _prefix & "ScalingOrFormulaID" '20
                                            Select Case Type
                                                Case "EditScalingOrFormula"
                                                    Select Case phase
                                                        Case "Click"
                                                            ' Goes to the formulas tab if the row has a
                                                            ' FormulaID, otherwise to the scalings tab;
                                                            ' MaxMinEditUpdate is set so that the follow-up
                                                            ' checks still run.
                                                            JumpToScalingOrFormula(myValue)
                                                            MaxMinEditUpdate = True

                                                    End Select

                                                Case "SelectScaling"
                                                    Select Case phase
                                                        Case "Click"
                                                            ' SelectScaling starts from the stored ScalingID,
                                                            ' and only a True result from
                                                            ' SelectCalibrationScaling leads to any write.
                                                            myValue = StringaNonNull(GetBindingSource().Row, _prefix & "ScalingID")
                                                            Dim scalingvalue As String = myValue
                                                            If CalibrationImporter.SelectCalibrationScaling(myValue) Then
                                                                'controllo l'eventuale formula eliminata
                                                                MaxMinEditUpdate = StringaNonNull(GetBindingSource.Row.Item(_prefix & "FormulaID")) <> ""
                                                                ' Choosing a scaling always drops the FormulaID.
                                                                ' Because MaxMinEditUpdate was just set True
                                                                ' whenever a formula existed, the row is rewritten
                                                                ' even if the same scaling is picked again; for
                                                                ' example, with ScalingID "S1" and FormulaID "F1",
                                                                ' picking "S1" still writes.
                                                                GetBindingSource.Row.Item(_prefix & "FormulaID") = ""

                                                                If myValue <> scalingvalue Or MaxMinEditUpdate Then
                                                                    GetBindingSource.Row.Item(_prefix & "ScalingID") = myValue

                                                                    CalibrationImporter.DoNothing()

                                                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                                                                    ' VerificaMinimoMassimoBP runs here and again after
                                                                    ' ConfigureBreakPointScalingRow, so the error flags
                                                                    ' are recomputed once the scaling row has been
                                                                    ' configured.
                                                                    VerificaMinimoMassimoBP()
                                                                    RaiseEvent CheckExportToAsap2()
                                                                    BpBar.ChangeItem(itemNumber, Value:=myValue)
                                                                    ' Min and Max are re-read from the row only after
                                                                    ' this call, so the displayed limits include any
                                                                    ' recalculation it makes for the new scaling.
                                                                    ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(GetBindingSource.Row)
                                                                    BpBar.ChangeItem(propertyNumber.varMin, Value:=NUM_to_STRINGA_decimali_significativi(GetBindingSource().Row(_prefix & "Min"), 10))
                                                                    BpBar.ChangeItem(propertyNumber.varMax, Value:=NUM_to_STRINGA_decimali_significativi(GetBindingSource().Row(_prefix & "Max"), 10))
                                                                    ' The trailing pair of arguments bounds each edit
                                                                    ' item: MinEdit by Min and MaxEdit, and MaxEdit by
                                                                    ' MinEdit and Max. For example, Min 0, Max 100,
                                                                    ' MinEdit 10 and MaxEdit 90 give the ranges 0 to 90
                                                                    ' and 10 to 100.
                                                                    BpBar.ChangeItem(propertyNumber.varMinEdit, Nothing, NUM_to_STRINGA_decimali_significativi(GetBindingSource().Row(_prefix & "MinEdit"), 10), Nothing, Nothing, Nothing, Nothing, Nothing, GetBindingSource().Row(_prefix & "Min"), GetBindingSource().Row(_prefix & "MaxEdit"))
                                                                    BpBar.ChangeItem(propertyNumber.varMaxEdit, Nothing, NUM_to_STRINGA_decimali_significativi(GetBindingSource().Row(_prefix & "MaxEdit"), 10), Nothing, Nothing, Nothing, Nothing, Nothing, GetBindingSource().Row(_prefix & "MinEdit"), GetBindingSource().Row(_prefix & "Max"))

                                                                    CalibrationImporter.ConfigureBreakPointScalingRow(Me)

                                                                    VerificaMinimoMassimoBP()

                                                                    MaxMinEditUpdate = True

                                                                End If

                                                            End If

                                                    End Select

                                                Case "SelectFormula"
                                                    Select Case phase
                                                        Case "Click"
                                                            ' SelectFormula writes only when the chosen ID
                                                            ' differs from the stored one.
                                                            myValue = StringaNonNull(GetBindingSource().Row, _prefix & "FormulaID")
                                                            Dim formulavalue As String = myValue
                                                            If CalibrationImporter.SelectCalibrationFormula(myValue) Then
                                                                If myValue <> formulavalue Then
                                                                    ' Exportable has no prefix, so picking a formula for
                                                                    ' any axis clears it for the whole row.
                                                                    GetBindingSource().Row.Item("Exportable") = False
                                                                    GetBindingSource().Row.Item(_prefix & "FormulaID") = myValue

                                                                    CalibrationImporter.DoNothing()

                                                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                                                                    Dim tempEditSelectScalingAndFormulaRowControl As New EditSelectScalingAndFormulaRowControl()

                                                                    ' The item receives a fresh control twice: first
                                                                    ' with no value to force a redraw, then carrying the
                                                                    ' formula ID. Its formula button stays enabled only
                                                                    ' when this is not a shared axis.
                                                                    BpBar.ChangeItem(itemNumber, tempEditSelectScalingAndFormulaRowControl)    'forzo il refresh inserendo un controllo nuovo
                                                                    tempEditSelectScalingAndFormulaRowControl.SelectFormula.Enabled = Not BPAsseCondiviso
                                                                    BpBar.ChangeItem(itemNumber, tempEditSelectScalingAndFormulaRowControl, Value:=myValue)

                                                                    ' With a formula, the bounds of MinEdit and MaxEdit
                                                                    ' are opened to the full Double range, matching
                                                                    ' VerificaMinimoMassimoBP, which skips the Min/Max
                                                                    ' range checks when a formula is used.
                                                                    BpBar.ChangeItem(propertyNumber.varMinEdit, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.MinValue, Double.MaxValue)
                                                                    BpBar.ChangeItem(propertyNumber.varMaxEdit, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.MinValue, Double.MaxValue)
                                                                    MaxMinEditUpdate = True
                                                                End If
                                                            End If
                                                    End Select
                                            End Select

                                    End Select

                                Case PROPERTYCONTROL_ITEMTYPE.comboBoxString
                                    Select Case currentitem.Name
                                        Case _prefix & "Monotonicity"
                                            ' The combo reports the display text; it is mapped
                                            ' back to an enum value and written only when it
                                            ' differs from the stored monotonicity.
                                            Dim monotonicityID As LandaVik.LorneNex.MonotonicityEnum = GetIDMonotonicyDaDescrizioneMonotonicity(CStr(value))
                                            If monotonicityID <> CalibrationImporter.GetMonotonicity(GetBindingSource().Row, _prefix) Then
                                                GetBindingSource().Row.Item(_prefix & "Monotonicity") = monotonicityID

                                                CalibrationImporter.DoNothing()

                                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                                                MaxMinEditUpdate = True
                                            End If
                                    End Select

                            End Select

                            ' Follow-up block shared by every branch that changed the row.
                            If MaxMinEditUpdate Then
                                ' After a MinEdit or MaxEdit edit, both items are refreshed
                                ' together, because each one's allowed range depends on the
                                ' other's new value.
                                If currentitem.Name.Contains("MaxEdit") Or currentitem.Name.Contains("MinEdit") Then
                                    BpBar.ChangeItem(propertyNumber.varMinEdit, Nothing, NUM_to_STRINGA_decimali_significativi(GetBindingSource().Row(_prefix & "MinEdit"), 10), Nothing, Nothing, Nothing, Nothing, Nothing, GetBindingSource().Row(_prefix & "Min"), GetBindingSource().Row(_prefix & "MaxEdit"))
                                    BpBar.ChangeItem(propertyNumber.varMaxEdit, Nothing, NUM_to_STRINGA_decimali_significativi(GetBindingSource().Row(_prefix & "MaxEdit"), 10), Nothing, Nothing, Nothing, Nothing, Nothing, GetBindingSource().Row(_prefix & "MinEdit"), GetBindingSource().Row(_prefix & "Max"))

                                End If

                                ' Order matters: these checks set the item error flags first, then
                                ' EsaminaStatoDelPrefisso folds the flags into the prefix state.
                                VerificaMinimoMassimoBP()
                                VerificaCorrettezzaFormat()


                                EsaminaStatoDelPrefisso()


                                ' A count change on Var_, BreakPoint1_ or BreakPoint2_ raises
                                ' BPCountChanged; BreakPoint3_ is excluded.
                                If currentitem.Name = _prefix & "Count" Then    'se è stato modificato il contatore farò sparire o apparire altri BP
                                    If _prefix <> "BreakPoint3_" Then
                                        RaiseEvent BPCountChanged()
                                    End If
                                End If

                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                                CalibrationImporter.UpdateChangeFlagAndRefresh()


                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Linear scan of the paired lists. An unknown description, or empty lists, yield the enum
    ''' value 0.
    ''' </summary>
    Public Function GetIDMonotonicyDaDescrizioneMonotonicity(ByVal DescrizioneMonotonicity As String) As LandaVik.LorneNex.MonotonicityEnum
        Dim MonotonicityID As LandaVik.LorneNex.MonotonicityEnum = CType(0, LandaVik.LorneNex.MonotonicityEnum)
        For i As Integer = 0 To MonotonicityNameList.Count - 1
            If MonotonicityNameList(i) = DescrizioneMonotonicity Then
                MonotonicityID = MonotonicityIDList(i)
                Exit For
            End If
        Next
        Return MonotonicityID
    End Function
    ''' <summary>
    ''' Reverse lookup through the same index pairing; an ID with no entry returns an empty string.
    ''' </summary>
    Public Function GetDescrizioneMonotonicityDaIDMonotonicy(ByVal IDMonotonicity As Integer) As String
        Dim MonotonicityDescription As String = ""

        For i As Integer = 0 To MonotonicityIDList.Count - 1
            If MonotonicityIDList(i) = IDMonotonicity Then
                MonotonicityDescription = MonotonicityNameList(i)
                Exit For
            End If
        Next

        Return MonotonicityDescription
    End Function



    ''' <summary>
    ''' Returns the current DataRowView of the navigator chosen by _bpKind, or Nothing when that
    ''' navigator has no BindingSource or no current item, or when _bpKind is not 0 to 3.
    ''' </summary>
    Public Function GetBindingSource() As DataRowView
        Select Case _bpKind
            Case 0
                If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource IsNot Nothing Then
                    If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Case 1
                If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource IsNot Nothing Then
                    If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Case 2
                If ControlRegistry.GetMapsMain().MyNavigator.BindingSource IsNot Nothing Then
                    If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Case 3

                If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource IsNot Nothing Then
                    If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
        End Select

        Return Nothing
    End Function



    ''' <summary>
    ''' Lets the user choose a reference channel, returns it through ReferenceChannelBoxText and
    ''' saves it to the row unless controls are being filled. On an ElfOriented device the choice
    ''' comes from a list of validated Channels rows; otherwise the user types a TabAdr number.
    ''' </summary>
    Public Sub ChangeReferenceChannel_Code(ByRef ReferenceChannelBoxText As String)
        Dim valore = ReferenceChannelBoxText

        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim Frm As New FrmListaStringhePlain()
            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Frm, "frmListaStringhePlain", True)
            Frm.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_SOURCE")
            Frm.My_MultiSelectFlag = False
            Frm.My_RecordsCount = 0
            Frm.My_Record = Nothing
            Frm.My_List = New DataTable

            Frm.My_Rowfilter = ""
            ' For prefix "Var_" the filter becomes "(FactoryName <> '') AND (Type % 2 = 1) AND
            ' (Validated=true)", which keeps only odd Type values; for breakpoints it is
            ' "(FactoryName <> '') AND (Validated=true)".
            Dim risultato As String = "(FactoryName <> '')"
            Dim tipofiltroparticolare As String
            If _prefix = "Var_" Then 'Var_IsCalibrationVariable
                tipofiltroparticolare = "(Type % 2 = 1)"    'solo per le variabili devo aggiungere un filtro particolare 
            Else
                tipofiltroparticolare = ""
            End If
            If tipofiltroparticolare = "" Then
                risultato += " AND (Validated=true)"
            Else
                risultato = risultato & " AND " & tipofiltroparticolare & " AND (Validated=true)"
            End If

            Frm.My_ColumnNameToSort = ""
            ' The list works on a DataTable.Copy of Channels, so filtering and sorting it leave
            ' the device data set untouched.
            Frm.My_List = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Copy
            DataTableSelect(Frm.My_List, risultato, "FactoryName")


            Dim EditRec(0, 1) As String
            EditRec(0, 0) = "FactoryName"
            EditRec(0, 1) = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME")


            Frm.My_ColumnNamesToShowInTheVariableList = EditRec

            Frm.CaricaValori()

            ' extern_DialogIsActive is forced True for the modal dialog and then restored to its
            ' earlier value rather than to False, so an outer dialog's state survives.
            Dim ExtFrmLiveEditingInProgress As Boolean = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            Frm.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = ExtFrmLiveEditingInProgress

            ' With no record chosen, the original value is returned and both the save and
            ' EsaminaStatoDelPrefisso are skipped.
            If Not Frm.My_Record Is Nothing Then
                valore = Frm.My_Record(0)("FactoryName")
                Frm.Dispose()
            Else
                Frm.Dispose()
                ReferenceChannelBoxText = valore
                Exit Sub
            End If

            ' The chosen name is looked up again with the extra condition Address <> '' and
            ' reduced by RiduciRigheInBaseACase2; exactly one remaining row is accepted.
            Dim channel_data() As DataRow

            If tipofiltroparticolare = "" Then
                channel_data = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("(FactoryName = '" & valore & "') AND (Address <> '') AND (Validated=true)")
            Else
                channel_data = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("(FactoryName = '" & valore & "') AND (Address <> '') AND " & tipofiltroparticolare & " AND (Validated=true)")
            End If

            RiduciRigheInBaseACase2(channel_data, "FactoryName", valore, True, ActiveDevice.CurrentDevice.ElfOriented)


            ' With 0 rows the channel is cleared; with more than one, message 92 is shown and the
            ' channel is cleared; with 1 row execution falls through and keeps the choice.
            Select Case channel_data.Length
                Case 0
                    ReferenceChannelBoxText = ""

                    Exit Sub
                Case 1
                Case Is > 1
                    Dim message_parameters() As String = {}

                    CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 92, message_parameters)
                    ReferenceChannelBoxText = ""

                    Exit Sub
            End Select
        Else
            Dim productValue As String = ReferenceChannelBoxText
            Dim channel_data() As DataRow
            ' ReDim to one element followed by ReDim Preserve to -1 leaves an empty array, so the
            ' loop condition starts out true.
            ReDim channel_data(0)
            ReDim Preserve channel_data(-1)
            Dim annullato As Boolean
            ' The prompt repeats until a TabAdr match is found or the user cancels. A blank entry
            ' sets valore to "" and asks again. Cancelling returns valore as it stands: the last
            ' non-blank entry typed, "" after a blank entry, or the original value.
            Do
                Dim message_parameters() As String = {}
                ' Prompt 20 is pre-filled with the original text and receives the character set
                ' "0123456789".
                Dim ingresso As String = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 20, message_parameters, productValue, "0123456789", annullato, False)
                If annullato Then
                    ReferenceChannelBoxText = valore
                    Exit Sub
                ElseIf Trim(ingresso) <> "" Then
                    valore = Trim(ingresso)
                    channel_data = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("TabAdr=" & Trim(Str(valore)))
                Else
                    ReDim Preserve channel_data(-1)
                    valore = ""
                End If
            Loop While channel_data.Length = 0
        End If
        ReferenceChannelBoxText = valore

        ' When EditorFlagFillingControls is set, the value is only returned and not written to the row.
        If Not ControlRegistry.EditorFlagFillingControls Then
            ' The row is taken straight from the navigator chosen by _bpKind; when there is no
            ' current row, the save is skipped.
            Select Case _bpKind
                Case 0
                    If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
                Case 1
                    If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
                Case 2
                    If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
                Case 3
                    If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
            End Select
        End If

        ' Runs after both the list path and the typed path have accepted a value, whether or not
        ' the row was written.
        EsaminaStatoDelPrefisso()

    End Sub
    ''' <summary>
    ''' Asks for confirmation before clearing, with No as the default button; on No the text is left
    ''' untouched and nothing else runs.
    ''' </summary>
    Public Sub ClearReferenceChannel_Code(ByRef ReferenceChannelBoxText As String)
        Dim StringaUscente As String = ReferenceChannelBoxText


        Dim midarval22(0) As String

        midarval22(0) = StringaUscente


        ' Message 67 receives the current channel as its single parameter.
        Dim Risposta As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, 67, midarval22)
        If Risposta = MsgBoxResult.No Then
            Exit Sub
        End If


        ReferenceChannelBoxText = ""   'e non esco anche se è vuoto perchè devo chiudere la lista delle limit lines

        ' Same save per _bpKind as in ChangeReferenceChannel_Code, here writing an empty string.
        If Not ControlRegistry.EditorFlagFillingControls Then
            Select Case _bpKind
                Case 0
                    If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
                Case 1
                    If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
                Case 2
                    If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
                Case 3
                    If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "ReferenceChannel", ReferenceChannelBoxText, False, Nothing, Nothing, False, False)
                    End If
            End Select
        End If

        EsaminaStatoDelPrefisso()

    End Sub

    ''' <summary>
    ''' Recomputes the MinEdit/MaxEdit error flags for the current row. With Min 0 and Max 100:
    ''' MinEdit -5 flags the minimum, MaxEdit 150 flags the maximum, and MinEdit 60 with MaxEdit 50
    ''' flags both.
    ''' </summary>
    Public Sub VerificaMinimoMassimoBP()
        Dim drr As DataRow = Nothing
        Select Case _bpKind
            Case 0
                If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 1
                If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 2
                If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 3
                If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row
        End Select


        Dim Assex_Min As Double = drr(_prefix & "Min") 'minimo dell'asse x 
        Dim Assex_Max As Double = drr(_prefix & "Max") 'massimo dell'asse x 
        Dim Assex_MinEdit As Double = drr(_prefix & "MinEdit")    'minimo inserito dall'utente (da minedit di questo bp)
        Dim Assex_MaxEdit As Double = drr(_prefix & "MaxEdit")    'massimo inserito dall'utente (da maxedit di questo bp)

        Dim Assex_ELFVarType As Byte = 0
        ' ELFVarType is read only on ElfOriented devices whose row has that column; otherwise it
        ' stays 0, so the rule for value 3 below does not apply.
        If ActiveDevice.CurrentDevice.ElfOriented And drr.Table.Columns.Contains("ELFVarType") Then Assex_ELFVarType = drr.Item("ELFVarType")

        Dim Assex_EquiSpaced As Boolean = False
        If drr.Table.Columns.Contains("EquiSpaced") Then Assex_EquiSpaced = drr.Item("EquiSpaced")

        Dim Assex_Minimum_Error As Boolean = False
        Dim Assex_Maximum_Error As Boolean = False
        ' Checks run always for Var_, and for breakpoints only when the axis is not EquiSpaced; an
        ' EquiSpaced breakpoint leaves both flags False.
        If _prefix = "Var_" Or Not Assex_EquiSpaced Then
            ' With ELFVarType 3 or a formula, Min and Max are overwritten by MinEdit and MaxEdit
            ' and shown again, so the edit values become the axis limits.
            If Assex_ELFVarType = 3 Or CurrentBPUsesFormula() Then
                drr(_prefix & "Min") = drr(_prefix & "MinEdit")
                drr(_prefix & "Max") = drr(_prefix & "MaxEdit")
                BpBar.ChangeItem(propertyNumber.varMin, Value:=NUM_to_STRINGA_decimali_significativi(CDbl(drr(_prefix & "Min")), 10))
                BpBar.ChangeItem(propertyNumber.varMax, Value:=NUM_to_STRINGA_decimali_significativi(CDbl(drr(_prefix & "Max")), 10))

            End If

            ' The range checks against Min and Max use the values read at the start of the method
            ' and are skipped when a formula is used; the MinEdit > MaxEdit check below applies in
            ' both cases.
            If Not CurrentBPUsesFormula() Then

                'controllo le limiti del minedit
                If Assex_MinEdit < Assex_Min Then
                    Assex_Minimum_Error = True
                End If
                If Assex_MinEdit > Assex_Max Then
                    Assex_Minimum_Error = True
                End If

                'controllo le limiti del maxedit
                If Assex_MaxEdit < Assex_Min Then
                    Assex_Maximum_Error = True
                End If
                If Assex_MaxEdit > Assex_Max Then
                    Assex_Maximum_Error = True
                End If
            End If


            'controllo minedit contro-maxdedit
            If Assex_MinEdit > Assex_MaxEdit Then
                Assex_Minimum_Error = True
                Assex_Maximum_Error = True

            End If

        End If


        ' Both flags are written on every call, so an earlier error is cleared once the values
        ' become consistent.
        BpBar.SetItemIsInError(propertyNumber.varMinEdit, Assex_Minimum_Error)
        BpBar.SetItemIsInError(propertyNumber.varMaxEdit, Assex_Maximum_Error)

        Dim IsLookup As Boolean = False

        ' Same Type range 72 to 75 that GetBpSenzaAssi tests; here it is passed on to
        ' CheckMinMaxVisibility_BP.
        Select Case Convert.ToInt32(drr.Item("Type"))
            Case 72 To 75
                IsLookup = True
        End Select
        CheckMinMaxVisibility_BP(Me, Assex_ELFVarType, IsLookup)

        ' Re-evaluates the prefix state with the flags just set.
        EsaminaStatoDelPrefisso()

    End Sub

    ''' <summary>
    ''' LostFocus handler for a text box: it binds the box's text back to the current row through
    ''' BindTextBoxValue, but only when this is not a shared axis, the navigator is initialised, the
    ''' box is enabled and controls are not being filled.
    ''' </summary>
    Private Sub BpSU_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If Not CalibrationImporter.ShowDetails Then
            If Not BPAsseCondiviso Then
                If Navigator_inizializzato Then
                    If DirectCast(sender, TextBox).Enabled Then
                        If Not ControlRegistry.EditorFlagFillingControls Then
                            Select Case _bpKind
                                Case 0
                                    If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                                        CalibrationImporter.BindTextBoxValue(DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, TextBox), False, _prefix, False, False)
                                    End If
                                Case 1
                                    If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                                        CalibrationImporter.BindTextBoxValue(DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, TextBox), False, _prefix, False, False)
                                    End If
                                Case 2
                                    If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                                        CalibrationImporter.BindTextBoxValue(DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, TextBox), False, _prefix, False, False)
                                    End If
                                Case 3
                                    If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                                        CalibrationImporter.BindTextBoxValue(DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, TextBox), False, _prefix, False, False)
                                    End If
                            End Select
                        End If
                    End If
                End If
                ' Runs whenever details are hidden and the axis is not shared, even when the inner
                ' conditions above skipped the write.
                EsaminaStatoDelPrefisso()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the reference channel's own scaling, with an orange background when it differs from
    ''' the scaling or formula this axis uses.
    ''' </summary>
    Public Sub TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()
        If Navigator_inizializzato Then
            ' For Type 72 to 75 outside section 0, both reference-channel items are blanked and
            ' disabled and nothing else is checked.
            If GetBpSenzaAssi() And GetSection() <> 0 Then
                BpBar.ChangeItem(propertyNumber.varReferenceChannel, Value:="", Enabled:=False, BackColor:=BpBar.DisabledControlBackColor)
                BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=False, BackColor:=BpBar.DisabledControlBackColor)
                Exit Sub
            End If

            Dim ReferenceChannel_value As String = CStr(GetBindingSource().Row.Item(_prefix & "ReferenceChannel")).Trim

            ' A breakpoint on a shared axis with no channel of its own uses the first shared row's
            ' BreakPoint1_ReferenceChannel, when
            ' ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel
            ' allows it.
            If ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                If ReferenceChannel_value = "" Then
                    If _prefix.StartsWith("BreakPoint") And GetBpAsseCondiviso() Then
                        If righessecondiviso.Length > 0 Then
                            If CStr(righessecondiviso(0).Item("BreakPoint1_ReferenceChannel")) <> "" Then
                                ReferenceChannel_value = CStr(righessecondiviso(0).Item("BreakPoint1_ReferenceChannel"))
                            End If
                        End If
                    End If
                End If
            End If


            If ReferenceChannel_value <> "" Then
                Dim scalingorformulaid As String = ""
                ' Expected ID: for shared axes and cuboids it is the row's FormulaID when
                ' non-empty, else its ScalingID. Curves and maps read the same pair from the row
                ' that FindSharedAxisRow returns, under the PrefixString it sets; if that row is
                ' Nothing or lacks the column, the expected ID stays empty.
                Select Case _bpKind
                    Case 0
                        If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                        scalingorformulaid = DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row.Item(_prefix & "ScalingID")
                        Dim FormulaID_value As String = DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row.Item(_prefix & "FormulaID")
                        If FormulaID_value <> "" Then
                            scalingorformulaid = FormulaID_value
                        End If
                    Case 1
                        If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                        Dim dr As DataRow = DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row
                        Dim PrefixString As String = ""
                        Dim tempDr As DataRow = CalibrationImporter.FindSharedAxisRow(dr, _prefix, PrefixString)
                        If tempDr IsNot Nothing Then
                            If tempDr.Table.Columns.Contains(PrefixString & "ScalingID") Then
                                scalingorformulaid = tempDr.Item(PrefixString & "ScalingID")
                                Dim scalingorformulaid_Formula As String = tempDr.Item(PrefixString & "FormulaID")
                                If scalingorformulaid_Formula <> "" Then
                                    scalingorformulaid = scalingorformulaid_Formula
                                End If
                            End If
                        End If
                    Case 2
                        If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                        Dim dr As DataRow = DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row
                        Dim PrefixString As String = ""
                        Dim tempDr As DataRow = CalibrationImporter.FindSharedAxisRow(dr, _prefix, PrefixString)
                        If tempDr IsNot Nothing Then
                            If tempDr.Table.Columns.Contains(PrefixString & "ScalingID") Then
                                scalingorformulaid = tempDr.Item(PrefixString & "ScalingID")
                                Dim scalingorformulaid_Formula As String = tempDr.Item(PrefixString & "FormulaID")
                                If scalingorformulaid_Formula <> "" Then
                                    scalingorformulaid = scalingorformulaid_Formula
                                End If
                            End If
                        End If
                    Case 3
                        If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                        scalingorformulaid = DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row.Item(_prefix & "ScalingID")
                        Dim FormulaID_value As String = DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row.Item(_prefix & "FormulaID")
                        If FormulaID_value <> "" Then
                            scalingorformulaid = FormulaID_value
                        End If
                End Select


                ' On an ElfOriented device exactly one validated channel with an address must
                ' match after reduction; zero or several matches show an empty scaling.
                If ActiveDevice.CurrentDevice.ElfOriented Then
                    Dim channel_data() As DataRow

                    Dim selectcondition As String = "(FactoryName = '" & ReferenceChannel_value & "') AND (Address <> '')"

                    Dim tipofiltroparticolare As String
                    If _prefix = "Var_" Then 'Var_IsCalibrationVariable
                        tipofiltroparticolare = "(Type % 2 = 1)"    'solo per le variabili devo aggiungere un filtro particolare 
                    Else
                        tipofiltroparticolare = ""
                    End If
                    If tipofiltroparticolare = "" Then
                        selectcondition += " AND (Validated=true)"
                    Else
                        selectcondition = selectcondition & " AND " & tipofiltroparticolare & " AND (Validated=true)"
                    End If
                    channel_data = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select(selectcondition)
                    RiduciRigheInBaseACase2(channel_data, "FactoryName", ReferenceChannel_value, True, ActiveDevice.CurrentDevice.ElfOriented)

                    If channel_data.Length = 1 Then
                        Dim Channel_ScalingID_value As String = channel_data(0).Item("Channel_ScalingID")


                        ' If the axis uses scaling "S1", a channel whose Channel_ScalingID is "S1"
                        ' is shown on the disabled back colour, and one with "S2" on orange.
                        If Channel_ScalingID_value = scalingorformulaid Then
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:=Channel_ScalingID_value, Enabled:=True, BackColor:=BpBar.DisabledControlBackColor)
                        Else
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:=Channel_ScalingID_value, Enabled:=True, BackColor:=Color.Orange)

                        End If
                    Else
                        BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=True, BackColor:=BpBar.DisabledControlBackColor)


                    End If
                Else
                    ' Otherwise the channel must be a TabAdr number: the first matching row is
                    ' used even when several match, and a non-numeric value shows an empty
                    ' scaling.
                    If IsNumeric(ReferenceChannel_value) Then

                        Dim channel_data() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("TabAdr=" & ReferenceChannel_value)

                        If channel_data.Length > 0 Then
                            Dim Channel_ScalingID_value As String = channel_data(0).Item("Channel_ScalingID")


                            If Channel_ScalingID_value = scalingorformulaid Then
                                BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:=Channel_ScalingID_value, Enabled:=True, BackColor:=BpBar.DisabledControlBackColor)
                            Else
                                BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:=Channel_ScalingID_value, Enabled:=True, BackColor:=Color.Orange)
                            End If

                        Else
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=True, BackColor:=BpBar.DisabledControlBackColor)


                        End If
                    Else
                        BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=True, BackColor:=BpBar.DisabledControlBackColor)

                    End If
                End If
            Else
                ' With no channel at all, the scaling item is blanked and disabled.
                BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=False, BackColor:=BpBar.DisabledControlBackColor)
            End If


        End If


    End Sub

    ''' <summary>
    ''' Returns the value shown for one property suffix. For a shared axis with exactly one shared
    ''' row, known suffixes are read from that row's BreakPoint1_ columns whatever this panel's
    ''' prefix, and failed reads give "" or 0. With any other number of shared rows they are fixed
    ''' defaults. Unknown suffixes, and all suffixes when the axis is not shared, read this panel's
    ''' own column.
    ''' </summary>
    Friend Function GetItemValue(ByVal prefix As String) As Object
        Dim val As Object
        If BPAsseCondiviso Then
            If righessecondiviso.Length = 1 Then
                Select Case prefix
                    Case "ReferenceChannel"
                        Dim temp As String = ""
                        Try
                            temp = CStr(righessecondiviso(0)("BreakPoint1_" & prefix))
                        Catch ex As Exception
                            temp = ""
                        End Try

                        ' If the shared row has no reference channel and a custom one is allowed,
                        ' this panel's own ReferenceChannel column is used instead.
                        If ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                            If temp = "" Then
                                Try
                                    temp = CStr(GetBindingSource().Row(_prefix & prefix))
                                Catch ex As Exception
                                    temp = ""
                                End Try
                            End If
                        End If

                        val = temp
                    Case "Label",
                         "Format",
                         "Unit"
                        Try
                            val = CStr(righessecondiviso(0)("BreakPoint1_" & prefix))
                        Catch ex As Exception
                            val = ""
                        End Try
                    Case "MinEdit",
                         "MaxEdit",
                         "Min",
                         "Max"
                        Try
                            ' A shared row holding "abc" in BreakPoint1_Min makes CDbl throw, so 0
                            ' is returned.
                            val = CDbl(righessecondiviso(0)("BreakPoint1_" & prefix))
                        Catch ex As Exception
                            val = 0
                        End Try
                    Case "Monotonicity",
                         "Count"
                        Try
                            val = CInt(righessecondiviso(0)("BreakPoint1_" & prefix))
                        Catch ex As Exception
                            val = 0
                        End Try
                    Case Else
                        val = GetBindingSource.Row(_prefix & prefix)
                End Select
            Else
                Select Case prefix
                    Case "ReferenceChannel"
                        val = ""
                    Case "Label",
                         "Format",
                         "Unit"
                        val = ""
                    Case "MinEdit",
                         "MaxEdit",
                         "Min",
                         "Max"
                        val = 0
                    Case "Monotonicity",
                         "Count"
                        val = 0
                    Case Else
                        val = GetBindingSource.Row(_prefix & prefix)
                End Select
            End If
        Else
            ' Without a current row, Count reads as 0 and every other suffix as an empty string.
            Dim currentRowView As DataRowView = GetBindingSource()
            If currentRowView IsNot Nothing Then
                val = currentRowView.Row(_prefix & prefix)
            Else
                Select Case prefix
                    Case "Count"
                        val = 0
                    Case Else
                        val = ""
                End Select
            End If
        End If

        Return val
    End Function

    ''' <summary>
    ''' Sets the error flag of the reference-channel item and the enabled state of its scaling
    ''' display, then re-examines the prefix state and the scaling coherence.
    ''' </summary>
    Public Sub CheckReferenceChannelValidity()
        If Navigator_inizializzato Then
            ' Same shared-axis fallback as in TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel,
            ' so a breakpoint that inherits its channel is validated against the inherited name.
            Dim ReferenceChannel_value As String = CStr(GetBindingSource().Row.Item(_prefix & "ReferenceChannel")).Trim

            If ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                If ReferenceChannel_value = "" Then
                    If _prefix.StartsWith("BreakPoint") And GetBpAsseCondiviso() Then
                        If righessecondiviso.Length > 0 Then
                            If CStr(righessecondiviso(0).Item("BreakPoint1_ReferenceChannel")) <> "" Then
                                ReferenceChannel_value = CStr(righessecondiviso(0).Item("BreakPoint1_ReferenceChannel"))
                            End If
                        End If
                    End If
                End If
            End If
            Dim undoInfo() As DataRow

            If ReferenceChannel_value <> "" Then
                If ActiveDevice.CurrentDevice.ElfOriented Then
                    Dim channel_data() As DataRow
                    Dim selectcondition As String = "(FactoryName ='" & ReferenceChannel_value & "') AND (Address <> '')"

                    Dim tipofiltroparticolare As String
                    If _prefix = "Var_" Then 'Var_IsCalibrationVariable
                        tipofiltroparticolare = "(Type % 2 = 1)"    'solo per le variabili devo aggiungere un filtro particolare 
                    Else
                        tipofiltroparticolare = ""
                    End If
                    If tipofiltroparticolare = "" Then
                        selectcondition += " AND (Validated=true)"
                    Else
                        selectcondition = selectcondition & " AND " & tipofiltroparticolare & " AND (Validated=true)"
                    End If

                    channel_data = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select(selectcondition)
                    RiduciRigheInBaseACase2(channel_data, "FactoryName", ReferenceChannel_value, True, ActiveDevice.CurrentDevice.ElfOriented)

                    ' Exactly one reduced match is valid; zero or several mark the item in error
                    ' and blank the scaling display.
                    If channel_data.Length = 1 Then
                        BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, False)
                    Else
                        BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, True)
                        BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=True)
                    End If
                Else
                    ' When the device is not ElfOriented, the channel must be a numeric TabAdr
                    ' present in Channels: any match clears the error, no match sets it, and a
                    ' non-numeric value is an error.
                    If IsNumeric(ReferenceChannel_value) Then
                        undoInfo = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select("TabAdr = " & ReferenceChannel_value)
                        If undoInfo.Length = 0 Then

                            BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, True)
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=True)
                        Else
                            BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, False)
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=False)
                        End If
                    Else
                        If ReferenceChannel_value = "" Then
                            BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, False)
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=False)
                        Else

                            BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, True)
                            BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=True)
                        End If
                    End If
                End If
            Else
                ' An empty channel is never an error.
                BpBar.SetItemIsInError(propertyNumber.varReferenceChannel, False)
                BpBar.ChangeItem(propertyNumber.varReferenceChannelScaling, Value:="", Enabled:=False)
            End If
            EsaminaStatoDelPrefisso()

        End If
        ' Called even when the navigator is not initialised; that method checks the flag itself.
        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()
    End Sub

    ''' <summary>
    ''' Folds the bar's error flags into one validity state. Errore starts True and becomes False at
    ''' the first item found in error, so True here means valid; it is reported through
    ''' BPPrefixStatusChanged only when it differs from PrefixCorrect.
    ''' </summary>
    Public Sub EsaminaStatoDelPrefisso()
        If Not Navigator_inizializzato Then
            Exit Sub
        End If
        Dim Errore As Boolean = True
        Dim drr As DataRow = Nothing
        Select Case _bpKind
            Case 0
                If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 1
                If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 2
                If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 3
                If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drr = DirectCast(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current, DataRowView).Row
        End Select

        'controllo lo stato dell'equispace attivato sull'albero
        Dim Assex_EquiSpaced As Boolean = False
        If drr.Table.Columns.Contains("EquiSpaced") Then Assex_EquiSpaced = drr.Item("EquiSpaced")


        ' Flags are read in the order FactoryName, Label, ScalingOrFormula, Format, Unit,
        ' ReferenceChannel, then count and edit limits; the first error decides and the rest are
        ' not read. The IncrementID and Monotonicity flags do not take part.
        If BpBar.GetItemIsInError(propertyNumber.varFactoryName) Then
            Errore = False

        Else

            If BpBar.GetItemIsInError(propertyNumber.varLabel) Then
                Errore = False
            Else
                If BpBar.GetItemIsInError(propertyNumber.varScalingOrFormula) Then
                    Errore = False
                Else
                    If BpBar.GetItemIsInError(propertyNumber.varFormat) Then
                        Errore = False
                    Else
                        If BpBar.GetItemIsInError(propertyNumber.varUnit) Then
                            Errore = False
                        Else

                            ' After ReferenceChannel, a count error counts only for breakpoints
                            ' (index above 0) that are not EquiSpaced, and MinEdit/MaxEdit errors
                            ' only when not EquiSpaced. An EquiSpaced BreakPoint1_ with MinEdit in
                            ' error therefore still reports valid.
                            If BpBar.GetItemIsInError(propertyNumber.varReferenceChannel) Then
                                Errore = False
                            Else
                                'non considero minimo/massimo/minedit/maxedit se sono valori scelti all'interno di una formula non chiedibile col rominfo globale
                                If IndiceDaPrefisso() > 0 And Not Assex_EquiSpaced And BpBar.GetItemIsInError(propertyNumber.varBPCount) Then
                                    Errore = False
                                Else
                                    If Not Assex_EquiSpaced And BpBar.GetItemIsInError(propertyNumber.varMinEdit) Then
                                        Errore = False
                                    Else
                                        If Not Assex_EquiSpaced And BpBar.GetItemIsInError(propertyNumber.varMaxEdit) Then
                                            Errore = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Comparing with PrefixCorrect keeps the event from firing again on repeated calls with
        ' the same result.
        If Errore <> PrefixCorrect Then
            PrefixCorrect = Errore
            RaiseEvent BPPrefixStatusChanged(_prefix, Errore)
        End If
    End Sub

    ''' <summary>
    ''' Maps "Var_" to 0 and "BreakPoint1_" to "BreakPoint3_" to 1 through 3; any other prefix gives
    ''' the Integer default 0.
    ''' </summary>
    Public Function IndiceDaPrefisso() As Integer
        Dim indice As Integer
        Select Case _prefix
            Case "Var_"
                indice = 0
            Case "BreakPoint1_"
                indice = 1
            Case "BreakPoint2_"
                indice = 2
            Case "BreakPoint3_"
                indice = 3
        End Select

        Return indice

    End Function
    ''' <summary>
    ''' The target tab is chosen by this row's FormulaID, not by the ID passed in. The method then
    ''' scans that navigator's list for a matching ID and moves the position there, leaving it
    ''' unchanged when nothing matches.
    ''' </summary>
    Private Sub JumpToScalingOrFormula(ByVal ScalingOrFormulaID As String)

        If Not CurrentBPUsesFormula() Then

            EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageScalings")
            For i As Integer = 0 To ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Count - 1
                Dim dr As DataRow = DirectCast(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.List(i), DataRowView).Row
                If CStr(dr("ID")) = ScalingOrFormulaID Then
                    ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Position = i
                    Exit For
                End If
            Next
        Else
            EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas")
            For i As Integer = 0 To ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Count - 1
                Dim dr As DataRow = DirectCast(ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.List(i), DataRowView).Row
                If CStr(dr("ID")) = ScalingOrFormulaID Then
                    ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Position = i
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' FormatoCorretto decides, and the flag is set or cleared on every call.
    ''' </summary>
    Public Sub VerificaCorrettezzaFormat()
        If FormatoCorretto(CStr(GetBindingSource().Row.Item(_prefix & "Format"))) = False Then
            BpBar.SetItemIsInError(propertyNumber.varFormat, True)
        Else
            BpBar.SetItemIsInError(propertyNumber.varFormat, False)
        End If
    End Sub

    ''' <summary>
    ''' An empty scaling ID is an error; otherwise the flag follows whether the ID exists in
    ''' CalibrationScalings.
    ''' </summary>
    Public Sub VerificaCorrettezzaScalings(ByVal scalingid As String)
        If GetBindingSource() Is Nothing Then Exit Sub

        If scalingid = "" Then
            BpBar.SetItemIsInError(propertyNumber.varScalingOrFormula, True)
        Else
            BpBar.SetItemIsInError(propertyNumber.varScalingOrFormula, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", scalingid))
        End If

        EsaminaStatoDelPrefisso()
        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()

    End Sub

    ''' <summary>
    ''' An empty formula ID leaves the ScalingOrFormula flag as it was; a non-empty one must exist
    ''' in CalibrationFormulas.
    ''' </summary>
    Public Sub VerificaCorrettezzaFormulas(ByVal formulaid As String)
        If formulaid <> "" Then
            BpBar.SetItemIsInError(propertyNumber.varScalingOrFormula, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationFormulas", "ID", formulaid))
        End If
        EsaminaStatoDelPrefisso()

        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()

    End Sub

    ''' <summary>
    ''' An empty IncrementID is valid; a non-empty one must exist in Increments, compared after
    ''' trimming.
    ''' </summary>
    Public Sub VerificaCorrettezzaIncrements()
        If CStr(GetBindingSource().Row.Item(_prefix & "IncrementID")).Trim = "" Then
            BpBar.SetItemIsInError(propertyNumber.varIncrementID, False)
        Else
            BpBar.SetItemIsInError(propertyNumber.varIncrementID, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("Increments", "ID", CStr(GetBindingSource().Row.Item(_prefix & "IncrementID")).Trim))
        End If
    End Sub


    Private Sub BPFactoryCodeOLBBP_LostFocus(ByVal sender As Object, ByVal e As EventArgs)

        ' Only refreshes the reference-channel scaling display, and only while details are hidden.
        If CalibrationImporter.ShowDetails Then Exit Sub

        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()

    End Sub

    ''' <summary>
    ''' Lets the user pick a shared axis by FactoryName and returns it ByRef. For curves and maps it
    ''' then saves the name and rebuilds the breakpoint settings from it.
    ''' </summary>
    Public Sub CaricaAsseCondiviso(ByRef FactoryNameText As String)
        If CalibrationImporter.ShowDetails Then Exit Sub

        Dim valore = FactoryNameText

        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim Frm As New FrmListaStringhePlain()
            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Frm, "frmListaStringhePlain", True)
            Frm.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_SHAREDAXIS")
            Frm.My_MultiSelectFlag = False
            Frm.My_RecordsCount = 0
            Frm.My_Record = Nothing
            Frm.My_List = New DataTable
            Frm.My_List = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Copy
            ' Only validated shared axes with a FactoryName and of the active calibration type
            ' (NomeDesAttivo) are offered, sorted by FactoryName.
            Frm.My_Rowfilter = "(FactoryName <> '') AND (Validated=true) AND (CalibrationTypeID='" & ActiveDevice.CurrentDevice.NomeDesAttivo & "')"
            Frm.My_ColumnNameToSort = "FactoryName"
            Dim EditRec(0, 1) As String
            EditRec(0, 0) = "FactoryName"
            EditRec(0, 1) = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME")


            Frm.My_ColumnNamesToShowInTheVariableList = EditRec

            Frm.CaricaValori()

            Dim ExtFrmLiveEditingInProgress As Boolean = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            Frm.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = ExtFrmLiveEditingInProgress

            ' Unlike the reference-channel picker, cancelling here returns an empty name rather
            ' than the previous one, and nothing is saved.
            If Not Frm.My_Record Is Nothing Then
                valore = Frm.My_Record(0)("FactoryName")
                Frm.Dispose()
            Else
                Frm.Dispose()
                valore = ""
                FactoryNameText = valore
                Exit Sub
            End If


            Dim channel_data() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Select("(FactoryName = '" & valore & "') AND (Address <> '') AND (Validated=true) AND (CalibrationTypeID='" & ActiveDevice.CurrentDevice.NomeDesAttivo & "')")
            RiduciRigheInBaseACase2(channel_data, "FactoryName", valore, True, ActiveDevice.CurrentDevice.ElfOriented)


            ' The name must resolve to exactly one validated shared axis with an address: zero
            ' matches clear it, and several show message 93 and clear it.
            Select Case channel_data.Length
                Case 0
                    valore = ""
                    FactoryNameText = valore
                    Exit Sub
                Case 1
                Case Is > 1
                    Dim message_parameters() As String = {}
                    CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 93, message_parameters)
                    valore = ""
                    FactoryNameText = valore
                    Exit Sub
            End Select

        End If

        ' Devices that are not ElfOriented skip the picker, so the incoming name is returned and
        ' saved unchanged.
        FactoryNameText = valore

        If Not ControlRegistry.EditorFlagFillingControls Then
            ' Only curves (1) and maps (2) store the name; for other kinds the value is returned
            ' without a write and without BPCountChanged.
            Select Case _bpKind
                Case 1
                    If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "FactoryName", FactoryNameText, False, Nothing, Nothing, False, False)


                        ' Order: save the name, refresh the editable breakpoint items from it,
                        ' configure the scaling row and formula state, then raise BPCountChanged
                        ' for the caller.
                        ControlRegistry.GetCurvesMain().AggiornaVariabiliModificabiliBpArray(Me, _prefix)
                        CalibrationImporter.ConfigureBreakPointScalingRow(Me)
                        CalibrationImporter.UpdateBreakpointFormulaState(Me)

                        RaiseEvent BPCountChanged()
                    End If
                Case 2
                    If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                        CalibrationImporter.SaveTextValue(DirectCast(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current, DataRowView).Row, _prefix & "FactoryName", FactoryNameText, False, Nothing, Nothing, False, False)


                        ControlRegistry.GetMapsMain().AggiornaVariabiliModificabiliBpArray(Me, _prefix)
                        CalibrationImporter.ConfigureBreakPointScalingRow(Me)
                        CalibrationImporter.UpdateBreakpointFormulaState(Me)

                        RaiseEvent BPCountChanged()
                    End If
            End Select
        End If

        EsaminaStatoDelPrefisso()

    End Sub

    Private Sub JumpToIncrements(ByRef Increments As String)
        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageIncrements")

        ' Linear scan of the increments navigator; the position stays where it was when no ID
        ' matches.
        For i As Integer = 0 To ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Count - 1
            Dim dr As DataRow = DirectCast(ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.List(i), DataRowView).Row
            If CStr(dr("ID")) = Increments Then
                ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Position = i
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Asks message 66 with the current ID as parameter; returns True only on Yes, and False on No
    ''' or any other result.
    ''' </summary>
    Public Function Clear_Increment_Code(ByVal IncrementsText As String) As Boolean
        Dim valore As Boolean = False
        Dim StringaUscente As String = IncrementsText

        Dim midarval22(0) As String

        midarval22(0) = StringaUscente


        Dim Risposta As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, 66, midarval22)
        Select Case Risposta
            Case MsgBoxResult.No
                valore = False
                Return valore
            Case MsgBoxResult.Yes
                valore = True
                Return valore
        End Select


        Return valore

    End Function

    ''' <summary>
    ''' True when this prefix's FormulaID on the current row is non-empty. Returns False before
    ''' initialisation, for _bpKind outside 0 to 3, and when there is no BindingSource or current
    ''' row.
    ''' </summary>
    Public Function CurrentBPUsesFormula() As Boolean
        If Navigator_inizializzato Then


            Dim currentbindingsourse As BindingNavigator = Nothing
            Select Case _bpKind
                Case 0
                    currentbindingsourse = ControlRegistry.GetSharedAxesMain().MyNavigator
                Case 1
                    currentbindingsourse = ControlRegistry.GetCurvesMain().MyNavigator
                Case 2
                    currentbindingsourse = ControlRegistry.GetMapsMain().MyNavigator
                Case 3
                    currentbindingsourse = ControlRegistry.GetCuboidsMain().MyNavigator
            End Select

            If Not currentbindingsourse Is Nothing Then
                If Not currentbindingsourse.BindingSource Is Nothing Then
                    If Not currentbindingsourse.BindingSource.Current Is Nothing Then
                        Return CStr(DirectCast(currentbindingsourse.BindingSource.Current, DataRowView).Row.Item(_prefix & "FormulaID")) <> ""
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Min and Max are disabled for Type 72 to 75 outside section 0, for ELFVarType 3, or when a
    ''' formula is used; the last two are the cases where VerificaMinimoMassimoBP copies
    ''' MinEdit/MaxEdit into Min/Max. The section is read from V_Control, while the items changed
    ''' belong to this panel's BpBar.
    ''' </summary>
    Public Sub CheckMinMaxVisibility_BP(ByVal V_Control As BpControl, ByVal elfvartype As Byte, ByVal TipoSenzaAsse As Boolean)
        If TipoSenzaAsse And V_Control.GetSection() <> 0 Then
            BpBar.ChangeItem(propertyNumber.varMin, Enabled:=False)
            BpBar.ChangeItem(propertyNumber.varMax, Enabled:=False)
            Exit Sub
        End If


        If elfvartype = 3 Or CurrentBPUsesFormula() Then
            BpBar.ChangeItem(propertyNumber.varMin, Enabled:=False)
            BpBar.ChangeItem(propertyNumber.varMax, Enabled:=False)
        Else
            BpBar.ChangeItem(propertyNumber.varMin, Enabled:=True)
            BpBar.ChangeItem(propertyNumber.varMax, Enabled:=True)
        End If
    End Sub

    ''' <summary>
    ''' On ElfOriented devices without a formula, round-trips the text box value through the row's
    ''' scaling: the value is converted to a binary value of NByteSinglevalue bytes, using the row's
    ''' Signed flag, then converted back and shown with NUM_to_STRINGA_decimali_significativi.
    ''' </summary>
    Public Sub AggiustaMinimoOMassioValoreBPPersonalizzatiScalati(ByVal controllo As TextBox, ByVal prefisso As String)
        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim binval As UInt64
            Dim anzbyte As Integer
            Dim signed As Boolean
            Dim phvalue As Double
            Dim neg As Boolean

            Dim m As BindingNavigator = Nothing

            Select Case _bpKind
                Case 0
                    m = ControlRegistry.GetSharedAxesMain().MyNavigator
                Case 1
                    m = ControlRegistry.GetCurvesMain().MyNavigator
                Case 2
                    m = ControlRegistry.GetMapsMain().MyNavigator
                Case 3
                    m = ControlRegistry.GetCuboidsMain().MyNavigator
            End Select
            If m IsNot Nothing Then

                If Not CurrentBPUsesFormula() Then
                    ' Any exception inside the conversion is swallowed and the text is left as
                    ' typed.
                    Try
                        Dim mSc As New ScaleConverter()

                        GetScalingParameters(DirectCast(m.BindingSource.Current, DataRowView).Row, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings"), prefisso & "ScalingID", mSc)

                        anzbyte = CInt(DirectCast(m.BindingSource.Current, DataRowView).Row.Item("NByteSinglevalue"))
                        signed = CBool(DirectCast(m.BindingSource.Current, DataRowView).Row.Item("Signed"))

                        ' Val reads only the leading numeric part with a period as decimal
                        ' separator, so "12,5" is read as 12.
                        binval = mSc.Ingtobin_X(Val(controllo.Text), anzbyte, signed, neg)
                        phvalue = mSc.BintoingDouble_X(binval, anzbyte, signed)

                        controllo.Text = NUM_to_STRINGA_decimali_significativi(phvalue, 10)

                    Catch
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws the bar's items each time its visibility changes.
    ''' </summary>
    Private Sub BpBar_VisibleChanged(o As Object, e As System.EventArgs) Handles BpBar.VisibleChanged
        BpBar.PropertyControlRefresh()
    End Sub

    Private Sub BpBar_Load(sender As Object, e As EventArgs) Handles BpBar.Load

    End Sub
End Class
End Namespace
