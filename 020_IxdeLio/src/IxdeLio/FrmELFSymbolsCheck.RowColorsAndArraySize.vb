' Manages the symbol-check grid by classifying each row's variable name, painting it from that
' status and letting the user find, navigate or delete flagged rows. Row statuses live in
' _elfDataBuffer, indexed by grid row position: 1 is valid, 2 is a bad name and 3 is a duplicated
' name. RinfrescoColoriGriglia paints only the rows whose status differs from _appliedRowStatus.
' Any change to row order or count must therefore resize or clear both arrays before the colours
' are recomputed. The array-size methods size a scrollbar and a byte label from an element's byte
' width and its position in the array.
Imports ECTDbClassLibrary
Imports IxneLor
Imports IxdeLio.Generico

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " UI Management "

    ''' <summary>
    ''' Recomputes every row's status and then repaints. _elfDataBuffer must already hold at least
    ''' as many entries as the grid has rows.
    ''' </summary>
    Public Sub AggiornaColoriRighe()

        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub
        Dim CursoreIniziale As Cursor = Cursor.Current
        Dim ii As Integer

        Dim RowsCount As Integer, CmpStr() As String

        'General errors recognition
        RowsCount = CurrentTableGrid.Rows.Count

        ' Takes a snapshot of all names first, so the duplicate scan below compares plain strings
        ' instead of reading grid cells again.
        ReDim CmpStr(RowsCount - 1)
        For ii = 0 To RowsCount - 1
            CmpStr(ii) = CStr(CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Value)
        Next ii

        ' Name validation runs first, so the duplicate scan starts only from rows whose name is
        ' itself well formed.
        For ii = 0 To RowsCount - 1
            Dim variable_name As String
            variable_name = CStr(CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Value)
            If NomeErrato(variable_name) Then
                _elfDataBuffer(ii) = 2
            Else
                _elfDataBuffer(ii) = 1
            End If
        Next ii

        ' Quadratic pairwise scan: when a valid row shares its exact name with any other row, both
        ' rows of the pair become 3. For example, names A, B, A give statuses 3, 1, 3.
        For ii = 0 To RowsCount - 1
            If (_elfDataBuffer(ii) = 1) Then
                For jj As Integer = 0 To RowsCount - 1
                    If jj <> ii Then
                        If CmpStr(ii) = CmpStr(jj) Then
                            _elfDataBuffer(ii) = 3
                            _elfDataBuffer(jj) = 3
                        End If
                    End If
                Next jj
            End If
        Next ii

        RinfrescoColoriGriglia()

    End Sub


    ''' <summary>
    ''' Enter searches forward from the current row and wraps around. With 10 rows and the cursor on
    ''' row 7, rows 8 and 9 are checked, then rows 0 to 7.
    ''' </summary>
    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles RICERCATO.KeyDown

        Dim FromIndex As Integer

        Dim IndElementoTrovato As Integer = -1

        Dim ComparePhrase As String

        FromIndex = _currentErrorIndex

        Select Case e.KeyCode

            Case Keys.Enter

                ' With no current cell the search starts after row 0 and only reaches row 0 on the
                ' wrap-around pass.
                If Not CurrentTableGrid.CurrentCell Is Nothing Then
                    FromIndex = CurrentTableGrid.CurrentCell.RowIndex
                Else
                    FromIndex = 0
                End If

                ' The trimmed, uppercased text is matched with Like against the uppercased name,
                ' so the match ignores case.
                ComparePhrase = DeviceCalibration.CalibrationImporter.EscapeLikePattern(UCase(Trim(RICERCATO.Text)))
                For ii As Integer = FromIndex + 1 To CurrentTableGrid.Rows.Count - 1
                    If UCase(CStr(CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Value)) Like ComparePhrase Then
                        IndElementoTrovato = ii
                        ' Jumps past the wrap-around loop, so a hit after the cursor always wins
                        ' over one before it.
                        GoTo TrovatoSuccessivo
                    End If
                Next

                For ii As Integer = 0 To Math.Min(FromIndex, CurrentTableGrid.Rows.Count - 1)
                    If UCase(CStr(CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Value)) Like ComparePhrase Then
                        IndElementoTrovato = ii
                        Exit For
                    End If
                Next

TrovatoSuccessivo:

                ' The cursor moves only on a hit. Either way, _currentErrorIndex records where the
                ' search ended up.
                If IndElementoTrovato >= 0 Then
                    _currentErrorIndex = IndElementoTrovato
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(IndElementoTrovato).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    _currentErrorIndex = FromIndex
                End If

        End Select

    End Sub

    ''' <summary>
    ''' After confirmation, deletes every row flagged with a name error unless a formula already
    ''' uses that name. It then reports what was kept or that nothing was deleted, commits the
    ''' changes and resizes the colour arrays. Finally it restores the grid, recomputes the error
    ''' state and puts the cursor back near where it was.
    ''' </summary>
    Private Sub DeleteErroneousRows(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EliminaErrori.Click

        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

        Dim ErrorRecordCount As Integer

        Dim RecordNumber As Integer

        Dim DialogResult As MsgBoxResult

        Dim ExtremeIndex As Integer

        Dim DeletedRecordCount As Integer

        Dim VariableNameList As List(Of String)
        Dim NoErrorVariableNameList As List(Of String)

        Dim InitialVariableErrorName As String

        Dim MsgIn() As String = New String() {""}

        ' Message 4 asks Yes/No with No as the default button, so pressing Enter by mistake does
        ' not delete anything.
        DialogResult = CType( _
                        CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, _
                        SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, _
                        (MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2), CType(4, Short), MsgIn), MsgBoxResult)

        If DialogResult = MsgBoxResult.Yes Then

            ' The grid stays hidden while rows are removed. When it becomes visible again, the
            ' VisibleChanged handler repaints it.
            CurrentTableGrid.Enabled = False
            CurrentTableGrid.Visible = False

            UpdateProgressBar.Maximum = ErrorCount(ErrorRecordCount)
            UpdateProgressBar.Value = 0
            UpdateProgressBar.Visible = True
            Refresh()

            ExtremeIndex = CurrentTableGrid.CurrentCell.RowIndex 'salvo posizione iniziale del cursore

            VariableNameList = New List(Of String)
            NoErrorVariableNameList = New List(Of String)

            ' Walks backwards so that deleting a row never shifts the indexes of rows not yet
            ' visited.
            For RecordNumber = CurrentTableGrid.Rows.Count - 1 To 0 Step -1

                InitialVariableErrorName = ""
                If RecordConErroreNomeELFCheck(RecordNumber, InitialVariableErrorName) Then
                    ' A flagged row whose name a formula still uses is kept, and its name is
                    ' listed for message 94 instead.
                    If Not DeviceCalibration.CalibrationImporter.FormulaExists(InitialVariableErrorName) Then
                        CType(CurrentTableGrid.Rows(RecordNumber).DataBoundItem, DataRowView).Row.Delete()
                        DeletedRecordCount += 1
                        ' Deletions can outnumber the counted errors, so the progress value is
                        ' capped at the bar's maximum to stay in range.
                        If DeletedRecordCount <= UpdateProgressBar.Maximum Then
                            UpdateProgressBar.Value = DeletedRecordCount
                        End If
                        VariableNameList.Add(InitialVariableErrorName)
                    Else
                        NoErrorVariableNameList.Add(InitialVariableErrorName)
                    End If
                End If

            Next

            If NoErrorVariableNameList.Count > 0 Then

                ReDim MsgIn(-1)
                ReDim MsgIn(0)
                MsgIn(0) = Join(NoErrorVariableNameList.ToArray(), ", ")
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, _
                            SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, _
                            MsgBoxStyle.OkOnly, CType(94, Short), MsgIn)

            End If

            If VariableNameList.Count = 0 Then
                ReDim MsgIn(-1)
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, _
                                SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, _
                                (MsgBoxStyle.OkOnly), CType(96, Short), MsgIn)

            Else

                'confermo la modifica esterna alla modalità in edit
                DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.AcceptChanges()

                ' When connected, TabAdr is renumbered to match each row's new position, giving
                ' contiguous 0 to n-1 values. The changes are then committed a second time.
                If DeviceCalibration.CalibrationImporter.IsConnected Then

                    For RecordNumber = 0 To CurrentTableGrid.Rows.Count - 1
                        If CInt(CurrentTableGrid.Rows(RecordNumber).Cells("TabAdr").Value) <> RecordNumber Then
                            CurrentTableGrid.Rows(RecordNumber).Cells("TabAdr").Value = RecordNumber
                        End If
                    Next

                    'confermo la modifica esterna alla modalità in edit
                    DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.AcceptChanges()
                End If

                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                'ridimensiono i vettori dei colori all'upgrade
                ReDim _elfDataBuffer(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)
                ReDim _appliedRowStatus(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)

            End If

            'mi riposiziono a video nella situazione iniziale
            UpdateProgressBar.Visible = False
            CurrentTableGrid.Enabled = True
            CurrentTableGrid.Visible = True

            'Mi occupo delle barre scorrevoli
            FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)

            'aggiorno lo stato di errore
            AggiornaColoriRighe()
            ModificaInterfacciaInBaseAPresenzaErrori(ErrorRecordCount)

            ' Restores the saved row. If deletions left fewer rows, the cursor goes to the last
            ' row.
            If CurrentTableGrid.Rows.Count > 0 Then
                If ExtremeIndex < CurrentTableGrid.Rows.Count Then
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(ExtremeIndex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                End If
            End If

            AggiornaUIDaDatabase(False)

        End If

        ' Runs whether or not the user confirmed the deletion.
        NameSearchGroupVisibility()

    End Sub

    ''' <summary>
    ''' Acts only when the error bar's Maximum is 0, so its single position maps to one error row.
    ''' </summary>
    Private Sub BarErrori_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BarErrori.GotFocus

        Dim CursorRow As Integer

        If BarErrori.Maximum = 0 Then
            CursorRow = _errorRowIndexes(BarErrori.Value)
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CursorRow).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        End If

    End Sub

    ''' <summary>
    ''' Each scroll value is an index into _errorRowIndexes, which turns it into the grid row of
    ''' that error.
    ''' </summary>
    Private Sub NavigateToErrorRowOnScroll(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ScrollEventArgs) Handles BarErrori.Scroll

        Dim CursorRow As Integer

        CursorRow = _errorRowIndexes(BarErrori.Value)
        CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CursorRow).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)

    End Sub

    ''' <summary>
    ''' Returns the integer between the last '[' and the last ']', or 0. "POP[63]" gives 63,
    ''' "A[1][2]" gives 2, and "A[x]", "A[" or "NOME]VAR[12" give 0.
    ''' </summary>
    Public Function GetCurrentIndex(ByVal Name As String) As Integer

        Dim NewIndexplus As Integer
        Dim NewIndexminus As Integer

        Dim parsing_string As String

        'Ritorna l'indice tra parentesi quadre
        NewIndexplus = Name.LastIndexOf("[")
        NewIndexminus = Name.LastIndexOf("]")
        If NewIndexplus > -1 And NewIndexminus > -1 And NewIndexplus < NewIndexminus Then
            parsing_string = Name.Substring(NewIndexplus + 1, NewIndexminus - NewIndexplus - 1)
            If IsNumeric(parsing_string) Then
                GetCurrentIndex = CType(parsing_string, Integer)
            Else
                ' non è possibile ottenere indice numerico tra parentesi quadre
                Return 0
            End If
        Else
            'Non c'è index oppure c'è ma nomi errati come "NOME]VARIABILE[12" oppure "PIPPO[" (errore: non c'è il "]")
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Sizes the scrollbar to the elements left from CurrentIndex to the end of the array, and
    ''' shows the stored byte size rounded up to whole elements. For example, 100 elements of 4
    ''' bytes at index 63 give a maximum of 37. A stored size of 40 bytes then gives a value of 10.
    ''' </summary>
    Public Sub SistemaSizeArray(ByVal NbyteSingleValue As Integer, ByVal Nbyte As Integer, ByVal ArrayElementsCount As Integer, ByVal CurrentIndex As Integer, ByVal nbyteDatabase As Integer)

        Dim min_max_diff As Integer

        ArrayPortionScrollbar.Enabled = False

        'NbyteSingleValue Numero di byte occupato da un singolo valore per esempio 4
        'Nbyte = numero di byte che occupa la variabile che spesso è un vettore esempio: NbytesPopulation=400
        'ArrayElementsCount numero di elementi del vettore es: 100
        'Currentindex Es: VariabilePopulation[63] > currentindex=63
        DeviceCalibration.CalibrationImporter.RetryCount = NbyteSingleValue
        ' Flooring the difference at 1 keeps Maximum at or above this Minimum, even when the index
        ' is at or past the element count.
        ArrayPortionScrollbar.Minimum = 1

        min_max_diff = ArrayElementsCount - CurrentIndex

        If min_max_diff < 1 Then
            min_max_diff = 1
        End If

        ArrayPortionScrollbar.Maximum = min_max_diff
        ArrayPortionScrollbar.SmallChange = 1
        ArrayPortionScrollbar.LargeChange = 1

        ' devo considerare la possibilità che nbyte del database NON SIA un multiplo intero dell'array percui lo arrotondo
        ' Per esempio MAXQ ha 2 byte32 bits ogni valore ma volendo può salvare un elemento a 8 bits.
        ' La dimensione ridotta può avvenire con numero dispari di valori
        If nbyteDatabase < NbyteSingleValue Then
            nbyteDatabase = NbyteSingleValue
        End If

        If (NbyteSingleValue > 0) Then

            If (nbyteDatabase Mod NbyteSingleValue <> 0) Then

                ' A partial element counts as a whole one: 6 bytes of 4-byte values gives 1.5 → 2 → 8,
                ' and 10 bytes gives 2.5 → 3 → 12.
                nbyteDatabase = CInt(Math.Ceiling(nbyteDatabase / NbyteSingleValue)) * NbyteSingleValue

            End If

        End If

        SizeLab.Text = Trim(Str(nbyteDatabase))

        ' The quotient is exact here, because the size was rounded to a whole multiple above.
        ' Values beyond the remaining elements are clamped to the maximum.
        If NbyteSingleValue > 0 Then
            If CType(nbyteDatabase / NbyteSingleValue, Integer) <= min_max_diff Then
                ArrayPortionScrollbar.Value = CType(nbyteDatabase / NbyteSingleValue, Integer)
            Else
                ArrayPortionScrollbar.Value = min_max_diff
            End If
        Else
            ' With no element width there is no element count, so the scrollbar shows the full
            ' remaining range.
            ArrayPortionScrollbar.Value = min_max_diff

        End If

        SistemaAspettoArrayPortionScrollBarESize()

        If (ArrayElementsCount > 0) Then

            ArrayPortionScrollbar.Refresh()
            SizeLab.Visible = True
        Else

            SizeLab.Visible = True

        End If

        VerificaAbilitazioneArrayPortionScrollBar()

    End Sub

    ''' <summary>
    ''' Colours the size label. Orange means that, for the listed array-type tables, the stored size
    ''' covers fewer elements than remain. Red means the shown bytes exceed element width times
    ''' remaining elements, and it overrides the other colours. For example, a width of 4 with a
    ''' maximum of 37 allows 148 bytes, so 152 turns the label red.
    ''' </summary>
    Public Sub SistemaAspettoArrayPortionScrollBarESize()

        Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName

            Case "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes", "CalibrationTypes"

                If ArrayPortionScrollbar.Value < ArrayPortionScrollbar.Maximum Then
                    SizeLab.BackColor = Color.Orange
                Else
                    SizeLab.BackColor = Color.White
                End If

            Case "CalibrationValues"

                SizeLab.BackColor = Color.White

            Case Else

                SizeLab.BackColor = Color.White

        End Select

        If (Val(SizeLab.Text) > DeviceCalibration.CalibrationImporter.RetryCount * ArrayPortionScrollbar.Maximum) Then
            SizeLab.BackColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Sorting changes which record sits at each row index, so the applied-colour cache is cleared
    ''' before the statuses are recomputed.
    ''' </summary>
    Private Sub CurrentTableGrid_Sorted(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CurrentTableGrid.Sorted

        ReDim _appliedRowStatus(DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Rows.Count - 1)
        AggiornaColoriRighe()

    End Sub

    ''' <summary>
    ''' Paints only the rows whose status changed since they were last painted. This relies on both
    ''' arrays covering every grid row.
    ''' </summary>
    Public Sub RinfrescoColoriGriglia()

        'Questa funzione aggiorna il colore degli item dopo il check

        For ii As Integer = 0 To CurrentTableGrid.Rows.Count - 1

            If _appliedRowStatus(ii) <> _elfDataBuffer(ii) Then

                ' Status 2 is red, 1 is white and 3 is orange. Any other value leaves the cell as
                ' it is, but is still recorded as applied.
                Select Case _elfDataBuffer(ii)

                    Case 2
                        CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Style.BackColor = Color.Red

                    Case 1
                        CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Style.BackColor = Color.White

                    Case 3
                        CurrentTableGrid.Rows(ii).Cells(Brute_Colonna_VAR_name).Style.BackColor = Color.Orange

                End Select

                _appliedRowStatus(ii) = _elfDataBuffer(ii)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Repaints when the grid is shown again, for example after the deletion routine has hidden it.
    ''' </summary>
    Private Sub CurrentTableGrid_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CurrentTableGrid.VisibleChanged

        If CurrentTableGrid.Visible Then
            RinfrescoColoriGriglia()
        End If

    End Sub

    Private Sub aggiungi_selezione_variabili_elf_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles aggiungi_selezione_variabili_elf.Click

        CaricaMulti()
        NameSearchGroupVisibility()

    End Sub

#End Region

End Class
End Namespace
