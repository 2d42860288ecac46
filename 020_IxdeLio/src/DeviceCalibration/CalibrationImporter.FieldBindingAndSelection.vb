' Helpers for a calibration device editor, falling into three groups. Modal pick-lists let the
' user choose an ELF symbol address, a calibration scaling, a formula or an increment from the
' active device's data. Thin wrappers commit a text box's value into a data row through
' BindTextBoxValue, but only when the box is enabled and editable. Small UI helpers cover tab
' order, key handling, LIKE-pattern escaping and red highlighting of zero-valued pairs. Every
' pick-list follows the same sequence: localize the form, configure its My_ fields, load it, raise
' the shared extern_DialogIsActive flag around ShowDialog, then read record 0 of My_Record and
' dispose the form.
Imports IxdeLio
Imports IxneLor
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik

Namespace DeviceCalibration
Partial Module CalibrationImporter


    ''' <summary>
    ''' Returns the Address of the symbol the user picks, or currentAddress unchanged when the
    ''' dialog closes with no record, so cancelling is harmless for the caller.
    ''' </summary>
    Public Function SelectElfSymbolAddress(ByVal currentAddress As String) As String
        ' Defaulting the result to the incoming address is what makes a cancelled dialog return
        ' the caller's own value.
        Dim rit_selection As String = currentAddress

        ' The current device's ELFCheck_Table is set to Nothing each time this picker opens,
        ' before the list form is created.
        DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table = Nothing

        Dim ELFList As New FrmListaOggettiELF
        ' Localized texts are loaded into the form first; the window title is then assigned
        ' explicitly from the device-editor menu entry.
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, ELFList, "frmListaOggettiELF", True)
        ELFList.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_SYMBOLS_ALL", Nothing)

        'INIZIALIZZAZIONE VARIABILI PER SHOW DIALOGO
        ELFList.My_ShowAllExistingItems = False
        ' Single selection with no records and My_Record set to Nothing; the check after
        ' ShowDialog depends on My_Record starting as Nothing to detect that nothing was chosen.
        ELFList.My_CompleteArrays = False
        ELFList.My_ShowStaticVariables = False
        ELFList.My_ShowStructuredVariablesAsArrays = False
        ELFList.My_MultiSelectFlag = False
        ELFList.My_RecordsCount = 0
        ELFList.My_Record = Nothing

        ' Creates a first table only when the form has none; all column definitions below go into
        ' Tables(0) whatever its name.
        If ELFList.My_Dataset.Tables.Count = 0 Then ELFList.My_Dataset.Tables.Add("Tabella0")
        ELFList.My_Rowfilter = ""
        ' Fourteen columns are defined here; Address matters most, being the sort column, the
        ' search field and the value read back after the dialog.
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("_isUsed", 1, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Index", 4, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Livello", 10, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Static", 1, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Module", 10, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Function", 10, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Name", 10, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Address", 10, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Size", 4, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("NByteSingleValue", 4, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("ELFVarType", 2, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("First", 1, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("FullName", 10, Nothing))
        ELFList.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("StructuredVariables", 1, Nothing))
        ELFList.My_ColumnNameToSort = "Address"
        ' ReDim (8, 1) gives nine rows by two columns: column 0 holds a data column name, column 1
        ' its header text. Index, NByteSingleValue, ELFVarType, First and FullName are not listed,
        ' so only nine of the fourteen columns are named for display.
        ReDim ELFList.My_ElfColumnsToShow(8, 1)
        ELFList.My_ElfColumnsToShow(0, 0) = "_isUsed" : ELFList.My_ElfColumnsToShow(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT112", Nothing)
        ' Livello gets a literal "-" header instead of a localized text.
        ELFList.My_ElfColumnsToShow(1, 0) = "Livello" : ELFList.My_ElfColumnsToShow(1, 1) = "-"
        ELFList.My_ElfColumnsToShow(2, 0) = "Static" : ELFList.My_ElfColumnsToShow(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT107", Nothing)
        ELFList.My_ElfColumnsToShow(3, 0) = "Module" : ELFList.My_ElfColumnsToShow(3, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT110", Nothing)
        ELFList.My_ElfColumnsToShow(4, 0) = "Function" : ELFList.My_ElfColumnsToShow(4, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT111", Nothing)
        ELFList.My_ElfColumnsToShow(5, 0) = "Name" : ELFList.My_ElfColumnsToShow(5, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT100", Nothing)
        ELFList.My_ElfColumnsToShow(6, 0) = "Address" : ELFList.My_ElfColumnsToShow(6, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT101", Nothing)
        ELFList.My_ElfColumnsToShow(7, 0) = "Size" : ELFList.My_ElfColumnsToShow(7, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT102", Nothing)
        ELFList.My_ElfColumnsToShow(8, 0) = "StructuredVariables" : ELFList.My_ElfColumnsToShow(8, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT113", Nothing)

        ' Loading and the four Set calls come only after the schema, the column list and every
        ' option flag above are assigned.
        ELFList.CaricaValoriElfici()
        ELFList.SetAllValues()
        ELFList.SetShowAllExistingItems()
        ELFList.SetStaticVariables()
        ELFList.SetStructuredVariablesAsArrays()

        ' Asks the dialog to locate the row whose Address equals the incoming address.
        ELFList.My_ElementToFindField = "Address"
        ELFList.My_ElementToFind = currentAddress
        ' The previous flag value is saved and restored rather than reset to False, so a caller
        ' already inside another dialog still sees True afterwards.
        Dim tmpDialogIsActive As Boolean = Generico.SharedVars.extern_DialogIsActive
        Generico.SharedVars.extern_DialogIsActive = True
        ' Blocks until the user closes the list; the dialog is owned by the shared CurrentForm.
        ELFList.ShowDialog(Generico.SharedVars.CurrentForm)
        Generico.SharedVars.extern_DialogIsActive = tmpDialogIsActive

        ' Only record 0 is read, matching the single-selection setting; the form is disposed on
        ' both branches.
        If ELFList.My_Record IsNot Nothing Then
            Dim i As Int32 = 0
            rit_selection = CStr(ELFList.My_Record(i).Item("Address"))
            ELFList.Dispose()
        Else
            ELFList.Dispose()
        End If


        Return rit_selection

    End Function

    ''' <summary>
    ''' Returns True only when GetOfflineAddressFromContent recognizes the content; the name,
    ''' numeric address and element count it fills in are discarded.
    ''' </summary>
    Public Function HasOfflineAddress(ByVal content As String) As Boolean
        Dim Nome As String = ""
        Dim nAddress As UInt64
        Dim NumEl As Int64
        HasOfflineAddress = ECTDeviceFunctions.GetOfflineAddressFromContent(content, Nome, nAddress, NumEl)
        Return HasOfflineAddress

    End Function


    ''' <summary>
    ''' Commits the text box into row rowIndex of the named table of the current device's data set
    ''' and returns BindTextBoxValue's result. A disabled or read-only box, or a negative index,
    ''' returns False without touching any data.
    ''' </summary>
    Public Function ApplyTableRowToTextBox(ByVal valueBox As System.Windows.Forms.TextBox, ByVal rowIndex As Int32, ByVal tableName As System.String) As Boolean
        Dim rit As Boolean = False
        If valueBox.Enabled And valueBox.ReadOnly = False Then
            If rowIndex >= 0 Then
                rit = BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows(rowIndex), valueBox, False, "", False, False)
            End If
        End If
        Return rit
    End Function


    ''' <summary>
    ''' Same commit against a row the caller already holds; a Nothing row is skipped and the bind
    ''' result is discarded.
    ''' </summary>
    Public Sub ApplyDataRowToTextBox(ByVal valueBox As System.Windows.Forms.TextBox, ByVal dataRow As System.Data.DataRow)
        If valueBox.Enabled And valueBox.ReadOnly = False Then
            If dataRow IsNot Nothing Then
                BindTextBoxValue(dataRow, valueBox, False, "", False, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Identical to ApplyTableRowToTextBox except that the fifth BindTextBoxValue argument is True;
    ''' its result is not returned.
    ''' </summary>
    Public Sub ApplyTableRowToTextBoxWithFlag(ByVal valueBox As System.Windows.Forms.TextBox, ByVal rowIndex As Int32, ByVal tableName As System.String)
        If valueBox.Enabled And valueBox.ReadOnly = False Then
            If rowIndex >= 0 Then
                BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows(rowIndex), valueBox, False, "", True, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Row-based counterpart of the flagged variant, again passing True as the fifth argument.
    ''' </summary>
    Public Sub ApplyDataRowToTextBoxWithFlag(ByVal valueBox As System.Windows.Forms.TextBox, ByVal dataRow As System.Data.DataRow)
        If valueBox.Enabled And valueBox.ReadOnly = False Then
            If dataRow IsNot Nothing Then
                BindTextBoxValue(dataRow, valueBox, False, "", True, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' KeyDown version of the table commit: only Enter triggers the bind, so every other key, like
    ''' a disabled box or a negative row, returns False.
    ''' </summary>
    Public Function ApplyTableRowOnEnterKey(ByVal valueBox As System.Windows.Forms.TextBox, ByVal keyArgs As System.Windows.Forms.KeyEventArgs, ByVal rowIndex As Int32, ByVal tableName As System.String) As Boolean
        Dim rit As Boolean = False
        If valueBox.Enabled And valueBox.ReadOnly = False Then
            If keyArgs.KeyCode = Keys.Enter Then
                If rowIndex >= 0 Then
                    rit = BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows(rowIndex), valueBox, False, "", False, False)
                End If
            End If
        End If
        Return rit
    End Function


    ''' <summary>
    ''' Enter-only commit into a given row; nothing is returned, and a Nothing row is ignored.
    ''' </summary>
    Public Sub BindElementOfTextboxControlToDataRow(ByVal valueBox As System.Windows.Forms.TextBox, ByVal keyArgs As System.Windows.Forms.KeyEventArgs, ByVal dataRow As System.Data.DataRow)
        If valueBox.Enabled And valueBox.ReadOnly = False Then
            If keyArgs.KeyCode = Keys.Enter Then
                If dataRow IsNot Nothing Then
                    BindTextBoxValue(dataRow, valueBox, False, "", False, False)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Swaps the registry's filling-controls flag and hands back the old value. A caller can do old
    ''' = ExchangeFillingControlsFlag(True), fill controls, then ExchangeFillingControlsFlag(old) to
    ''' restore the prior state exactly.
    ''' </summary>
    Public Function ExchangeFillingControlsFlag(ByVal newValue As System.Boolean) As System.Boolean
        Dim rit_Valore As System.Boolean
        rit_Valore = DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls = newValue
        Return rit_Valore
    End Function


    ''' <summary>
    ''' Reorders the tab indexes of the container's controls using the AcrossFirst scheme of
    ''' TabOrderManager.
    ''' </summary>
    Public Sub ApplyTabOrderScheme(ByVal container As System.Windows.Forms.Control)
        Dim LTypeOrder As SMcMaster.TabOrderManager.TabScheme = SMcMaster.TabOrderManager.TabScheme.AcrossFirst
        Dim nTabMgr As New SMcMaster.TabOrderManager(container)
        nTabMgr.SetTabOrder(LTypeOrder)
    End Sub

    ''' <summary>
    ''' PreviewKeyDown handler; marking every key as an input key makes keys such as Enter, Tab and
    ''' arrows reach the control's KeyDown instead of being used by the form for navigation.
    ''' </summary>
    Public Sub AllowInputKeyOnPreview(ByVal sender As System.Object, ByVal args As System.Windows.Forms.PreviewKeyDownEventArgs)
        args.IsInputKey = True
    End Sub


    ''' <summary>
    ''' In a DataTable LIKE filter a "[" opens a character set, so wrapping it as "[[]" makes it
    ''' literal: "A[1]" becomes "A[[]1]". Only "[" is escaped.
    ''' </summary>
    Public Function EscapeLikePattern(ByVal pattern As System.String) As String
        Return pattern.Replace("[", "[[]")
    End Function

    ''' <summary>
    ''' Opens a list of the device's calibration scalings, positioned on the incoming scalingId. On
    ''' a pick it writes the chosen ID back through the ByRef parameter and returns True. On cancel
    ''' scalingId is left unchanged and the result is False.
    ''' </summary>
    Public Function SelectCalibrationScaling(ByRef scalingId As System.String) As System.Boolean
        'RICERCA DI UNA STRINGA NELLA LISTA DEGLI SCALING
        'IL PARAMETRO PASSATO E' IL VALORE DELLA STRINGA CHE E' STATA INSERITA DALL'UTENTE
        Dim App As String

        Dim esito As System.Boolean = False

        Dim Form_Lista As New FrmListaStringhePlain
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Form_Lista, "frmListaStringhePlain", True)
        Form_Lista.InizializzaRicerca(VoceDiDatabaseMenu(Generico.SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
        Form_Lista.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_SCALINGS", Nothing)
        Form_Lista.My_CancelVisibility = True

        'INIZIALIZZAZIONE VARIABILI PER SHOW DIALOGO
        Form_Lista.My_MultiSelectFlag = False
        Form_Lista.My_RecordsCount = 0
        Form_Lista.My_Record = Nothing
        Form_Lista.My_List = New DataTable
        ' The list is a Copy of the CalibrationScalings table, so sorting or filtering in the
        ' dialog works on its own structure and rows rather than the device's table.
        Form_Lista.My_List = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Copy
        Form_Lista.My_Rowfilter = ""

        Form_Lista.My_ColumnNameToSort = "ID"
        ' Five display columns, ID plus G1, O1, G2 and O2, each paired with a localized header.
        ReDim Form_Lista.My_ColumnNamesToShowInTheVariableList(4, 1)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID" : Form_Lista.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ID", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(1, 0) = "G1" : Form_Lista.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_G1", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(2, 0) = "O1" : Form_Lista.My_ColumnNamesToShowInTheVariableList(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_O1", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(3, 0) = "G2" : Form_Lista.My_ColumnNamesToShowInTheVariableList(3, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_G2", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(4, 0) = "O2" : Form_Lista.My_ColumnNamesToShowInTheVariableList(4, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_O2", Nothing)

        Form_Lista.CaricaValori()

        ' Pre-positions the list on the row whose ID matches the value the user typed.
        Form_Lista.My_ElementToFindField = "ID"
        Form_Lista.My_ElementToFind = scalingId
        Dim tmpDialogIsActive As Boolean = Generico.SharedVars.extern_DialogIsActive
        Generico.SharedVars.extern_DialogIsActive = True
        Form_Lista.ShowDialog(Generico.SharedVars.CurrentForm)
        Generico.SharedVars.extern_DialogIsActive = tmpDialogIsActive

        If Form_Lista.My_Record IsNot Nothing Then

            Dim i As Int32 = 0
            ' The first selected record's ID becomes the new scaling identifier.
            App = CStr(Form_Lista.My_Record(i).Item("ID"))

            ' esito becomes True only after the assignment succeeds; a failure is logged and the
            ' result stays False.
            Try
                scalingId = App
                esito = True
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrintError(ex.Message)
            End Try
            Form_Lista.Dispose()
        Else
            Form_Lista.Dispose()
        End If

        Return esito

    End Function


    ''' <summary>
    ''' Formula counterpart of the scaling picker, working on a copy of CalibrationFormulas. No
    ''' element to find is set, so the incoming formulaId is never read; it is only written on a
    ''' pick, and the function then returns True.
    ''' </summary>
    Public Function SelectCalibrationFormula(ByRef formulaId As System.String) As System.Boolean
        'RICERCA DI UNA STRINGA NELLA LISTA DELLE FORMULE
        'IL PARAMETRO PASSATO E' IL VALORE DELLA STRINGA CHE E' STATA INSERITA DALL'UTENTE

        Dim App As String

        Dim esito As System.Boolean = False

        Dim Form_Lista As New FrmListaStringhePlain
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Form_Lista, "frmListaStringhePlain", True)
        Form_Lista.InizializzaRicerca(VoceDiDatabaseMenu(Generico.SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
        Form_Lista.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_FORMULAS", Nothing)
        Form_Lista.My_CancelVisibility = True

        'INIZIALIZZAZIONE VARIABILI PER SHOW DIALOGO
        Form_Lista.My_MultiSelectFlag = False
        Form_Lista.My_RecordsCount = 0
        Form_Lista.My_Record = Nothing
        Form_Lista.My_List = New DataTable
        Form_Lista.My_List = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Copy
        Form_Lista.My_Rowfilter = ""

        Form_Lista.My_ColumnNameToSort = "ID"
        ' Space for five column entries is reserved, but only ID, Formula and Notes are assigned.
        ReDim Form_Lista.My_ColumnNamesToShowInTheVariableList(4, 1)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID" : Form_Lista.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COLUMN_FORMULA_ID", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(1, 0) = "Formula" : Form_Lista.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COLUMN_FORMULA_TEXT", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(2, 0) = "Notes" : Form_Lista.My_ColumnNamesToShowInTheVariableList(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COLUMN_FORMULA_NOTES", Nothing)

        Form_Lista.CaricaValori()

        Dim tmpDialogIsActive As Boolean = Generico.SharedVars.extern_DialogIsActive
        Generico.SharedVars.extern_DialogIsActive = True
        Form_Lista.ShowDialog(Generico.SharedVars.CurrentForm)
        Generico.SharedVars.extern_DialogIsActive = tmpDialogIsActive

        If Form_Lista.My_Record IsNot Nothing Then

            Dim i As Int32 = 0
            ' The selected formula's ID is taken from record 0 only.
            App = CStr(Form_Lista.My_Record(i).Item("ID"))

            Try
                formulaId = App
                esito = True
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrintError(ex.Message)
            End Try
            Form_Lista.Dispose()
        Else
            Form_Lista.Dispose()
        End If

        Return esito

    End Function


    ''' <summary>
    ''' Increment picker on a copy of the Increments table. As a Sub it reports nothing: the only
    ''' visible outcome is incrementId changing on a pick. Cancel leaves incrementId as passed, and
    ''' its incoming value is not used to position the list.
    ''' </summary>
    Public Sub SelectIncrement(ByRef incrementId As System.String)
        'RICERCA DI UNA STRINGA NELLA LISTA DEGLI INCREMENTI
        'IL PARAMETRO PASSATO E' IL VALORE DELLA STRINGA CHE E' STATA INSERITA DALL'UTENTE
        Dim App As String

        Dim Form_Lista As New FrmListaStringhePlain
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Form_Lista, "frmListaStringhePlain", True)
        Form_Lista.InizializzaRicerca(VoceDiDatabaseMenu(Generico.SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
        Form_Lista.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_IncrementS", Nothing)
        Form_Lista.My_CancelVisibility = True

        'INIZIALIZZAZIONE VARIABILI PER SHOW DIALOGO
        Form_Lista.My_MultiSelectFlag = False
        Form_Lista.My_RecordsCount = 0
        Form_Lista.My_Record = Nothing
        Form_Lista.My_List = New DataTable
        Form_Lista.My_List = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Copy
        Form_Lista.My_Rowfilter = ""

        Form_Lista.My_ColumnNameToSort = "ID"
        ' Six display columns: ID, Type and the algebraic and percentage small and large
        ' increments.
        ReDim Form_Lista.My_ColumnNamesToShowInTheVariableList(5, 1)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID" : Form_Lista.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ID", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(1, 0) = "Type" : Form_Lista.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_INCREMENTTYPE", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(2, 0) = "AlgebraicSmallIncrement" : Form_Lista.My_ColumnNamesToShowInTheVariableList(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_ALGEBRAICSMALLINCREMENT", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(3, 0) = "AlgebraicLargeIncrement" : Form_Lista.My_ColumnNamesToShowInTheVariableList(3, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_ALGEBRAICLARGEINCREMENT", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(4, 0) = "PercentageSmallIncrement" : Form_Lista.My_ColumnNamesToShowInTheVariableList(4, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_PERCENTAGESMALLINCREMENT", Nothing)
        Form_Lista.My_ColumnNamesToShowInTheVariableList(5, 0) = "PercentageLargeIncrement" : Form_Lista.My_ColumnNamesToShowInTheVariableList(5, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_PERCENTAGELARGEINCREMENT", Nothing)


        Form_Lista.CaricaValori()
        ' Column widths are adjusted after CaricaValori, so the adjustment runs on the loaded
        ' rows.
        Form_Lista.AdattaLarghezzaColonne()

        Dim tmpDialogIsActive As Boolean = Generico.SharedVars.extern_DialogIsActive
        Generico.SharedVars.extern_DialogIsActive = True
        Form_Lista.ShowDialog(Generico.SharedVars.CurrentForm)
        Generico.SharedVars.extern_DialogIsActive = tmpDialogIsActive

        If Form_Lista.My_Record IsNot Nothing Then
            Dim i As Int32 = 0
            App = CStr(Form_Lista.My_Record(i).Item("ID"))

            Try
                ' Only the ByRef assignment is guarded; a failure is logged and the caller's value
                ' may stay as it was.
                incrementId = App
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrintError(ex.Message)
            End Try
            Form_Lista.Dispose()
        Else
            Form_Lista.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Flags two label pairs independently: a pair turns red only when checkMode is 1 and both of
    ''' its labels parse to 0 through ValVirgoleDouble. Otherwise the pair gets the system Control
    ''' colour. With checkMode 1 and texts "0" and "0" the pair is red; any other checkMode clears
    ''' both pairs.
    ''' </summary>
    Public Sub MarkInvalidLabelPairs(ByVal firstLabel As System.Windows.Forms.Label, ByVal secondLabel As System.Windows.Forms.Label, ByVal thirdLabel As System.Windows.Forms.Label, ByVal fourthLabel As System.Windows.Forms.Label, ByVal checkMode As Int32)
        Dim test As String = firstLabel.Text
        ' "And" evaluates both parses and the mode test every time; the result is the same as a
        ' short-circuit test because none of the operands has side effects here.
        If ValVirgoleDouble(test, False) = 0 And ValVirgoleDouble(secondLabel.Text, False) = 0 And checkMode = 1 Then
            firstLabel.BackColor = Color.Red
            secondLabel.BackColor = Color.Red
        Else
            firstLabel.BackColor = System.Drawing.SystemColors.Control
            secondLabel.BackColor = System.Drawing.SystemColors.Control
        End If

        ' The second pair uses the same rule on the third and fourth labels, independently of the
        ' first pair's outcome.
        test = thirdLabel.Text
        If ValVirgoleDouble(test, False) = 0 And ValVirgoleDouble(fourthLabel.Text, False) = 0 And checkMode = 1 Then
            thirdLabel.BackColor = Color.Red
            fourthLabel.BackColor = Color.Red
        Else
            thirdLabel.BackColor = System.Drawing.SystemColors.Control
            fourthLabel.BackColor = System.Drawing.SystemColors.Control
        End If

    End Sub

    ''' <summary>
    ''' DoubleInput version of the same zero-pair check. A pair that is not red gets the Control
    ''' colour when its first input is disabled, and White otherwise. The second input's Enabled
    ''' state is never consulted.
    ''' </summary>
    Public Sub MarkInvalidDoubleInputPairs(ByVal firstInput As DevComponents.Editors.DoubleInput, ByVal secondInput As DevComponents.Editors.DoubleInput, ByVal thirdInput As DevComponents.Editors.DoubleInput, ByVal fourthInput As DevComponents.Editors.DoubleInput, ByVal checkMode As Int32)
        If firstInput.Value = 0 And secondInput.Value = 0 And checkMode = 1 Then
            firstInput.BackColor = Color.Red
            secondInput.BackColor = Color.Red
        Else
            If firstInput.Enabled = False Then
                firstInput.BackColor = System.Drawing.SystemColors.Control
                secondInput.BackColor = System.Drawing.SystemColors.Control
            Else
                firstInput.BackColor = Color.White
                secondInput.BackColor = Color.White
            End If
        End If
        ' The third and fourth inputs are judged independently of the first pair, with the enabled
        ' test again using only the third input.
        If thirdInput.Value = 0 And fourthInput.Value = 0 And checkMode = 1 Then
            thirdInput.BackColor = Color.Red
            fourthInput.BackColor = Color.Red
        Else
            If thirdInput.Enabled = False Then
                thirdInput.BackColor = System.Drawing.SystemColors.Control
                fourthInput.BackColor = System.Drawing.SystemColors.Control
            Else
                thirdInput.BackColor = Color.White
                fourthInput.BackColor = Color.White
            End If
        End If
    End Sub

End Module
End Namespace
