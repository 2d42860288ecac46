' Drives the calibration-values editor page: it deletes selected value records, fills the
' ValuesBar items from the row at Values_Navigator's current position, and maps type and subtype
' ids to names. LoadDataOfCurrentCalibrationValueRecord is the entry point for showing a record.
' It calls UpdateAddressAndGetType, which calls UpdateValuesBar, which calls UpdateNotesBar, and
' then picks a layout from the record's type. Each fill sets the importer's filling-controls flag
' through ExchangeFillingControlsFlag(True) and later hands back the value it replaced, so nested
' fills unwind to the caller's setting. DeleteCalibrationValueCode sets _isBulkUpdating while rows
' are removed, so LoadDataOfCurrentCalibrationValueRecord returns early during the removal. It
' then reloads the current record as its last data step.
Imports ECTDbClassLibrary.IxdeLioDbSharedModule
Imports ECTDbClassLibrary
Imports GallaNor
Imports AlreTec

Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar

Imports ZalreTra.CheckSum
Imports ECTASAP2If.AdditionalOpts.ASAM
Imports ECTASAP2If

Imports LandaVik.StringModule
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface


Namespace IxdeLio
Partial Public Class Values_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Deletes the calibration value rows picked in VALUES_ALL, through either selected cells or
    ''' selected rows. Rows whose FactoryName has a formula (FormulaExists) are never deleted; their
    ''' names are reported in message 94. If no deletable row is left, message 95 ends the method
    ''' with nothing changed. Otherwise message 3 asks for confirmation, and on Yes the rows are
    ''' deleted and accepted in the CalibrationValues table before grid, validation and current
    ''' record are refreshed.
    ''' </summary>
    Public Sub DeleteCalibrationValueCode()
        Dim pos As Integer

        Dim Elenco As List(Of System.Data.DataRow)
        Dim ListaStringheFattoriName As List(Of String)
        Dim NomeFattore As String
        Dim FattoreGestito As System.Data.DataRow

        'se esiste almeno un record selezionato
        If Not Values_Navigator.BindingSource.List.Count > 0 Then Exit Sub

        ' The grid layout is saved before anything changes and is restored by
        ' RestoreSuperGridState after a confirmed deletion.
        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VALUES_ALL)

        'memorizza posizione attuale
        pos = Values_Navigator.BindingSource.Position

        Dim MSstringa As String = ""

        'è importante memorizzare i fattori effettivamente gestiti in modo da eliminarli in seguito
        Elenco = New List(Of DataRow)

        ' Holds the names of formula-backed factors; each name is stored once, however many of its
        ' cells are selected.
        ListaStringheFattoriName = New List(Of String)

        ' A row with several selected cells is reached once per cell, so the Contains test below
        ' lets each row count once.
        For Each cellaselezionata As SuperGrid.GridCell In VALUES_ALL.PrimaryGrid.SelectedCells

            FattoreGestito = CType(cellaselezionata.GridRow.DataItem, DataRowView).Row

            If Elenco.Contains(FattoreGestito) Then Continue For


            ' The factor name is the key passed to FormulaExists.
            NomeFattore = StringaNonNull(FattoreGestito, "FactoryName")

            ' Only rows without a formula become deletion candidates; formula-backed rows go to
            ' the report list instead.
            If Not DeviceCalibration.CalibrationImporter.FormulaExists(NomeFattore) Then

                'aggiunge fattore solo se non è già presente in elenco
                If Elenco.Contains(FattoreGestito) = False Then
                    Elenco.Add(FattoreGestito)

                    MSstringa += NomeFattore
                End If
            Else
                If Not ListaStringheFattoriName.Contains(NomeFattore) Then ListaStringheFattoriName.Add(NomeFattore)
            End If

        Next

        ' Whole selected rows are scanned with the same rules as cells, so a row picked both ways
        ' still appears once in Elenco.
        For Each RigaSelezionata As SuperGrid.GridRow In VALUES_ALL.PrimaryGrid.SelectedRows

            FattoreGestito = CType(RigaSelezionata.DataItem, DataRowView).Row

            If Elenco.Contains(FattoreGestito) Then Continue For

            NomeFattore = StringaNonNull(FattoreGestito, "FactoryName")

            If Not DeviceCalibration.CalibrationImporter.FormulaExists(NomeFattore) Then

                'aggiunge fattore solo se non è già presente in elenco
                If Elenco.Contains(FattoreGestito) = False Then
                    Elenco.Add(FattoreGestito)

                    MSstringa += NomeFattore
                End If
            Else
                If Not ListaStringheFattoriName.Contains(NomeFattore) Then ListaStringheFattoriName.Add(NomeFattore)
            End If
        Next

        MSstringa += (vbCrLf)

        'segnala quelli non gestiti
        If ListaStringheFattoriName.Count > 0 Then

            Dim msgboxparams(-1) As String
            ReDim Preserve msgboxparams(0 + 0 + 0)
            ' Names are joined with ", ", so factors A and B reach message 94 as the single
            ' parameter "A, B".
            msgboxparams(0) = Join(ListaStringheFattoriName.ToArray, ", ")
            CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 94, msgboxparams)

        End If

        ' This is also reached when every selected row is formula-backed: message 94 has already
        ' listed them, and message 95 then ends the method without deleting.
        If Elenco.Count = 0 Then
            Dim msgboxparams(-1) As String
            CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 95, msgboxparams)

            Exit Sub
        End If


        Dim msgboxparams1(-1) As String
        ReDim Preserve msgboxparams1(0 + 0 + 0)
        ' The integer count goes into the String array, so three rows give "3".
        msgboxparams1(0) = Elenco.Count
        ' DefaultButton2 makes No the default answer, so only an explicit Yes deletes.
        Dim msgboxResult As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 3, msgboxparams1)
        If msgboxResult = MsgBoxResult.Yes Then

            ' ExchangeFillingControlsFlag returns the previous flag value. It is put back right after the
            ' deletions, so the refresh and validation calls below run with the caller's original
            ' setting.
            Dim OldRefreshBlockUpdateFlag As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)

            ' The grid stays hidden while rows are removed and validation runs, and is shown again
            ' only afterwards.
            VALUES_ALL.Visible = False
            VALUES_ALL.Refresh()

            ' While this flag is set, LoadDataOfCurrentCalibrationValueRecord returns at once, so
            ' position changes caused by each Delete do not reload the editor row by row.
            Me._isBulkUpdating = True

            ' The position read before the dialogs is stored on the importer before any row is
            ' removed.
            DeviceCalibration.CalibrationImporter.SavedRecordPosition = pos

            'cancella fattori selezionati
            For Each FattoreDaEliminare As DataRow In Elenco

                ' A row already in Deleted state is skipped instead of being deleted again.
                If FattoreDaEliminare.RowState = DataRowState.Deleted Then Continue For

                FattoreDaEliminare.Delete()
            Next

            ' AcceptChanges removes the deleted rows from the table for good, so RejectChanges can
            ' no longer bring them back and later Select calls do not see them.
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").AcceptChanges()

            ' Both flags are reset before the refresh calls below, so those calls run normally.
            Me._isBulkUpdating = False
            DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(OldRefreshBlockUpdateFlag)

            ' Marks the device as modified before UpdateChangeFlagAndRefresh runs.
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

            ' Value controls stay enabled only if at least one row is left for the active
            ' calibration type. Single quotes in NomeDesAttivo are doubled for the filter, so a
            ' name ab'c becomes 'ab''c'.
            DeviceCalibration.CalibrationImporter.SetValuesControlsEnabled((DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0))


            ' On ELF-oriented devices the removal changes the data the ELF validation checks, so
            ' validation is run again and the stored states, channel fields and tab icons are
            ' updated in that order.
            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then

                Dim ComposedName_Dummy As Date
                ' Only the returned part name is used; the date output goes into a dummy variable.
                Dim PartName As String = DeviceContext.ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(ComposedName_Dummy)
                Dim DataModified As Boolean = False
                ElfSymbolValidation.ElfValidationWorkflow.RunWithControlsDisabled(PartName, False, "", DataModified)

                DeviceContext.ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()

                DeviceContext.ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannels(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True)

                DeviceEditor.Validation.CalibrationValidationUi.UpdateValidationTabIcons()

            End If

            ' The grid is made visible before its saved state is restored and it is refreshed.
            VALUES_ALL.Visible = True

            DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VALUES_ALL)

            DeviceCalibration.CalibrationImporter.RefreshGridAfterDelete()

            'Il caricamento dati del record corrente va fatto come ultima operazione
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" & Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0 Then
                DeviceEditorControlRegistry.ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()
            End If

            ' The navigator state is updated after the current record has been loaded.
            DeviceCalibration.CalibrationImporter.RefreshNavigatorState()
        End If

    End Sub

    ''' <summary>
    ''' True when the current row's ELFVarType is 3; UpdateValuesBar repeats the same test inline.
    ''' </summary>
    Private Function IsBitVariable() As Boolean
        IsBitVariable = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("ELFVarType"), Byte) = 3
    End Function

    ''' <summary>
    ''' Reads the current row's Signed column as a Boolean.
    ''' </summary>
    Private Function IsSigned() As Boolean
        IsSigned = CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Signed"))
    End Function

    ''' <summary>
    ''' Fills the ValuesBar items, addressed by number, from the current row of Values_Navigator,
    ''' and does nothing unless values are bound. Only the MinEdit and MaxEdit items get numbers in
    ''' place of the two NaN arguments.
    ''' </summary>
    Private Sub UpdateValuesBar()

        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagValuesBound Then

            ' The previous flag value is kept and handed back at the end, so when
            ' LoadDataOfCurrentCalibrationValueRecord, which has already set the flag, calls this
            ' method, the flag stays set.
            Dim refreshBlockUpdate As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)

            ' Stays 0 when the table has no Var_RepresentationType column, and UpdateNotesBar then
            ' receives 0.
            Dim RepresentationIndex As Integer = 0


            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("Var_RepresentationType") Then


                Dim calibrationvaluesRecord As DataRow = CType(Values_Navigator.BindingSource.Current, System.Data.DataRowView).Row

                Dim CalValueRepresentationTypeValue As Integer = CType(calibrationvaluesRecord("Var_RepresentationType"), Integer)

                RepresentationIndex = CType(DeviceContext.ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(calibrationvaluesRecord, "Var_RepresentationType"), Integer)


                'se l'indice di rappresentazione è fuori intervallo
                If Not DeviceCalibration.CalibrationImporter.ContainsIndex(_calibrationEntries, RepresentationIndex) Then

                    ' The index is later used to read _calibrationEntries, so one it does not
                    ' contain is replaced: the row's stored representation type is reset to 0 and
                    ' the index is recomputed from the row.
                    CalValueRepresentationTypeValue = 0 'UNDEFINED

                    CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_RepresentationType") = CalValueRepresentationTypeValue

                    calibrationvaluesRecord = CType(Values_Navigator.BindingSource.Current, DataRowView).Row

                    RepresentationIndex = CType(DeviceContext.ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(calibrationvaluesRecord, "Var_RepresentationType"), Integer)

                End If


                Dim ValueList As List(Of String)
                Dim formatValue As String


                ' Types 6 and 50 use the text representation labels and always take the format
                ' from _calibrationEntries. Other types use the number labels, and for indexes 0
                ' and 1 they show SignedTypeName instead.
                Select Case CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Type"), Integer)
                    Case 6, 50
                        ValueList = DeviceCalibration.CalibrationImporter.ExtractLabels(CalibrationValues_TEXT_RepresentationType_Tuple_List)
                        formatValue = _calibrationEntries(RepresentationIndex).Item1
                    Case Else
                        ValueList = DeviceCalibration.CalibrationImporter.ExtractLabels(CalibrationValues_NUMBER_RepresentationType_Tuple_List)

                        If RepresentationIndex = 0 Or RepresentationIndex = 1 Then
                            formatValue = SignedTypeName
                        Else
                            formatValue = _calibrationEntries(RepresentationIndex).Item1
                        End If

                End Select

                ' Item 32 receives the chosen format text and the label list.
                ValuesBar.ChangeItem(32, Nothing, formatValue, ValueList, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If

            ValuesBar.ChangeItem(33, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Format"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ValuesBar.ChangeItem(34, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Unit"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            ' The column name is built from the selected language, so language 2 reads VarNameL2
            ' and DescL2.
            ValuesBar.ChangeItem(15, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("VarNameL" & CStr(Generico.SharedVars.extern_Selected_Language)), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            ValuesBar.ChangeItem(16, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("DescL" & CStr(Generico.SharedVars.extern_Selected_Language)), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            ' Receives the representation index, so the notes can be checked as a bit field.
            UpdateNotesBar(RepresentationIndex)


            ' Items 17 and 18 get their value and True in the sixth argument only when their
            ' columns exist; otherwise they get an empty or False value with False in that slot.
            If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("ASAPName") Then

                ValuesBar.ChangeItem(17, Nothing, CType(StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "ASAPName"), String), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            Else

                ValuesBar.ChangeItem(17, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If

            If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("ASAP3UsesELFAddress") Then

                ValuesBar.ChangeItem(18, Nothing, CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("ASAP3UsesELFAddress")), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            Else
                ValuesBar.ChangeItem(18, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If


            ValuesBar.ChangeItem(0, Nothing, StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "FactoryName"), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ValuesBar.ChangeItem(5, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByte"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ValuesBar.ChangeItem(3, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("OffsetByte"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ValuesBar.ChangeItem(6, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NBit"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ValuesBar.ChangeItem(4, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("OffsetBit"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            ' Item 8 shows Signed and receives Not IsBitVariable, so a bit variable gets False in
            ' that slot; item 9 shows whether the record is a bit variable.
            ValuesBar.ChangeItem(8, Nothing, IsSigned(), Nothing, Nothing, Not IsBitVariable(), Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            ValuesBar.ChangeItem(9, Nothing, IsBitVariable(), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ' Min and max items get False in the sixth argument for bit variables and for formula
            ' records, and True otherwise; their values are set right after in either case.
            If CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("ELFVarType"), Byte) = 3 Or CurrentRecordUsesFormula() Then

                ValuesBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                ValuesBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else

                ValuesBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If

            ValuesBar.ChangeItem(21, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            ValuesBar.ChangeItem(26, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ' MinEdit is given Var_Min and Var_MaxEdit, and MaxEdit is given Var_MinEdit and
            ' Var_Max. With Min 0, MinEdit 10, MaxEdit 90 and Max 100, item 22 gets 0 and 90 and
            ' item 25 gets 10 and 100.
            ValuesBar.ChangeItem(22, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MinEdit"))), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min")), CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MaxEdit")), Nothing)
            ValuesBar.ChangeItem(25, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MaxEdit"))), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MinEdit")), CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max")), Nothing)

            CheckMinEditMaxEditColors()

            ' The Exportable item 60 is touched only for ELF-oriented devices.
            If Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            Else

                If CurrentRecordUsesFormula() Then

                    ' A formula record does not stay exportable: a true Exportable is cleared in
                    ' the row and the device is marked changed, then item 60 shows the value with
                    ' False in the sixth argument.
                    If CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Exportable")) Then
                        CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Exportable") = False

                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                    End If

                    ValuesBar.ChangeItem(60, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Exportable"), Boolean), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                Else

                    ValuesBar.ChangeItem(60, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Exportable"), Boolean), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If

            End If

            ValuesBar.ChangeItem(61, Nothing, CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Open"), Boolean), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            ' Hands back the flag value saved at the start.
            DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(refreshBlockUpdate)
        End If

    End Sub

    ''' <summary>
    ''' Fills notes item 70, where e is the representation index. For 3 the header uses the
    ''' bit-description label and the notes must have one line per bit: NByte 2 means 16 lines, and
    ''' any other count switches the back color to enabledControlErrorBackColor. Other indexes use
    ''' the plain notes label and the normal color.
    ''' </summary>
    Private Sub UpdateNotesBar(ByVal e As Integer)

        'Set etichetta
        Dim notesValue As String = CType(CType(Values_Navigator.BindingSource.Current, System.Data.DataRowView).Row("Notes"), String)

        Dim BitField_Representation_Form_is As Boolean = True
        Dim labelString As String
        Dim LabelBackColor As Object

        Select Case e
            Case 3 ' bit field

                labelString = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NOTES_BIT_DESCRIPTION", Nothing)

                'numero di righe atteso
                Dim defaultNumber As Integer = CInt(CType(Values_Navigator.BindingSource.Current, System.Data.DataRowView).Row("NByte")) * 8
                'controlla se le note hanno il numero di righe atteso
                Dim NoteNumer As Integer
                ' The notes are split at line breaks, and the number of pieces is compared with
                ' the expected bit count.
                Dim notesArray() As String = notesValue.Split(System.Environment.NewLine)
                NoteNumer = CType(Enumerable.Count(Of String)(notesArray), Integer)

                'se coincidenti back color normale, altrimenti back color di errore
                If NoteNumer = defaultNumber Then
                    BitField_Representation_Form_is = True
                Else
                    BitField_Representation_Form_is = False
                End If


            Case Else
                labelString = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NOTES", Nothing)
        End Select


        ValuesBar.ChangeItemHeaderText(70, labelString)

        LabelBackColor = ValuesBar.EnabledControlBackColor

        If Not BitField_Representation_Form_is Then LabelBackColor = ValuesBar.enabledControlErrorBackColor

        ValuesBar.ChangeItem(70, Nothing, notesValue, Nothing, Nothing, Nothing, Nothing, LabelBackColor, Double.NaN, Double.NaN, Nothing)

    End Sub

#Region "Calibration Type Data"

    ''' <summary>
    ''' Linear lookups over parallel lists, so TypeIDList/TypeNameList and
    ''' SubTypeIDList/SubTypeNameList must keep matching positions. Each returns the first match, or
    ''' "" or 0 when nothing matches; later duplicates are never reached.
    ''' </summary>
    Private Function GetTypeNameById(e As Integer) As String
        GetTypeNameById = ""

        For index As Integer = 0 To TypeIDList.Count - 1
            If TypeIDList(index) <> e Then Continue For

            GetTypeNameById = TypeNameList(index)
            Exit For
        Next
    End Function

    Private Function GetTypeIdByName(e As String) As Integer
        GetTypeIdByName = 0

        For index As Integer = 0 To TypeNameList.Count - 1
            If TypeNameList(index) <> e Then Continue For

            GetTypeIdByName = TypeIDList(index)
            Exit For
        Next
    End Function

    ''' <summary>
    ''' Each SubTypeIDList entry is converted to Integer before the comparison.
    ''' </summary>
    Public Function GetDescrizioneSubTipoDaNumeroSubTipo(numerosubtipo As Integer) As String

        GetDescrizioneSubTipoDaNumeroSubTipo = ""

        For index As Integer = 0 To SubTypeIDList.Count - 1
            If CType(SubTypeIDList(index), Integer) <> numerosubtipo Then Continue For

            GetDescrizioneSubTipoDaNumeroSubTipo = SubTypeNameList(index)
            Exit For
        Next

    End Function

    Private Function GetSubTypeIdByName(e As String) As Integer
        GetSubTypeIdByName = 0

        For index As Integer = 0 To SubTypeNameList.Count - 1
            If SubTypeNameList(index) <> e Then Continue For

            GetSubTypeIdByName = SubTypeIDList(index)
            Exit For
        Next
    End Function


#End Region

    ''' <summary>
    ''' Shows the current calibration value record. It returns early while controls are being
    ''' filled, when the current descriptor is disabled, when values are not bound, during a bulk
    ''' update, or when the navigator or its binding source is Nothing.
    ''' </summary>
    Public Sub LoadDataOfCurrentCalibrationValueRecord()

        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then Exit Sub

        If Not DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled Then Exit Sub

        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagValuesBound Then Exit Sub

        If _isBulkUpdating Then Exit Sub

        If Values_Navigator Is Nothing Then Exit Sub
        If Values_Navigator.BindingSource Is Nothing Then Exit Sub

        ' An empty list sets the position to -1 and hides the editor container.
        If Values_Navigator.BindingSource.List.Count = 0 Then
            _currentRecordPosition = -1
            ValuesMainSplitContainer.Visible = False
            Exit Sub
        End If

        _currentRecordPosition = Values_Navigator.BindingSource.Position

        Dim refreshBlockUpdate As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)

        If Not ValuesMainSplitContainer.Visible Then ValuesMainSplitContainer.Visible = True

        ' Also fills the whole ValuesBar through UpdateValuesBar.
        Dim CalibrationValueType_Integer_fromCurrentRecord As String = UpdateAddressAndGetType()

        ' The record type picks the layout: 10, 50 and 6 have their own handling, and any other
        ' type is passed as a string to UpdateSubTypeDisplay.
        Select Case CInt(CalibrationValueType_Integer_fromCurrentRecord)

            Case 10
                DisableGroupsAndResetSubType()

            Case 50
                DisableGroupsLayout()

            Case 6
                ApplySubTypeLayout()

            Case Else
                UpdateSubTypeDisplay(CalibrationValueType_Integer_fromCurrentRecord)

        End Select


        DeviceCalibration.CalibrationImporter.BindGroupColumns(Values_Navigator, Values_Groups)

        ' The remove-link button is enabled only while a group row is selected.
        VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0


        DeviceCalibration.CalibrationImporter.ValidateSelectedRow("CalibrationValues", Values_Navigator, "Var_")

        DeviceCalibration.CalibrationImporter.FillSelectedRowLists("CalibrationValues", Values_Navigator, "Var_")

        ' The flag is handed back before the address and size checks, so those run with the
        ' caller's setting.
        DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(refreshBlockUpdate)

        Me.VerificaIndirizzoESizePerDatabaseNonELF(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)

        UpdateUseMaxSizeItem()

        ValidateAddressRange()

    End Sub

    ''' <summary>
    ''' Fills the ValuesBar, the address item 1 and the type name item 30, and returns the type
    ''' exactly as GetCurrentRecordType wrote it. Val turns an empty type into 0, so GetTypeNameById
    ''' then returns "" unless TypeIDList contains 0.
    ''' </summary>
    Private Function UpdateAddressAndGetType() As String
        Dim CalibrationValueType_Integer_fromCurrentRecord As String
        Dim TypeText As String

        Call UpdateValuesBar()

        ValuesBar.ChangeItem(1, Nothing, CType(CType(Values_Navigator.BindingSource.Current, System.Data.DataRowView).Row("Address"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        CalibrationValueType_Integer_fromCurrentRecord = ""

        DeviceCalibration.CalibrationImporter.GetCurrentRecordType(Values_Navigator, CalibrationValueType_Integer_fromCurrentRecord)

        TypeText = GetTypeNameById(CInt(Val(CalibrationValueType_Integer_fromCurrentRecord)))

        ValuesBar.ChangeItem(30, Nothing, TypeText, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, "")

        UpdateAddressAndGetType = CalibrationValueType_Integer_fromCurrentRecord

    End Function

    ''' <summary>
    ''' Item 7 shows UseMaxSize with True in the sixth argument only when the device is
    ''' ELF-oriented, the row has an IsArray column set to true, and a UseMaxSize column exists.
    ''' Every other path gives it a False value and False in that slot.
    ''' </summary>
    Private Sub UpdateUseMaxSizeItem()

        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then

            If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("IsArray") Then

                If CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("IsArray")) Then

                    If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("UseMaxSize") Then

                        ValuesBar.ChangeItem(7, Nothing, CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("UseMaxSize")), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                    Else
                        ValuesBar.ChangeItem(7, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    End If

                Else
                    ValuesBar.ChangeItem(7, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If

            Else
                ValuesBar.ChangeItem(7, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If

        Else
            ValuesBar.ChangeItem(7, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub


End Class
End Namespace
