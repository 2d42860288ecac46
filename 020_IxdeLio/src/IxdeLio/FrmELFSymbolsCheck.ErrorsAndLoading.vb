' Handles error tracking, row adding and deleting, and table loading for the ELF symbol check
' form. All of it works on DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table, shown through
' CurrentTableGrid. ErrorCount scans the grid and fills the 1-based _errorRowIndexes array, which
' ChiarisciMessaggiSuErrori reads to place BarErrori and the error labels on _currentErrorIndex.
' Reload_ELFCheck_Table filters the table's DefaultView, works out the address window from the
' calibration type row, rebuilds the grid columns and binds them. Adding and deleting change the
' same table, then resize _elfDataBuffer and _appliedRowStatus to its new row count. The grid's
' CellEnter and Click handlers skip AggiornaUIDaDatabase while the grid is disabled, so the
' changing routines disable it while they work.
Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

    ''' <summary>
    ''' Shows where _currentErrorIndex falls among the errors found by the last ErrorCount call. It
    ''' first writes "-" and the total, then scans slots 1..UBound, because slot 0 of
    ''' _errorRowIndexes is never used. When there are no errors, ErrorCount leaves UBound at 0, so
    ''' the loop is skipped and the labels show "-" and 0.
    ''' </summary>
    Public Sub ChiarisciMessaggiSuErrori()

        LabelErroreCorrente.Text = "-"
        LabelErroriTot.Text = UBound(_errorRowIndexes)

        For Intx As Integer = 1 To UBound(_errorRowIndexes)
            ' Entries hold grid row indexes, so a match means the current row is error number
            ' Intx. For example, with errors on rows 1 and 3 and _currentErrorIndex = 3, the match
            ' comes at Intx = 2.
            If _errorRowIndexes(Intx) = _currentErrorIndex Then
                BarErrori.Value = Intx
                LabelErroreCorrente.Text = BarErrori.Value
                LabelErroriTot.Text = BarErrori.Maximum
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts the grid rows that RecordConErroreNomeELFCheck flags and returns that count. Through
    ''' the ByRef argument it also returns the 0-based index of the first flagged row, or -1 when
    ''' none is flagged. It rebuilds _errorRowIndexes as a 1-based list of flagged row indexes in
    ''' ascending order.
    ''' </summary>
    Public Function ErrorCount(ByRef FirstErrorIndexBase0 As Integer) As Integer

        Dim ErrorCountLocal As Integer = 0

        'Reset del primo errore
        FirstErrorIndexBase0 = -1

        ' Sized for the worst case, where every row is an error. Slot 0 stays unused, so
        ' Rows.Count slots plus one are needed.
        ReDim _errorRowIndexes(CurrentTableGrid.Rows.Count)

        For RowIndex As Integer = 0 To CurrentTableGrid.Rows.Count - 1

            'Lavoro riga per riga...

            Dim EL_Nome_Corrente As String = ""

            If RecordConErroreNomeELFCheck(RowIndex, EL_Nome_Corrente) Then

                ErrorCountLocal += 1
                ' The count is incremented first, so the first error goes into slot 1.
                _errorRowIndexes(ErrorCountLocal) = RowIndex

                ' Only the first flagged row is kept, because the scan runs in ascending row
                ' order.
                If FirstErrorIndexBase0 = -1 Then
                    FirstErrorIndexBase0 = RowIndex
                End If

            End If

        Next

        ' Trims the array so UBound equals the error count, which ChiarisciMessaggiSuErrori relies
        ' on. For example, with 5 rows and errors on rows 1 and 3, the array ends as (0, 1, 3),
        ' the method returns 2, and FirstErrorIndexBase0 is 1.
        If ErrorCountLocal > 0 Then
            'Ridimensiono il vettore esattamente...
            ReDim Preserve _errorRowIndexes(ErrorCountLocal)
        Else
            ' With no errors, only slot 0 remains, so UBound is 0 and loops starting at 1 do not
            ' run.
            ReDim _errorRowIndexes(0)
        End If

        Return ErrorCountLocal

    End Function

    ''' <summary>
    ''' Only reacts while the scrollbar is enabled. The size label shows RetryCount multiplied by
    ''' the scroll value; for example, RetryCount 8 and value 3 show "24".
    ''' SistemaAspettoArrayPortionScrollBarESize then refreshes the scrollbar and size display.
    ''' </summary>
    Private Sub OnArrayScrolled(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ArrayPortionScrollbar.Scroll
        If ArrayPortionScrollbar.Enabled Then

            'Visualizzazzione della dimensione dello scroll
            SizeLab.Text = Trim(Str(DeviceCalibration.CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value))

            SistemaAspettoArrayPortionScrollBarESize()

        End If
    End Sub

    Private Sub ListsTabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListsTabControl.SelectedIndexChanged

        ' Skipped while _isRebuildingTabs is set, so changing tabs during a rebuild does not
        ' refilter the variable list. Otherwise the list is refiltered with the text in NewName
        ' for the newly selected tab.
        If Not (_isRebuildingTabs) Then
            Dim DirectTextToBeFiltered As String = NewName.Text
            AggiornaListaVariabili(DirectTextToBeFiltered, False)
        End If


    End Sub

    ''' <summary>
    ''' Entering a cell syncs the form fields with the row's database values. This is skipped while
    ''' the grid is disabled during loading, adding or deleting.
    ''' </summary>
    Private Sub CurrentTableGrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CurrentTableGrid.CellEnter
        If CurrentTableGrid.Enabled Then
            'Aggiorno i valori Database - Form e tutto quello che serve...
            AggiornaUIDaDatabase(False)
        End If
    End Sub

    ''' <summary>
    ''' Same guard as CellEnter: a click refreshes the form only while the grid is enabled.
    ''' </summary>
    Private Sub CurrentTableGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentTableGrid.Click
        If CurrentTableGrid.Enabled Then
            'Aggiorno i valori Database - Form e tutto quello che serve...
            AggiornaUIDaDatabase(False)
        End If
    End Sub

    ''' <summary>
    ''' Appends a blank row to ELFCheck_Table, commits it, and rebuilds the per-row buffers. It then
    ''' makes the last grid row current and refreshes the error state and form fields.
    ''' </summary>
    Private Sub Aggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Aggiungi.Click

        'Disabilito la lista-tabella...
        CurrentTableGrid.Enabled = False
        ' Disabling the grid stops CellEnter and Click from calling AggiornaUIDaDatabase while the
        ' table is being changed.
        CurrentTableGrid.Visible = False

        ' The device's ELFCheck_TipoDefault is passed to AddChannelRow as the new row's default
        ' type value.
        Dim PreAddColIndex As Integer = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_TipoDefault

        Dim AllowInitializationValue As Boolean, AllowSignatureNumbers As Boolean

        '------------------------------------------------------------------------
        ' Gestion dell'initializzion value e di numeri di firma non ammessi
        '------------------------------------------------------------------------

        Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
            ' Only these five calibration tables accept initialization values and signature
            ' numbers; every other table name turns both off for the new row.
            Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationTypes"
                AllowInitializationValue = True
                AllowSignatureNumbers = True
            Case Else
                AllowInitializationValue = False
                AllowSignatureNumbers = False
        End Select

        '------------------------------
        'Add record...
        '------------------------------

        _currentErrorIndex = CalibrationData.CalibrationRowHelper.AddChannelRow(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table, "", "", "", "", "", 1, 1, "", "", PreAddColIndex, 0, "", 0, 1, False, 0, True, "", AllowInitializationValue, AllowSignatureNumbers, False, False)

        'Aggiorno oltre alla tabella ECTDevice anche il dataset...
        DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.AcceptChanges()

        'Nuovo Record
        ReDim _elfDataBuffer(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)
        ' The arrays are recreated, not preserved, so their old contents are dropped. Their upper
        ' bound is Rows.Count - 1, one slot per table row.
        ReDim _appliedRowStatus(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)

        'Abilito la lista-tabella...
        CurrentTableGrid.Visible = True
        ' The grid is re-enabled before the current cell moves, so the move below fires CellEnter
        ' and its form update.
        CurrentTableGrid.Enabled = True

        'Correggo la scrollbar verticale del datagrid
        IxneLor.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)

        ' Row colours are recomputed because the new row changes the row set.
        AggiornaColoriRighe()

        'Tolgo la selezione e mi posiziono sull'ultimo record...

        CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)

        ' Left at its default value and passed to ModificaInterfacciaInBaseAPresenzaErrori, which
        ' updates the form based on whether errors are present.
        Dim CorrectErrorCount As Integer
        ModificaInterfacciaInBaseAPresenzaErrori(CorrectErrorCount)

        'Aggiorno i valori Database - Form e tutto quello che serve...
        AggiornaUIDaDatabase(False)

        'Visibilità della ricerca per nome su lista prodotti
        NameSearchGroupVisibility()

    End Sub

    ''' <summary>
    ''' Deletes the selected grid rows from ELFCheck_Table after confirmation. Rows whose variable
    ''' name FormulaExists reports are skipped and listed to the user. If at least one row could be
    ''' deleted, the routine then refreshes the grid and error display and puts the current cell
    ''' back near its old position.
    ''' </summary>
    Private Sub OnDeleteSelectedRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EliminaSelezionati.Click

        ' Stays 0 when there is no current cell, so the cell restore at the end then targets the
        ' first row.
        Dim IndexPosition As Integer

        'Ho selezionato il click...
        If CurrentTableGrid.CurrentCell IsNot Nothing Then IndexPosition = CurrentTableGrid.CurrentCell.RowIndex

        Dim CorrectErrorCount As Integer

        ' Nothing selected: message 14 is shown, and the routine still goes on to the refresh
        ' steps at the end.
        If CurrentTableGrid.SelectedRows.Count = 0 Then
            ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 14, "")
        Else

            Dim NomiVariabiliDaElim As String = ""

            Dim ListaRowsSel As New List(Of DataGridViewRow)
            Dim OverrideList As New List(Of String)

            Dim RowDelected As DataGridViewRow
            ' Selected rows are split into two groups: rows free to delete, and names blocked
            ' because DeviceCalibration.CalibrationImporter.FormulaExists reports them.
            For Each RowDelected In CurrentTableGrid.SelectedRows
                Dim VarName As String = RowDelected.Cells(Brute_Colonna_VAR_name).Value
                If Not (DeviceCalibration.CalibrationImporter.FormulaExists(VarName)) Then
                    ListaRowsSel.Add(RowDelected)
                    NomiVariabiliDaElim &= vbCrLf & VarName
                Else
                    OverrideList.Add(VarName)
                End If
            Next

            NomiVariabiliDaElim &= vbCrLf

            ' Blocked names are reported together, joined with ", ", before any deletion happens.
            If OverrideList.Count > 0 Then
                ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 94, Join(OverrideList.ToArray(), ", "))
            End If

            ' If every selected row is blocked, message 95 is shown and the routine exits,
            ' skipping the refresh and cell restore at the end.
            If ListaRowsSel.Count = 0 Then

                ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 95)
                Exit Sub

            Else

                ' The confirmation shows the number of deletable rows and defaults to No. Any
                ' answer other than Yes leaves the table unchanged but still runs the refresh
                ' steps at the end.
                If ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, ListaRowsSel.Count) = MsgBoxResult.Yes Then

                    Me.Refresh() 'Anche perchè stavo visualizzando un MSGBOX....

                    'Disabilito la lista-tabella...
                    CurrentTableGrid.Enabled = False
                    CurrentTableGrid.Visible = False

                    UpdateProgressBar.Maximum = ListaRowsSel.Count
                    UpdateProgressBar.Value = 0
                    UpdateProgressBar.Visible = True

                    Me.Refresh()

                    ' Tables that have a TabAdr column get a progress bar and have their TabAdr
                    ' values renumbered after the delete. Other tables skip both.
                    If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("TabAdr") Then
                        ' The underlying DataRows are collected before any Delete call, so each
                        ' deletion uses a fixed reference and not a grid row whose position the
                        ' earlier deletions have changed.
                        Dim EffectiveTableRows(ListaRowsSel.Count - 1) As DataRow
                        Dim EffRowNum As Integer = -1
                        For Each RowX As DataGridViewRow In ListaRowsSel
                            EffRowNum += 1
                            EffectiveTableRows(EffRowNum) = CType(RowX.DataBoundItem, DataRowView).Row
                        Next
                        ' The progress bar moves after each row, reaching ListaRowsSel.Count after
                        ' the last one.
                        For Intx As Integer = 0 To UBound(EffectiveTableRows)
                            EffectiveTableRows(Intx).Delete()
                            UpdateProgressBar.Value = Intx + 1
                            UpdateProgressBar.Refresh()
                        Next
                        ' AcceptChanges turns the Deleted rows into actual removals, so the grid's
                        ' rows below show only the survivors.
                        DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.AcceptChanges()

                        'Qui sotto correggo gli indici delle righe DataGrid!!!!!!!!!
                        For Intx As Integer = 0 To CurrentTableGrid.Rows.Count - 1
                            Dim TabRow As DataRow = CType(CurrentTableGrid.Rows(Intx).DataBoundItem, DataRowView).Row
                            Dim CurrTextVal As Integer = CInt(TabRow("TabAdr"))
                            ' Sets each remaining row's TabAdr to its position in the grid, so the
                            ' values run 0..n-1 with no gaps. For example, TabAdr values 0,1,2,3
                            ' with row 1 deleted become 0,1,2. These writes come after
                            ' AcceptChanges, so the rows they change are left marked as modified.
                            If CurrTextVal <> Intx Then
                                TabRow("TabAdr") = Intx
                            End If
                        Next

                        'Dirty flag....
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    Else
                        ' Same collect-then-delete steps as above, but without progress updates or
                        ' TabAdr renumbering.
                        Dim EffectiveTableRows(ListaRowsSel.Count - 1) As DataRow
                        Dim EffRowNum As Integer = -1
                        For Each RowX As DataGridViewRow In ListaRowsSel
                            EffRowNum += 1
                            EffectiveTableRows(EffRowNum) = CType(RowX.DataBoundItem, DataRowView).Row
                        Next
                        For Intx As Integer = 0 To UBound(EffectiveTableRows)
                            EffectiveTableRows(Intx).Delete()
                        Next
                        DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.AcceptChanges()

                        'Dirty flag....
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    End If


                    'Nuova configurazione del dataset
                    ReDim _elfDataBuffer(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)
                    ' The buffers are resized to the new row count and their contents are cleared,
                    ' as in Aggiungi_Click.
                    ReDim _appliedRowStatus(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)

                    'Finita l'eliminazione....
                    UpdateProgressBar.Visible = False

                    'Abilito la lista-tabella...
                    CurrentTableGrid.Enabled = True
                    CurrentTableGrid.Visible = True

                    'Correggo la scrollbar verticale del datagrid
                    IxneLor.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)

                    ' Row colours are recomputed for the remaining rows.
                    AggiornaColoriRighe()

                End If

            End If

        End If

        ' Runs on every path that reaches it, including when nothing was selected or the user
        ' answered No.
        CurrentTableGrid.Refresh()
        ' CorrectErrorCount still holds its default value here, as in Aggiungi_Click.
        ModificaInterfacciaInBaseAPresenzaErrori(CorrectErrorCount)

        'Gestione corretta dell'indice...
        If IndexPosition < CurrentTableGrid.Rows.Count Then
            ' Keeps the old row position when it still exists; otherwise the cursor moves to the
            ' new last row. For example, with 10 rows, the cursor on row 9 and 2 rows deleted, 9
            ' is not below 8, so row 7 becomes current. An empty grid gets no current cell.
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(IndexPosition).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        Else
            If CurrentTableGrid.Rows.Count > 0 Then
                CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            End If
        End If

        'Aggiorno i valori Database - Form e tutto quello che serve...
        AggiornaUIDaDatabase(False)

        'Visibilità della ricerca per nome su lista prodotti
        NameSearchGroupVisibility()

    End Sub

    ''' <summary>
    ''' Reloads the grid from ELFCheck_Table. It first sets the device's address window and row
    ''' filter from ELFCheck_CalibrationTypeID, then binds the table's DefaultView through a new
    ''' BindingSource, rebuilds the column set, resizes the row buffers and recolours the rows.
    ''' </summary>
    Public Sub Reload_ELFCheck_Table() 'Aggiorna la tabella

        Dim CursoreAppoggio As Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        Dim CurrentListaBSObject As New BindingSource

        With DeviceContext.ActiveDevice.CurrentDevice

            ' The window is reset to its widest range, 0 to Long.MaxValue, and keeps that range
            ' unless a single matching calibration type row supplies bounds.
            .ELFCheck_indirizzoMinimo = 0
            .ELFCheck_indirizzoMassimo = Long.MaxValue

            ' With an empty ELFCheck_CalibrationTypeID, the existing RowFilter is left as it is
            ' and the window stays at its widest.
            If .ELFCheck_CalibrationTypeID <> "" Then
                If .ELFCheck_Table.TableName = "CalibrationTypes" Then
                    .ELFCheck_Table.DefaultView.RowFilter = "ID='" & .ELFCheck_CalibrationTypeID & "'" 'Per la tabella CalibrationTypes viene filtrato in base all'ID
                Else
                    .ELFCheck_Table.DefaultView.RowFilter = "CalibrationTypeID='" & .ELFCheck_CalibrationTypeID & "'" 'Per tutat le altre tabelle viene filtrato in base al CalibrationTypeID
                    ' Looks up the calibration type row whose address and Size give the window for
                    ' the non-CalibrationTypes tables.
                    Dim RowsCab As DataRow() = .DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" & .ELFCheck_CalibrationTypeID & "'")

                    ' Zero matches or duplicate matches leave the window at its widest.
                    If RowsCab.Length = 1 Then
                        Dim SomeDataRow As DataRow = RowsCab(0)
                        Try
                            .ELFCheck_indirizzoMinimo = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(SomeDataRow(Brute_Colonna_VAR_address))
                            Try
                                ' The window covers the type's bytes: the last address is start +
                                ' Size - 1. For example, address 4096 with Size 16 gives
                                ' 4096..4111.
                                .ELFCheck_indirizzoMassimo = .ELFCheck_indirizzoMinimo + CLng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(SomeDataRow("Size"))) - 1
                                ' A Size of 0 or less would put the end before the start, so the
                                ' upper bound falls back to Long.MaxValue.
                                If .ELFCheck_indirizzoMassimo < .ELFCheck_indirizzoMinimo Then
                                    .ELFCheck_indirizzoMassimo = Long.MaxValue
                                End If

                            Catch

                                ' A Size that cannot be parsed, or a sum that overflows Long, also
                                ' leaves the upper bound open.
                                .ELFCheck_indirizzoMassimo = Long.MaxValue

                            End Try
                        Catch

                            ' If the address cannot be parsed, the start falls back to 0; the
                            ' upper bound keeps its Long.MaxValue reset because the inner block
                            ' never ran.
                            .ELFCheck_indirizzoMinimo = 0

                        End Try
                    End If
                End If
            End If

        End With

        'Invio il DataSource al BindingSource
        CurrentListaBSObject.DataSource = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView

        'Collego il BindingSource al BindingNavigator
        MyObjectsNavigator.BindingSource = CurrentListaBSObject
        ' The navigator shares the grid's BindingSource, so both move over the same filtered view.
        MyObjectsNavigator.Refresh()

        'Resetto gli array del caso....
        ReDim _elfDataBuffer(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)
        ' Both per-row arrays are recreated to match the current table row count, dropping their
        ' old contents.
        ReDim _appliedRowStatus(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)

        'Colorazione righe...
        AggiornaColoriRighe()

        ''''''''''''''''''''''''''''''''''''''''''''''''''
        'IMPORTANTE!!!!!!! Il datasource va applicato
        'alla tabella dopo aver definito il template delle
        'colonne...
        ''''''''''''''''''''''''''''''''''''''''''''''''''
        '--------------------
        'Assegno colonne al DataGrid
        '--------------------
        With CurrentTableGrid
            ' Disabled while columns are rebuilt and bound, so binding-triggered CellEnter events
            ' do not call AggiornaUIDaDatabase.
            .Enabled = False
            ' With auto-generation off and the old columns cleared, the grid shows only the
            ' columns added below, each bound by DataPropertyName.
            .AutoGenerateColumns = False
            .Columns.Clear()

            ' CurrIndex gives consecutive DisplayIndex values in the order the columns are added.
            ' Columns that are not given one keep their default position.
            Dim CurrIndex As Integer = 0

            ' The hidden TabAdr column is added only while the importer is connected.
            If DeviceCalibration.CalibrationImporter.IsConnected Then
                .Columns.Add("TabAdr", "index")
                .Columns(.Columns.Count - 1).DataPropertyName = "TabAdr"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = False
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            ' The name column is always added, with its header text taken from the form's
            ' localized menu entries.
            .Columns.Add(Brute_Colonna_VAR_name, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_FACTORYNAME"))
            .Columns(.Columns.Count - 1).DataPropertyName = Brute_Colonna_VAR_name
            .Columns(.Columns.Count - 1).ReadOnly = True
            .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
            CurrIndex += 1

            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(Brute_Colonna_VAR_address) Then
                .Columns.Add(Brute_Colonna_VAR_address, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_ADDRESS"))
                .Columns(.Columns.Count - 1).DataPropertyName = Brute_Colonna_VAR_address
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = True
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(Brute_Colonna_VAR_size) Then
                .Columns.Add(Brute_Colonna_VAR_size, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_NBYTE"))
                .Columns(.Columns.Count - 1).DataPropertyName = Brute_Colonna_VAR_size
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = True
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            ' OffsetByte and NByteSingleValue are bound but hidden, and do not take a CurrIndex
            ' position.
            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("OffsetByte") Then
                .Columns.Add("OffsetByte", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_OFFSETBYTE"))
                .Columns(.Columns.Count - 1).DataPropertyName = "OffsetByte"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = False
            End If

            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("NByteSingleValue") Then
                .Columns.Add("NByteSingleValue", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_NBYTESINGLEVALUE"))
                .Columns(.Columns.Count - 1).DataPropertyName = "NByteSingleValue"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = False
            End If

            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("Signed") Then
                .Columns.Add("Signed", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_SIGNED"))
                .Columns(.Columns.Count - 1).DataPropertyName = "Signed"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = True
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            'Visibile
            For Intx As Integer = 0 To Generico.SharedVars.extern_UltimoIndicelingua
                Dim CurrFieldName As String

                CurrFieldName = "VarNameL" & Trim(Str(Intx))
                If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(CurrFieldName) Then
                    .Columns.Add(CurrFieldName, CurrFieldName)
                    .Columns(.Columns.Count - 1).DataPropertyName = CurrFieldName
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                End If

                CurrFieldName = "DescL" & Trim(Str(Intx))
                If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(CurrFieldName) Then
                    .Columns.Add(CurrFieldName, CurrFieldName)
                    .Columns(.Columns.Count - 1).DataPropertyName = CurrFieldName
                    .Columns(.Columns.Count - 1).ReadOnly = True

                    .Columns(.Columns.Count - 1).HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_DESCRIPTION")
                    ' Only the selected language's description is visible and takes the next
                    ' display position. For example, with languages 0..2 and language 1 selected,
                    ' DescL1 is shown and DescL0 and DescL2 stay hidden.
                    .Columns(.Columns.Count - 1).Visible = (Intx = Generico.SharedVars.extern_Selected_Language)

                    If Intx = Generico.SharedVars.extern_Selected_Language Then
                        .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                        CurrIndex += 1
                    End If

                End If

                ''''''''''''''''''
                'Nome asap...
                ''''''''''''''''''
                CurrFieldName = "ASAPName"
                ' ASAPName does not depend on the language index, so the Contains check adds it
                ' only on the first pass.
                If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(CurrFieldName) AndAlso Not .Columns.Contains(CurrFieldName) Then
                    .Columns.Add(CurrFieldName, CurrFieldName)
                    .Columns(.Columns.Count - 1).DataPropertyName = CurrFieldName
                    .Columns(.Columns.Count - 1).ReadOnly = True
                    .Columns(.Columns.Count - 1).Visible = False
                End If

            Next

            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("UseMaxSize") Then
                .Columns.Add("UseMaxSize", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "CO_USEMAXSIZE"))
                .Columns(.Columns.Count - 1).DataPropertyName = "UseMaxSize"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = True
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            ' IsArray and the ELF variable type column are bound for data access but kept hidden,
            ' though they still take a CurrIndex position.
            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("IsArray") Then
                .Columns.Add("IsArray", "")
                .Columns(.Columns.Count - 1).DataPropertyName = "IsArray"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = False
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(Brute_Colonna_VAR_ELFVarType) Then
                .Columns.Add(Brute_Colonna_VAR_ELFVarType, "")
                .Columns(.Columns.Count - 1).DataPropertyName = Brute_Colonna_VAR_ELFVarType
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).Visible = False
                .Columns(.Columns.Count - 1).DisplayIndex = CurrIndex
                CurrIndex += 1
            End If

            ' Mono's: its grid keeps the rows (made anew on every bind and sort) at the designer's RowTemplate.Height of
            ' 17 px, where .NET's AutoSizeRowsMode grows them to their text, and its text cell draws nothing in a row
            ' lower than a line of the font. The rows take at least a row's default height (the font's height + 9).
            .RowTemplate.Height = Math.Max(.RowTemplate.Height, .Font.Height + 9)
            ' The data source is attached only after the column set is complete, as the note above
            ' requires.
            .DataSource = CurrentListaBSObject
            .Refresh()
            .Enabled = True

        End With

        ' Column widths stored under "ValidationList" are applied once the grid has its final
        ' columns.
        DeviceCalibration.CalibrationImporter.ApplyDataGridColumnWidths("ValidationList", CurrentTableGrid)

        CursoreAppoggio = Nothing
        CurrentListaBSObject = Nothing

        'Colorazione righe...
        AggiornaColoriRighe()

    End Sub

End Class
End Namespace
