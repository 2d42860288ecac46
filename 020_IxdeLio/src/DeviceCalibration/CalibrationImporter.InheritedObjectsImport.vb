' Lets the user pick an existing row of a device table for the active calibration type and copies
' its inheritable field values onto the variables selected in an editor grid.
' ImportInheritedObjects first builds a private copy of the table's field settings and prunes it
' to fields the table really has. On ElfOriented devices it also drops fields that are not
' parameters and some breakpoint fields, depending on the selected offsets. It then fills
' FrmListaOggettiDaEreditare with candidate rows that are not already among the selected
' variables, shows it modally, and writes the chosen values into the grid through
' SetGridCellValue, which handles a DataGridView or a SuperGridControl. EditorFlagUpdatingRows
' stays True from just after the early exits until both later exits, each of which also disposes
' the form and calls UpdateChangeFlagAndRefresh.
Imports DevComponents.DotNetBar.SuperGrid
Imports IxneLor.FormAndControlModule
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary
Imports LandaVik.DataSetUtilitiesModule
Imports GallaNor.CommonModuleAC
Imports IxdeLio
Imports IxdeLio.Generico

Namespace DeviceCalibration
Partial Module CalibrationImporter
    ''' <summary>
    ''' tableName must name a table in DeviceDataSet and also have a
    ''' "&lt;tableName&gt;_FieldSettings" table in FieldSettingsDataSet. context._lists holds
    ''' parallel lists for the selected variables, read by position: Indexes gives grid row numbers,
    ''' and Rows, Groups, Names, Addresses and Offsets are read at the same positions.
    ''' </summary>
    Public Sub ImportInheritedObjects(ByVal tableName As String, ByVal grid As Object, ByVal context As CalibrationContext)
        ' Both early exits come before EditorFlagUpdatingRows is set, so an empty table or an empty
        ' selection leaves the flag untouched.
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows.Count = 0 Then Exit Sub
        If context._lists.Indexes.Count = 0 Then Exit Sub
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = True

        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Creo l'istanza della finestra di dialogo di selezione e migliori oggetti
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Dim FrmListaOggettiDaEreditare As New FrmListaOggettiDaEreditare
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Imposto il nome del form su cui cercare le risorse
        '£«  "frmListaStringhePlain" § la parte che lo differenzia da quelle editabili
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Call Carico_lingua_form(IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, FrmListaOggettiDaEreditare, "frmListaStringhePlain", True)
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Titolo corretto dal menu
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        FrmListaOggettiDaEreditare.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_CALIBRATIONOBJECTSOURCE", Nothing)
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Creo la copia locale del FieldSettings
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        FrmListaOggettiDaEreditare.My_FieldList = New DataTable
        ' Copy gives the form its own table, so the deletions below never touch the shared
        ' FieldSettings table.
        FrmListaOggettiDaEreditare.My_FieldList = DeviceEditorControlRegistry.ControlRegistry.FieldSettingsDataSet.Tables(tableName & "_FieldSettings").Copy
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Aggiungo la colonna con i nomi appropriati
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        FrmListaOggettiDaEreditare.My_FieldList.Columns.Add("TranslatedName", Type.GetType("System.String"))
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  [FrmListaOggettiDaEreditare]: elimino dalla Field list tutti i campi che non sono titolari in 
        '£«  DeviceDataSet.
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Dim I_NeedEnother As Boolean
        ' Each pass deletes at most one row, commits it with AcceptChanges and rescans from the
        ' top. The loop ends after a pass that deletes nothing, so removing 3 fields takes 4
        ' passes. The same pattern is used by every pruning loop below.
        Do
            I_NeedEnother = False
            For Each swissDataRow As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
                ' A field row survives only if its Name is a column of the device table. For
                ' example, a settings row named after a column the table lacks is dropped here.
                If Not DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Columns.Contains(CStr(swissDataRow("Name"))) Then
                    swissDataRow.Delete()
                    I_NeedEnother = True
                    Exit For
                End If
            Next
            FrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
        Loop While I_NeedEnother
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Controllo che nella lista delle variabili ci siano oggetti disposti su spalle € mappe
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Dim L_Sasa As Boolean = False
        ' L_Sasa and L_Mapp are set only from the offsets of the selected variables and stay False
        ' for any table other than curves and maps. In that case no breakpoint pruning happens
        ' below.
        Dim L_Mapp As Boolean = False
        Select Case tableName
            Case "CalibrationCurves", "CalibrationMaps"
                For Each swissInteger As Integer In context._lists.Offsets
                    Select Case swissInteger
                        ' Offsets 62 to 65 and 67 to 68 set L_Sasa, and any other offset sets
                        ' L_Mapp. A mixed selection such as {63, 70} sets both.
                        Case 62 To 65, 67 To 68
                            L_Sasa = True
                        Case Else
                            L_Mapp = True
                    End Select
                Next

        End Select

        ' The two pruning steps below run only for ElfOriented devices. Other devices keep every
        ' field that exists in the table.
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            '
            ' Rimuovo quei campi che certamente non sono parametri
            '
            Do
                I_NeedEnother = False
                For Each swissDataRow As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
                    Select Case CStr(swissDataRow("Name"))
                        ' These fixed names are removed whatever the table is, including the
                        ' BreakPoint1..3 Min/Max pairs. As a result, only the other BreakPoint
                        ' fields reach the flag-driven steps below.
                        Case "FactoryName", "CalibrationTypeID", "Address", "OffsetByte", "OffsetBit", "NByte", "NByteSingleValue", _
                            "NBit", "Signed", "ELFVarType", "Source", _
                            "Var_Min", "Var_Max", "BreakPoint1_Min", "BreakPoint1_Max", "BreakPoint2_Min", "BreakPoint2_Max", _
                            "BreakPoint3_Min", "BreakPoint3_Max", "Validated", "IsArray", "Var_RepresentationType"
                            swissDataRow.Delete()
                            I_NeedEnother = True
                            Exit For
                    End Select
                Next
                FrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
            Loop While I_NeedEnother
            '
            ' Rimuovo i breakpoints in ogni caso
            '
            If L_Sasa And L_Mapp Then
                ' With both flags set, every field whose name starts with "BreakPoint" is removed,
                ' and so is EquiSpaced.
                Do
                    I_NeedEnother = False
                    For Each swissDataRow As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
                        If CStr(swissDataRow("Name")).StartsWith("BreakPoint") Then
                            swissDataRow.Delete()
                            I_NeedEnother = True
                            Exit For
                        Else
                            Select Case CStr(swissDataRow("Name"))
                                Case "EquiSpaced"
                                    swissDataRow.Delete()
                                    I_NeedEnother = True
                                    Exit For
                            End Select
                        End If
                    Next
                    FrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
                Loop While I_NeedEnother

            ElseIf L_Sasa And Not L_Mapp Then
                '
                ' Rimuovo i breakpoints che non finiscono per FactoryName (Breakpoint3 , Breakpoint4)
                '
                Do
                    ' Curves-only selection: BreakPoint fields ending in "_FactoryName" are kept
                    ' and every other BreakPoint field is removed. EquiSpaced is removed as in the
                    ' mixed case.
                    I_NeedEnother = False
                    For Each swissDataRow As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
                        If CStr(swissDataRow("Name")).StartsWith("BreakPoint") Then
                            If Not CStr(swissDataRow("Name")).EndsWith("_FactoryName") Then
                                swissDataRow.Delete()
                                I_NeedEnother = True
                                Exit For
                            End If
                        Else
                            Select Case CStr(swissDataRow("Name"))
                                Case "EquiSpaced"
                                    swissDataRow.Delete()
                                    I_NeedEnother = True
                                    Exit For
                            End Select
                        End If
                    Next
                    FrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
                Loop While I_NeedEnother
            ElseIf Not L_Sasa And L_Mapp Then
                '
                ' Rimuovo i breakpoints che finiscono per FactoryName (Breakpoint1 , Breakpoint2)
                '
                Do
                    ' Maps-only selection: only the BreakPoint fields ending in "_FactoryName" go.
                    ' Unlike the other two branches, EquiSpaced is kept here.
                    I_NeedEnother = False
                    For Each swissDataRow As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
                        If CStr(swissDataRow("Name")).StartsWith("BreakPoint") Then
                            If CStr(swissDataRow("Name")).EndsWith("_FactoryName") Then
                                swissDataRow.Delete()
                                I_NeedEnother = True
                                Exit For
                            End If
                        End If
                    Next
                    FrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
                Loop While I_NeedEnother

            End If
        End If
        ' Commits any pending deletion on every path, so the translation loop sees only surviving
        ' rows.
        FrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  [FrmListaOggettiDaEreditare]: traduco FieldList in FrmListaOggettiDaEreditare.My_FieldList
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        For Each CurrRow As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
            ' TranslatedName is the display label for each surviving field, taken from
            ' LocalizeFieldLabel for this table.
            CurrRow("TranslatedName") = LocalizeFieldLabel(tableName, CStr(CurrRow("Name")))
        Next
        '
        ' Array delle colonne da visualizzare
        '
        ReDim FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(2, 1)
        ' ReDim (2, 1) gives three rows of two entries each. Entry (i, 0) is a column name of
        ' My_FieldList and entry (i, 1) is its localized header.
        FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(0, 0) = "Inheritable"
        FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_INHERITABLE", Nothing)
        FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(1, 0) = "TranslatedName"
        FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_FIELDNAME", Nothing)
        FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(2, 0) = "Content"
        FrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_CONTENT", Nothing)

        ' CaricaCampi is called only after My_FieldList and My_FieldColumnNamesToShow have been
        ' filled.
        Call FrmListaOggettiDaEreditare.CaricaCampi()
        FrmListaOggettiDaEreditare.My_RecordsCount = 0
        ' My_Record starts as Nothing; after the dialog, a Nothing record means nothing is
        ' imported.
        FrmListaOggettiDaEreditare.My_Record = Nothing
        FrmListaOggettiDaEreditare.My_List = New DataTable
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Imposto il filtro
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Dim My_VariableListRowfilter As String = "(CalibrationTypeID = '" & DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo & "')"
        ' For an active type named T on an ElfOriented device, the filter reads
        ' "(CalibrationTypeID = 'T') AND (Validated=true)". Other devices use only the first
        ' condition.
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then My_VariableListRowfilter &= " AND (Validated=true)"

        ' The form's own filter property is cleared, and the local filter is applied directly on
        ' the next lines instead.
        FrmListaOggettiDaEreditare.My_VariableListRowfilter = ""

        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Carico la lista delle variabili che sono già titolari, da non far apparire in lista (indicizzo sulla 
        '£«  chiave primaria)
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        FrmListaOggettiDaEreditare.My_List = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Copy
        ' The filter runs on the copy made just above, not on DeviceDataSet's table.
        Call LandaVik.DataSetUtilitiesModule.DataTableSelect(FrmListaOggettiDaEreditare.My_List, My_VariableListRowfilter)
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Tolgo eventuali variabili già titolari della tabella
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Dim J As Integer
        Dim TargetFactoryName As String
        Dim RowArray() As DataRow
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Elfoiented?
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
            '£«  Rimuovo le righe di quelle variabili titolari
            '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
            For J = 0 To context._lists.Names.Count - 1
                ' On ElfOriented devices, already selected variables are matched by FactoryName.
                ' Only the first matching candidate is removed for each name.
                TargetFactoryName = context._lists.Names(J)
                RowArray = FrmListaOggettiDaEreditare.My_List.Select("FactoryName = '" & TargetFactoryName & "'")
                If RowArray.Length > 0 Then FrmListaOggettiDaEreditare.My_List.Rows.Remove(RowArray(0))
            Next
        Else
            '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
            '£«  Rimuovo le righe di quelle variabili titolari
            '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
            For J = 0 To context._lists.Addresses.Count - 1
                ' Other devices match by OffsetByte. For example, an address whose text is " 12 "
                ' is trimmed to give the filter "OffsetByte = 12".
                RowArray = FrmListaOggettiDaEreditare.My_List.Select("OffsetByte = " & context._lists.Addresses(J).ToString.Trim)
                If RowArray.Length > 0 Then FrmListaOggettiDaEreditare.My_List.Rows.Remove(RowArray(0))
            Next
        End If

        ' Commits the removals before the row count is checked.
        FrmListaOggettiDaEreditare.My_List.AcceptChanges()
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Imposto la colonna per l'ordinamento
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        If FrmListaOggettiDaEreditare.My_List.Rows.Count = 0 Then
            ' When no candidate is left, the dialog is never shown. The form is still disposed,
            ' the refresh still runs and the flag is cleared, as on the normal exit.
            FrmListaOggettiDaEreditare.Dispose()
            UpdateChangeFlagAndRefresh()
            DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False
            Exit Sub
        End If
        ' The candidate list is sorted by OffsetByte.
        FrmListaOggettiDaEreditare.My_ColumnNameToSort = "OffsetByte"
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Imposto il vettore Array delle colonne da visualizzare nella lista delle variabili
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        ReDim FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(3, 1)
        ' The four candidate columns are FactoryName, OffsetByte, and VarName and Desc with the
        ' language suffix appended. With suffix S the last two become "VarNameS" and "DescS", and
        ' each header comes from LocalizeFieldLabel.
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(0, 0) = "FactoryName"
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(0, 1) = LocalizeFieldLabel(tableName, "FactoryName")
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(1, 0) = "OffsetByte"
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(1, 1) = LocalizeFieldLabel(tableName, "OffsetByte")
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(2, 0) = "VarName" & IxdeLio.Generico.SharedVars.Extern_LinguaSel
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(2, 1) = LocalizeFieldLabel(tableName, "VarName" & IxdeLio.Generico.SharedVars.Extern_LinguaSel)
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(3, 0) = "Desc" & IxdeLio.Generico.SharedVars.Extern_LinguaSel
        FrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(3, 1) = LocalizeFieldLabel(tableName, "Desc" & IxdeLio.Generico.SharedVars.Extern_LinguaSel)

        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Imposto la tag sourcetype da usare per caricare i dati ereditari
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Dim TagType As Integer = -1
        ' Only these five tables get an index into SourceNames. Any other tableName leaves TagType
        ' at -1, which gives an empty source name below.
        Select Case tableName
            Case "CalibrationValues"
                TagType = 1
            Case "CalibrationCurves"
                TagType = 2
            Case "CalibrationSharedAxes"
                TagType = 5
            Case "CalibrationMaps"
                TagType = 3
            Case "CalibrationCuboids"
                TagType = 4
        End Select
        '£«««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Imposto il nome della tag sourcetype da usare per caricare i dati ereditari
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        If TagType >= 0 Then
            ' The form starts from the source name last stored for this table type.
            FrmListaOggettiDaEreditare.My_SourceName = DeviceEditorControlRegistry.ControlRegistry.SourceNames(TagType)
        Else
            FrmListaOggettiDaEreditare.My_SourceName = ""
        End If
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        '£«  Carico dall'oggetto ereditario i campi da far apparire a validazione e quelli da caricare sul record 
        '£«  ereditario
        '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
        Call FrmListaOggettiDaEreditare.CaricaValoriEreditari()

        ' The previous value of Extern_DialogIsActive is saved and restored instead of being reset
        ' to False, so an outer dialog that already set it keeps it set.
        Dim SaveShowStatus As Boolean = IxdeLio.Generico.SharedVars.Extern_DialogIsActive
        IxdeLio.Generico.SharedVars.Extern_DialogIsActive = True
        ' Modal call: the code below runs only after the form closes.
        FrmListaOggettiDaEreditare.ShowDialog(SharedVars.CurrentForm)
        IxdeLio.Generico.SharedVars.Extern_DialogIsActive = SaveShowStatus

        ' A non-empty source name chosen in the dialog is stored back, and the next import for the
        ' same table starts from it.
        If FrmListaOggettiDaEreditare.My_SourceName <> "" And TagType >= 0 Then DeviceEditorControlRegistry.ControlRegistry.SourceNames(TagType) = FrmListaOggettiDaEreditare.My_SourceName

        Dim Riga As DataRow = Nothing

        If FrmListaOggettiDaEreditare.My_Record IsNot Nothing Then
            ' ApplyFieldSettings runs whenever a record array came back, even if it is empty or
            ' fails the uniqueness check below.
            Call ApplyFieldSettings(FrmListaOggettiDaEreditare.My_FieldList, tableName)
            If FrmListaOggettiDaEreditare.My_Record.Length > 0 Then

                ' Starting from an empty array keeps the Length test at 303 valid on both
                ' branches.
                Dim RowFound() As DataRow = New DataRow() {}
                If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                    ' On ElfOriented devices the chosen row is looked up again by type,
                    ' FactoryName and Validated. The matches then go to RiduciRigheInBaseACase2
                    ' together with that FactoryName.
                    Dim StringaFiltro As String = "(CalibrationTypeID = '" & DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo & "') AND (FactoryName = '" + CStr(FrmListaOggettiDaEreditare.My_Record(0)("FactoryName")) & "') AND (Validated=true)"

                    RowFound = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select(StringaFiltro)
                    Call GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(RowFound, "FactoryName", CStr(FrmListaOggettiDaEreditare.My_Record(0)("FactoryName")), True, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
                Else
                    ' Other devices look the chosen row up again by type and OffsetByte.
                    RowFound = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select("(CalibrationTypeID = '" & DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo & "') AND OffsetByte = " & CStr(FrmListaOggettiDaEreditare.My_Record(0)("OffsetByte")))
                End If

                ' Values are copied only when exactly one device row matches. With zero or several
                ' matches Riga stays Nothing and the grid is left unchanged.
                If RowFound.Length = 1 Then Riga = FrmListaOggettiDaEreditare.My_Record(0)
            End If

            If Riga IsNot Nothing Then
                ' The outer loop runs once per selected grid row; position IndexPosition picks
                ' that row's data in each of the parallel lists.
                For IndexPosition As Integer = 0 To context._lists.Indexes.Count - 1
                    Dim RigaVariabile As DataRow
                    ' A column is copied only if it survived the pruning into My_FieldList and
                    ' GetFieldInheritable marks it inheritable for this table.
                    For Each Colonna As DataColumn In Riga.Table.Columns
                        Dim trovato As Boolean = False
                        For Each RG As DataRow In FrmListaOggettiDaEreditare.My_FieldList.Rows
                            If CStr(RG("Name")) = Colonna.ColumnName Then
                                trovato = True
                                Exit For
                            End If
                        Next
                        If trovato And GetFieldInheritable(tableName, Colonna.ColumnName) Then
                            ' The grid column index is the position k at which context._names
                            ' holds the column's name. The search stops at the first match.
                            For k As Integer = 0 To context._indexes.Count - 1
                                If context._names(k) = Colonna.ColumnName Then
                                    ' A cell is written only when the value differs from Groups at
                                    ' this position. LogicallyDeclaredChangeFlag is raised only on
                                    ' a real write.
                                    If Not context._lists.Groups(IndexPosition).Equals(Riga(Colonna.ColumnName)) Then
                                        Call SetGridCellValue(grid, k, context._lists.Indexes(IndexPosition), Riga(Colonna.ColumnName))
                                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
                    '£«  Verifico la valiità del tipo di rappresentazione
                    '£««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
                    RigaVariabile = context._lists.Rows(IndexPosition)
                    ' Each selected variable row is rechecked after copying, so its representation
                    ' type and min/max reflect the inherited values.
                    Call DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(RigaVariabile)

                Next
            End If
        End If

        ' Normal exit, in the same order as the empty-list exit: dispose the form, refresh, and
        ' then clear the updating flag.
        FrmListaOggettiDaEreditare.Dispose()
        UpdateChangeFlagAndRefresh()
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False
    End Sub

    ''' <summary>
    ''' Writes one cell by grid row number and column number. A grid of any type other than
    ''' DataGridView or SuperGridControl is left untouched.
    ''' </summary>
    Private Sub SetGridCellValue(ByVal grid As Object, ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal value As Object)
        '
        ' Scrittura di un valore sulla griglia delle variabili
        '
        If TypeOf grid Is DataGridView Then
            CType(grid, DataGridView).Rows(rowIndex).Cells(columnIndex).Value = value
        ElseIf TypeOf grid Is SuperGridControl Then
            ' A SuperGridControl row is reached through its PrimaryGrid, cast to GridContainer,
            ' with the row cast to GridRow before its cell is set.
            CType(CType(CType(grid, SuperGridControl).PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells(columnIndex).Value = value
        End If
    End Sub

End Module
End Namespace
