' Lets the user pick ELF symbols in a modal list dialog and turns each picked record into a new
' row of the active device's ELF check table, then wires up the search controls of this form.
' CaricaMulti reads four display flags from per-user settings and configures FrmListaOggettiELF
' with a data table, a column map and those flags. After ShowDialog it saves the flags back and
' reads them again. If the dialog returned records, it picks a default type and size for each one,
' appends the rows, resizes the per-row arrays and refreshes the grid. The constructor caches the
' ELF check table's names before the language strings are loaded, and the two checkbox handlers
' persist or rebuild the search mode.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Imports IxneLor
Imports GallaNor
Imports ECTDbClassLibrary

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True in New before InitializeComponent runs.
    ''' </summary>
    Private _formStateApplied As Boolean = False
    ''' <summary>
    ''' Becomes True only as the last step of New, after the language strings have been applied.
    ''' </summary>
    Private _isLoaded As Boolean = False


    'INTERFACCIA INCONDIZIONATA DAPPLICATION LEVEL
    Public Sub CaricaMulti()

        'Caricamento /caric dbcaric db
        Dim ConfSettingValue As String = ""


        'Leggo i parametri di visualizzazione
        Dim TmpForm As New FrmListaOggettiELF


        ' SaveInhibitedFlag keeps the caller's extern_DialogIsActive value so it can be restored
        ' once the dialog closes.
        Dim My_CompleteArrays, My_ShowAllExistingItems, My_ShowStaticVariables, My_ShowStructuredVariablesAsArrays, SaveInhibitedFlag As Boolean

        ' Each flag is True only when Val of the stored setting equals 1; a stored "0", or any
        ' other text that parses to a different number, gives False.
        My_CompleteArrays = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "CompleteArrays", False)) = 1)

        My_ShowAllExistingItems = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "ShowAllExistingItems", False)) = 1)

        My_ShowStaticVariables = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "StaticVariables", False)) = 1)

        My_ShowStructuredVariablesAsArrays = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "StructuredVariables", False)) = 1)


        ' Structured-variables mode is forced off unless CheckDev returns True, whatever the
        ' stored setting says, so the dialog starts with it off.
        If CheckDev() = False Then
            My_ShowStructuredVariablesAsArrays = False
        End If


        Call Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, TmpForm, "frmListaOggettiELF", True)

        ' The title is assigned after the language load, so this assignment wins over any title
        ' that load set.
        TmpForm.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_SYMBOLS_COLLECTION", Nothing)

        TmpForm.My_ShowAllExistingItems = My_ShowAllExistingItems
        TmpForm.My_CompleteArrays = My_CompleteArrays
        TmpForm.My_ShowStaticVariables = My_ShowStaticVariables
        TmpForm.My_ShowStructuredVariablesAsArrays = My_ShowStructuredVariablesAsArrays

        ' Multi-select with an empty result; after the dialog, My_Record still being Nothing is
        ' what sends control to the dispose-only branch below.
        TmpForm.My_MultiSelectFlag = True
        TmpForm.My_RecordsCount = 0
        TmpForm.My_Record = Nothing
        ' A table is created only when the dataset has none, so the columns below always go into
        ' Tables(0).
        If TmpForm.My_Dataset.Tables.Count = 0 Then
            TmpForm.My_Dataset.Tables.Add("Tabella0")
        End If

        TmpForm.My_Rowfilter = "" 'imposto il filtro iniziale del puntatore sul recordset

        ' Of these columns, the code below reads back Size, FullName, NByteSingleValue, the
        ' address column and the ELF var type column for each selected record.
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("_isUsed", 1, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Index", 4, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Livello", 10, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Static", 1, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Module", 10, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Function", 10, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Name", 10, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo(Brute_Colonna_VAR_address, 10, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Size", 4, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("NByteSingleValue", 4, Nothing)) 'declare others used variable
        ' The ELF var type column gets a default of 0; each record's value is later converted with
        ' CByte, both for the Select Case and for AddChannelRow.
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo(Brute_Colonna_VAR_ELFVarType, 2, (0))) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("First", 1, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("FullName", 10, Nothing)) 'declare others used variable
        TmpForm.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("StructuredVariables", 1, Nothing)) 'declare others used variable

        ' The dialog's records are sorted by the address column.
        TmpForm.My_ColumnNameToSort = Brute_Colonna_VAR_address


        ' The bounds (8, 1) give 9 rows by 2 slots: slot 0 is the data column name and slot 1 is
        ' the header text. Index, NByteSingleValue, the ELF var type column, First and FullName
        ' exist in the table but get no entry here.
        TmpForm.My_ElfColumnsToShow = New String(8, 1) {}

        TmpForm.My_ElfColumnsToShow(0, 0) = "_isUsed" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(0, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT112", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(1, 0) = "Livello" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(1, 1) = "-"  'nome colonna
        TmpForm.My_ElfColumnsToShow(2, 0) = "Static" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(2, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT107", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(3, 0) = "Module" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(3, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT110", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(4, 0) = "Function" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(4, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT111", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(5, 0) = "Name" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(5, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT100", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(6, 0) = Brute_Colonna_VAR_address 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(6, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT101", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(7, 0) = "Size" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(7, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT102", Nothing) 'nome colonna
        TmpForm.My_ElfColumnsToShow(8, 0) = "StructuredVariables" 'nome colonna db 
        TmpForm.My_ElfColumnsToShow(8, 1) = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT113", Nothing) 'nome colonna


        ' The values are loaded only after the flags, the table and the column map have been
        ' assigned, and the four Set calls come after the load.
        TmpForm.CaricaValoriElfici()
        TmpForm.SetAllValues()
        TmpForm.SetShowAllExistingItems()
        TmpForm.SetStaticVariables()
        TmpForm.SetStructuredVariablesAsArrays()

        ' The dialog flag is raised and this form is hidden for the whole modal call, then both
        ' are put back to their earlier state.
        SaveInhibitedFlag = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        Me.Visible = False
        TmpForm.ShowDialog(SharedVars.CurrentForm)
        Me.Visible = True
        SharedVars.extern_DialogIsActive = SaveInhibitedFlag

        ' Whatever the dialog holds when it closes is saved through BoolToInt01, so toggles made
        ' inside the dialog persist for the next call.
        SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "ShowAllExistingItems", CStr(BoolToInt01(TmpForm.My_ShowAllExistingItems)), False, False)

        SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "CompleteArrays", CStr(BoolToInt01(TmpForm.My_CompleteArrays)), False, False)
        SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "StaticVariables", CStr(BoolToInt01(TmpForm.My_ShowStaticVariables)), False, False)
        SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "StructuredVariables", CStr(BoolToInt01(TmpForm.My_ShowStructuredVariablesAsArrays)), False, False)

        ' Reading the flags again means My_CompleteArrays, used below to decide Selected, reflects
        ' the stored value after the save and not the value from the start of this method.
        My_CompleteArrays = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "CompleteArrays", False)) = 1)

        My_ShowAllExistingItems = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "ShowAllExistingItems", False)) = 1)

        My_ShowStaticVariables = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "StaticVariables", False)) = 1)

        My_ShowStructuredVariablesAsArrays = (Val(SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", "StructuredVariables", False)) = 1)


        'Aggiorno l'UI
        If Not (TmpForm.My_Record Is Nothing) Then


            ' The grid is disabled and hidden while rows are appended, and only restored after the
            ' arrays are resized.
            CurrentTableGrid.Enabled = False
            CurrentTableGrid.Visible = False

            ' The loop runs backwards, so rows are appended in reverse order of the dialog's
            ' records; with 3 records J takes the values 2, 1 and 0.
            For J = TmpForm.My_RecordsCount - 1 To 0 Step -1
                Dim TmpSize As Integer = TmpForm.My_Record(J).Item("Size")
                Dim TmpVarName As String = TmpForm.My_Record(J).Item("FullName")
                Dim defaultTipo, rongh As Integer
                Dim Source_RecordIsArray As Boolean


                ' For Channels, a record whose Size differs from NByteSingleValue while
                ' NByteSingleValue is 1 gets 1024; for example Size 8 and NByteSingleValue 1.
                ' Otherwise only BistableType gives 256 and every other var type gives 0.
                If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName = "Channels" Then
                    If (CInt(TmpForm.My_Record(J).Item("Size")) <> CInt(TmpForm.My_Record(J).Item("NByteSingleValue"))) And CInt(TmpForm.My_Record(J).Item("NByteSingleValue")) = 1 Then  ' Size is must be = NByteSingleValue
                        defaultTipo = 1024
                    Else
                        Select Case CByte(TmpForm.My_Record(J).Item(Brute_Colonna_VAR_ELFVarType))
                            Case ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.NumberType
                                defaultTipo = 0
                            Case ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.BistableType
                                defaultTipo = 256
                            Case ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.StringType
                                defaultTipo = 0
                            Case Else
                                defaultTipo = 0
                        End Select
                    End If

                Else
                    ' The other tables choose the type by name and size: for example,
                    ' CalibrationCurves with Size 2 gives 4 and with any other size gives 2.
                    ' Cuboids and unknown tables take the device's ELFCheck_TipoDefault.
                    Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                        Case "CalibrationValues"
                            defaultTipo = 1
                        Case "CalibrationSharedAxes"
                            If TmpSize = 2 Then
                                defaultTipo = 61
                            Else
                                defaultTipo = 60
                            End If
                        Case "CalibrationCurves"
                            If TmpSize = 2 Then
                                defaultTipo = 4
                            Else
                                defaultTipo = 2
                            End If
                        Case "CalibrationMaps"
                            If TmpSize = 2 Then
                                defaultTipo = 5
                            Else
                                defaultTipo = 3
                            End If
                        Case "CalibrationCuboids"
                            defaultTipo = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_TipoDefault
                        Case Else
                            defaultTipo = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_TipoDefault
                    End Select

                End If

                ' A record counts as an array when its trimmed FullName ends in "]", as in
                ' "buf[3]"; rongh starts as the record's Size and only changes for arrays.
                Source_RecordIsArray = CStr(TmpForm.My_Record(J).Item("FullName")).Trim.EndsWith("]")
                rongh = TmpSize
                If Source_RecordIsArray Then
                    Dim Ricorsione As Integer = -1
                    Dim MatchEsatto As Boolean = False
                    Dim Multiply As Boolean = False
                    Dim Formattazione As String = ""
                    Dim Extension As String = ""
                    Dim recordtochange As New ECTDbClassLibrary.ElfClass.ELFChildType
                    recordtochange.NewName = ""


                    ' The Naviga2 arguments depend on the table: Channels uses 8 and
                    ' CalibrationValues uses 4, both without replacing occurrences, and every
                    ' other table keeps 2 with replacement.
                    Dim Replace_Original_Occurrencies As Boolean = True
                    Dim operationonvariable As Integer = 2
                    Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                        Case "Channels"
                            operationonvariable = 8
                            Replace_Original_Occurrencies = False
                        Case "CalibrationValues"
                            operationonvariable = 4
                            Replace_Original_Occurrencies = False
                        Case Else

                    End Select

                    ' NewName was set to empty just before this call, so a non-empty NewName
                    ' afterwards is the only sign that Naviga2 filled recordtochange.
                    Call elfo.Naviga2(TmpVarName, Replace_Original_Occurrencies, operationonvariable, Ricorsione, Extension, recordtochange)
                    'TmpVarName, a record, all match right, 8 con cambiamento

                    If recordtochange.NewName <> "" Then
                        ' The array's total size is element byte size times element count; for
                        ' example 2 bytes times 10 elements gives 20.
                        rongh = CInt(recordtochange.Originale.DaDll.byteSize * recordtochange.ArrayElementsCount)
                    End If

                End If

                Dim Selected As Boolean

                ' Selected is True only for an array record while CompleteArrays is off and the
                ' table is one of the five calibration tables listed. Only in that case is TmpSize
                ' replaced by the size computed from Naviga2. Every other record keeps its own
                ' Size and Selected False.
                If Source_RecordIsArray = True And My_CompleteArrays = False Then
                    Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                        Case "CalibrationValues", "Channels"
                            Selected = False
                        Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationTypes"
                            TmpSize = rongh
                            Selected = True
                        Case Else
                            Selected = False
                    End Select
                Else
                    Selected = False
                End If

                ' FullName is passed in four positions, along with the address, the single-value
                ' byte count, the chosen size and type, the array flag and Selected.
                ' _currentErrorIndex is overwritten on each pass, so after the loop it holds the
                ' last call's result.
                _currentErrorIndex = CalibrationData.CalibrationRowHelper.AddChannelRow(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table, TmpForm.My_Record(J).Item("FullName"), TmpForm.My_Record(J).Item(Brute_Colonna_VAR_address), TmpForm.My_Record(J).Item("FullName"), _
                TmpForm.My_Record(J).Item("FullName"), "", _
                CInt(TmpForm.My_Record(J).Item("NByteSingleValue")), TmpSize, "", "", _
                defaultTipo, 0, TmpForm.My_Record(J).Item("FullName"), 0, _
                1, False, CByte(TmpForm.My_Record(J).Item(Brute_Colonna_VAR_ELFVarType)), True, "", Source_RecordIsArray, Selected, False, False) 'Inizializza il recordset con i valori arrivati dal form dei dati elfati


            Next
            ' AcceptChanges resets the state of the new rows, so the device's own change flag is
            ' set right after to keep it marked as modified.
            DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.AcceptChanges()
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            ' ReDim without Preserve drops the old contents and gives one slot per table row; with
            ' 12 rows both arrays get indices 0 to 11.
            ReDim _elfDataBuffer(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1) 'ridimensiona array variabili selezionate
            ReDim _appliedRowStatus(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1) 'ridimensiona array variabili selezionate

            CurrentTableGrid.Enabled = True
            CurrentTableGrid.Visible = True
            Call CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)

            AggiornaColoriRighe()

            ' The current cell moves to the last grid row, at the first visible scrolling column.
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)

            Dim ErroriFlag As Integer
            ' ErroriFlag is passed with its default value of 0.
            ModificaInterfacciaInBaseAPresenzaErrori(ErroriFlag)

            ' The dialog is disposed only after every one of its records has been read.
            TmpForm.Dispose()
            AggiornaUIDaDatabase(False)


        Else

            ' No records came back, so the ELF check table, the arrays and the grid are left as
            ' they were.
            TmpForm.Dispose()

        End If


    End Sub


    ''' <summary>
    ''' Both variable lists are created before InitializeComponent runs, so they exist before any
    ''' designer code executes.
    ''' </summary>
    Public Sub New()

        _elfVariables = New ListaVariabiliElfe
        _bruteSearchPanel = New ListaVariabiliElfe

        _formStateApplied = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        AddHandler RICERCATO.Control.PreviewKeyDown, AddressOf DeviceCalibration.CalibrationImporter.AllowInputKeyOnPreview
        ' The search box's tooltip shows the importer's LanguageCode text.
        RICERCATO.ToolTipText = DeviceCalibration.CalibrationImporter.LanguageCode

        ' _errorRowIndexes starts with a single element.
        ReDim _errorRowIndexes(0)

        RicercatoIcon.ToolTipText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, Me.Name, "SearchText", Nothing)
        ' The names are read once, from the rows the ELF check table has at construction time;
        ' CaricaMulti above does not add to this list.
        _columnNames = New List(Of String)
        Dim I As Integer
        For I = 0 To DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1
            _columnNames.Add(CStr(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows(I).Item(Brute_Colonna_VAR_name)))
        Next

        ' Language strings are applied after the names are cached and just before the form is
        ' marked loaded.
        Call Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmELFSymbolsCheck", True)

        _isLoaded = True
    End Sub


    ''' <summary>
    ''' The setting is stored as the text of Boolean.TrueString or Boolean.FalseString, and the
    ''' field mirrors it. Only turning the option on refreshes the list at once, using the current
    ''' NewName text; turning it off triggers no refresh.
    ''' </summary>
    Private Sub OnRealTimeSearchChanged(ByVal RealTimeSearch As Object, ByVal e As EventArgs) Handles RealTimeSearch.CheckedChanged
        If Me.RealTimeSearch.Checked = True Then
            ApplicationLevelSettingsObj.SetGeneralSetting("RealTimeSearch", New LandaVik.AppLevelECTSetting(Boolean.TrueString))
            _realTimeSearchEnabled = True
            Dim temp As String
            temp = NewName.Text
            AggiornaListaVariabili(temp, False)

        Else
            ApplicationLevelSettingsObj.SetGeneralSetting("RealTimeSearch", New LandaVik.AppLevelECTSetting(Boolean.FalseString))
            _realTimeSearchEnabled = False

        End If
    End Sub

#Disable Warning IDE0060 ' Rimuovere il parametro non utilizzato
    ''' <summary>
    ''' Only the checked state is handled; unchecking regex mode does nothing in this handler.
    ''' </summary>
    Private Sub OnSearchModeRegExpChanged(ByVal SearchModeRegExp As Object, ByVal e As EventArgs) Handles SearchModeRegExp.CheckedChanged
#Enable Warning IDE0060 ' Rimuovere il parametro non utilizzato
        If Me.SearchModeRegExp.Checked Then
            ' _isRebuildingTabs stays True for the whole rebuild and is cleared only after
            ' AggiornaUIDaDatabase returns.
            _isRebuildingTabs = True
            ' Every existing page is emptied before the pages are removed. Afterwards only the
            ' "Completa" page with _bruteSearchPanel remains.
            Dim oldPages As New System.Collections.Generic.List(Of TabPage)
            For Each Pagina As TabPage In ListsTabControl.TabPages
                ' Disposing a control also disposes its children, so each page is emptied first,
                ' keeping controls such as _bruteSearchPanel alive when the page is disposed.
                Pagina.Controls.Clear()
                oldPages.Add(Pagina)
            Next
            ListsTabControl.TabPages.Clear()
            For Each Pagina As TabPage In oldPages
                Pagina.Dispose()
            Next
            ' The single remaining page has the key "Completa" and a localized caption, and it
            ' hosts _bruteSearchPanel filling the whole page.
            ListsTabControl.TabPages.Add("Completa", VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(_bruteSearchPanel)
            _bruteSearchPanel.Dock = DockStyle.Fill
            AggiornaUIDaDatabase(True)

            _isRebuildingTabs = False
            ' The regex tooltip is set on NewName once the new page exists and the rebuild flag
            ' has been cleared.
            GetToolTipComponent().SetToolTip(NewName, VoceDiDatabaseMenu(SharedVars, "ToolTip", "REGULAREXPRESSION", Nothing))
        End If

    End Sub


End Class
End Namespace
