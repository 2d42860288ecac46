' Provides grid helpers for the calibration editor. They fill a group grid from the navigator's
' current row, localize navigator tooltips and reset column sort indicators. They also handle
' Ctrl+C and Ctrl+V for both a DataGridView and a SuperGridControl. A paste splits clipboard text
' into lines and tab-separated fields and lays it out from the top-left selected cell. It writes
' only into cells that are selected and editable, then sets the device change flag and calls
' UpdateChangeFlagAndRefresh. The module also picks a first-column active cell and loops an open
' dialog until a usable device XML is chosen or the dialog is cancelled.
Imports DevComponents.DotNetBar.SuperGrid
Imports DeviceContext
Imports DeviceEditorHost
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports IxdeLio
Imports GallaNor.CommonModuleAC
Imports GallaNor.DialogModule
Imports LandaVik.FileModule
Imports LandaVik.Folders
Imports LandaVik.StringModule
Imports IxneLor.FormAndControlModule
Imports TimingAndNaming.IdentifierHelpers

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Has three outcomes. An empty navigator list leaves an empty white grid. A null GroupID
    ''' leaves an empty grid that is white for Type 10 or 50 and orange otherwise. Otherwise two
    ''' columns (ID and a localized name) are rebuilt with one row per listed group found in the
    ''' device's Groups table.
    ''' </summary>
    Public Sub BindGroupColumns(navigator As BindingNavigator, grid As DataGridView)
        grid.ColumnHeadersVisible = True 'farlo qui perchè se farlo in Impostazionecolore... è impreciso

        ' The localized header is read before the branches because only the last branch uses it,
        ' for the Name column.
        Dim AncheRidenominaDisplayid As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing)
        If navigator.BindingSource.List.Count = 0 Then
            grid.Enabled = False
            grid.DataSource = Nothing
            grid.Rows.Clear()
            grid.Enabled = True
            grid.BackgroundColor = Color.White
        Else
            ' BindingSource.Current is a DataRowView when the list is bound to a DataTable; its
            ' Row carries the GroupID and Type fields tested below.
            Dim currentRow As DataRow = CType(CType(navigator.BindingSource.Current, DataRowView).Row, DataRow)
            If IsDBNull(currentRow("GroupID")) Then
                grid.Enabled = False
                grid.DataSource = Nothing
                grid.Rows.Clear()
                grid.Enabled = True
                Select Case CType(currentRow("Type"), Integer)
                    Case 10, 50
                        grid.BackgroundColor = Color.White
                    Case Else
                        grid.BackgroundColor = Color.Orange
                End Select
            Else
                ' The grid is disabled while its columns and rows are rebuilt, and enabled again
                ' only after the loop.
                grid.Enabled = False
                grid.DataSource = Nothing
                grid.Rows.Clear()
                grid.Columns.Clear()
                grid.Columns.Add("ID", "ID")
                grid.Columns.Item("ID").Visible = True
                grid.Columns.Add("Name", AncheRidenominaDisplayid)
                ' GroupID holds several IDs separated by ';'. It is upper-cased before splitting,
                ' so "g1;G2" yields "G1" and "G2" and each is looked up in that form.
                Dim splitted() As String = Split(StringaNonNull(currentRow, "GroupID").ToUpper, ";")
                Dim vals(UBound(splitted)) As String
                For i As Integer = 0 To UBound(splitted)
                    ' Apostrophes are doubled so an ID such as O'X becomes the filter literal
                    ' 'O''X' instead of ending the string early.
                    Dim groupRows() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select("ID='" & Replace(splitted(i), "'", "''") & "'")
                    ' IDs with no match in Groups are dropped silently. For "A;B" with only A
                    ' present, the grid gets one row.
                    If groupRows.Length > 0 Then
                        grid.Rows.Add()
                        grid.Rows.Item(grid.Rows.Count - 1).Cells.Item("ID").Value = splitted(i)
                        ' The name comes from the column "VarName" followed by the
                        ' selected-language suffix, so each language reads its own column.
                        grid.Rows.Item(grid.Rows.Count - 1).Cells.Item("Name").Value = StringaNonNull(groupRows(0)("VarName" & Generico.SharedVars.Extern_LinguaSel))
                    End If
                Next i
                grid.BackgroundColor = Color.White
                grid.Enabled = True
            End If
        End If
        ' Under Mono the added rows keep the template's 17 pixels (see ConfigureColumns) and are drawn empty.
        grid.AutoResizeRows()
        CorreggiRappresentazioneVerticalScrollBarDataGridView(grid)
    End Sub


    ''' <summary>
    ''' Each navigator button gets the menu text whose key is listed, looked up under the current
    ''' descriptor's Name.
    ''' </summary>
    Public Sub SetNavigatorTooltips(navigator As BindingNavigator)
        navigator.MoveFirstItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "CMD4", Nothing)
        navigator.MovePreviousItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "CMD5", Nothing)
        navigator.MoveNextItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "CMD6", Nothing)
        navigator.MoveLastItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "CMD7", Nothing)
        navigator.PositionItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "TXT80", Nothing)
        navigator.CountItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "TXT81", Nothing)
    End Sub

    ''' <summary>
    ''' Clears every header sort arrow and sets Programmatic mode, so clicking a header no longer
    ''' sorts that column automatically.
    ''' </summary>
    Public Sub ResetDataGridViewColumnSort(ByRef grid As DataGridView)
        For Each K As DataGridViewColumn In grid.Columns
            K.HeaderCell.SortGlyphDirection = SortOrder.None
            K.SortMode = DataGridViewColumnSortMode.Programmatic
        Next
    End Sub

    ''' <summary>
    ''' SuperGrid counterpart of the routine above: it clears both the sort direction and its
    ''' indicator on every primary-grid column.
    ''' </summary>
    Public Sub ResetSuperGridColumnSort(ByRef grid As SuperGridControl)
        For Each K As GridColumn In grid.PrimaryGrid.Columns
            K.SortDirection = SortDirection.None
            K.SortIndicator = SortIndicator.None
        Next
    End Sub


    ''' <summary>
    ''' True only when SanitizeIdentifier returns the value unchanged, i.e. the value already has
    ''' the sanitized form.
    ''' </summary>
    Public Function MatchesTranslatedName(value As String) As Boolean
        Return (SanitizeIdentifier(value) = value) 'tutte le stringhe lightning carton non hanno le virgolette quindi 
    End Function

    ''' <summary>
    ''' Returns 1 after a copy, 2 after a paste, and 0 when no paste target is selected or the key
    ''' is neither Ctrl+C nor Ctrl+V. Copy relies on the grid's own clipboard content; paste is done
    ''' by hand below.
    ''' </summary>
    Public Function HandleGridKeyDown(grid As DataGridView, keyArgs As KeyEventArgs) As Integer
        If keyArgs.Control And keyArgs.KeyCode = Keys.C Then
            Dim content As DataObject = grid.GetClipboardContent()
            If content IsNot Nothing Then Clipboard.SetDataObject(content)
            keyArgs.Handled = True
            Return 1
        ElseIf keyArgs.Control And keyArgs.KeyCode = Keys.V Then   ' se vogliamo scrivere non possono essere in header
            ' With nothing selected the key is still marked handled, so the grid does not run its
            ' own paste.
            If grid.SelectedCells.Count = 0 Then
                keyArgs.Handled = True
                Return 0
            End If
            'INIZIO PASTE
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Maximum = grid.SelectedCells.Count
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = 0
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = True
            ' The anchor starts at the current cell and moves to the smallest row and display
            ' position among selected cells. With the current cell at row 5, position 3 and a
            ' selection over rows 4–6, positions 2–3, pasting starts at row 4, position 2.
            Dim minRowIndex As Integer = grid.CurrentCell.RowIndex
            Dim minCSDI As Integer = grid.CurrentCell.ColumnIndex
            Dim minColIndex As Integer = grid.Columns.Item(minCSDI).DisplayIndex
            For Each i As DataGridViewCell In grid.SelectedCells
                If i.RowIndex < minRowIndex Then minRowIndex = i.RowIndex
                If grid.Columns.Item(i.ColumnIndex).DisplayIndex < minColIndex Then minColIndex = grid.Columns.Item(i.ColumnIndex).DisplayIndex
            Next
            ' The first displayed cell and current cell are saved here and restored after the
            ' refresh below, so the view does not jump.
            Dim ReciprocoFirstDisplayedCell_RowIndex As Integer = grid.FirstDisplayedCell.RowIndex
            Dim ReciprocoFirstDisplayedCell_ColumnIndex As Integer = grid.FirstDisplayedCell.ColumnIndex
            Dim ReciprocoCurrentCell_RowIndex As Integer = grid.CurrentCell.RowIndex
            Dim ReciprocoCurrentCell_ColumnIndex As Integer = grid.CurrentCell.ColumnIndex

            ' Maps display position to column index. If column 0 is shown third, ColumnOrders(2) =
            ' 0, so field offsets follow the order on screen, not the column collection.
            Dim ColumnOrders(grid.Columns.Count - 1) As Integer
            For j As Integer = 0 To grid.Columns.Count - 1
                ColumnOrders(grid.Columns.Item(j).DisplayIndex) = j
            Next

            ' PARTE NUOVA 
            Dim fg As String = Clipboard.GetText()
            ' Lines are split on CR only; fields within a line are split on TAB below.
            Dim righe() As String = fg.Split(ChrW(13))

            For Each riga As String In righe
                ' Once the target row passes the last grid row, the rest of the clipboard is
                ' ignored; no rows are appended.
                If minRowIndex < grid.RowCount Then
                    If riga.Length > 0 Then
                        Dim valori() As String = riga.Split(ChrW(9))
                        For i As Integer = 0 To valori.GetLength(0) - 1
                            ' A blank field writes nothing but still takes a column slot, so
                            ' "1\t\t3" fills the first and third columns only.
                            If Not PULISCI_STRINGA(valori(i), False, False) = "" Then
                                If minColIndex + i <= UBound(ColumnOrders) Then
                                    ' Only cells inside the selection receive values, so a
                                    ' clipboard block larger than the selection is clipped to it.
                                    If grid.SelectedCells.Contains(grid.Item(ColumnOrders(minColIndex + i), minRowIndex)) Then
                                        If Not grid.Columns(ColumnOrders(minColIndex + i)).ReadOnly Then
                                            Try
                                                ' The text is converted to the cell's ValueType. A
                                                ' failed conversion, such as "abc" into an Integer
                                                ' column, is caught and logged, and the paste moves
                                                ' on to the next field.
                                                grid.Item(ColumnOrders(minColIndex + i), minRowIndex).Value = Convert.ChangeType(PULISCI_STRINGA(valori(i), False, False), grid.Item(ColumnOrders(minColIndex + i), minRowIndex).ValueType)
                                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                                ' The current cell follows the last successfully
                                                ' written cell and is restored to it after the
                                                ' paste.
                                                ReciprocoCurrentCell_RowIndex = minRowIndex
                                                ReciprocoCurrentCell_ColumnIndex = ColumnOrders(minColIndex + i)
                                            Catch ex As Exception
                                                SuperDebugPrintError(ex.Message)
                                            End Try
                                        End If
                                    End If
                                End If
                            End If

                            If EditorStartup.CurrentDescriptor.GeneralProgressBar.Value < EditorStartup.CurrentDescriptor.GeneralProgressBar.Maximum Then
                                EditorStartup.CurrentDescriptor.GeneralProgressBar.Value += 1
                            End If
                        Next
                    End If
                    ' The row advances for every line, including empty ones, so an empty line
                    ' leaves one grid row untouched.
                    minRowIndex += 1
                Else
                    Exit For
                End If
            Next
            ''fine nuovo
            UpdateChangeFlagAndRefresh()

            ' Restoring the current cell before FirstDisplayedCell lets the saved scroll position
            ' win if setting the current cell scrolled the grid.
            grid.CurrentCell = grid.Rows.Item(ReciprocoCurrentCell_RowIndex).Cells.Item(ReciprocoCurrentCell_ColumnIndex)
            grid.FirstDisplayedCell = grid.Rows.Item(ReciprocoFirstDisplayedCell_RowIndex).Cells.Item(ReciprocoFirstDisplayedCell_ColumnIndex)
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = False

            keyArgs.Handled = True
            Return 2
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Same return codes as HandleGridKeyDown (1 copy, 2 paste, 0 otherwise). Column positions
    ''' count only visible columns, through VisibleColumnOrder.
    ''' </summary>
    Public Function HandleSuperGridClipboardKey(grid As SuperGridControl, keyArgs As KeyEventArgs) As Integer
        If keyArgs.Control And keyArgs.KeyCode = Keys.C Then
            If grid.PrimaryGrid.SelectedCellCount = 0 Then
                keyArgs.SuppressKeyPress = True
                keyArgs.Handled = True
                Return 0
            End If
            ' Maps visible position to column index. Hidden columns get no slot, and the array is
            ' trimmed to the visible count.
            Dim ColumnOrders(grid.PrimaryGrid.Columns.Count - 1) As Integer
            Dim ActualLen As Integer = 0
            For j As Integer = 0 To grid.PrimaryGrid.Columns.Count - 1   ''''RIPETUTO TROPPE VOLTE
                If grid.PrimaryGrid.Columns.Item(j).Visible Then
                    ActualLen += 1
                    ColumnOrders(VisibleColumnOrder(grid, grid.PrimaryGrid.Columns.Item(j))) = j
                End If
            Next
            Array.Resize(ColumnOrders, ActualLen)
            Dim MinRowIndex As Integer = Integer.MaxValue
            Dim MaxRowIndex As Integer = Integer.MinValue
            Dim MinColumnOrder As Integer = Integer.MaxValue
            Dim MaxColumnOrder As Integer = Integer.MinValue
            ' Finds the bounding box of the visible selected cells: rows by index and columns by
            ' visible position.
            For Each C As GridCell In grid.PrimaryGrid.SelectedCells
                If C.Visible Then
                    If C.RowIndex < MinRowIndex Then MinRowIndex = C.RowIndex
                    If C.RowIndex > MaxRowIndex Then MaxRowIndex = C.RowIndex
                    Dim ColumnOrderTemp As Integer = VisibleColumnOrder(grid, C.GridColumn)
                    ' A position beyond the mapped columns is ignored, so it cannot widen the box
                    ' past the array.
                    If ColumnOrders.Length > ColumnOrderTemp Then
                        If ColumnOrderTemp < MinColumnOrder Then MinColumnOrder = ColumnOrderTemp
                        If ColumnOrderTemp > MaxColumnOrder Then MaxColumnOrder = ColumnOrderTemp
                    End If
                End If
            Next
            Dim val As String = ""
            ' Every cell in the box gives its value plus a TAB if selected, or a bare TAB if not.
            ' Rows are joined by NewLine with no trailing line break. Cells (r1,c0)=A and
            ' (r2,c1)=B give "A\t\t" then "\tB\t".
            For RowIndex As Integer = MinRowIndex To MaxRowIndex
                Dim ActiveRow As GridRow = CType(grid.PrimaryGrid.Rows.Item(RowIndex), GridRow)
                For ColumnIndex As Integer = MinColumnOrder To MaxColumnOrder
                    If ActiveRow.Cells(ColumnOrders(ColumnIndex)).IsSelected Then
                        val &= Convert.ToString(ActiveRow.Cells(ColumnOrders(ColumnIndex)).Value) & ControlChars.Tab
                    Else
                        val &= ControlChars.Tab
                    End If
                Next
                If RowIndex < MaxRowIndex Then
                    val &= Environment.NewLine
                End If
            Next
            ' The clipboard is cleared first so only the text built here is left on it.
            Clipboard.Clear()
            Clipboard.SetDataObject(val)
            keyArgs.SuppressKeyPress = True
            keyArgs.Handled = True

            Return 1   ' restituisce CopyCmd
        ElseIf keyArgs.Control And keyArgs.KeyCode = Keys.V Then

            If grid.PrimaryGrid.SelectedCellCount = 0 Then
                keyArgs.SuppressKeyPress = True       'necessario altrimenti after ctrl+v il motore metteva un carattere sbagliato in celle selezionate
                keyArgs.Handled = True
                Return 0
            End If
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Maximum = grid.PrimaryGrid.SelectedCellCount
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = 0
            EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = True
            ' The paste anchor is computed as in the DataGridView version, but as a position among
            ' visible columns.
            Dim minRowIndex As Integer = grid.PrimaryGrid.ActiveCell.RowIndex
            Dim minCSDI As Integer = grid.PrimaryGrid.ActiveCell.ColumnIndex
            Dim minColIndex As Integer = VisibleColumnOrder(grid, grid.PrimaryGrid.Columns.Item(minCSDI))
            For Each i As GridCell In grid.PrimaryGrid.SelectedCells
                If i.RowIndex < minRowIndex Then minRowIndex = i.RowIndex
                If VisibleColumnOrder(grid, grid.PrimaryGrid.Columns.Item(i.ColumnIndex)) < minColIndex Then minColIndex = VisibleColumnOrder(grid, grid.PrimaryGrid.Columns.Item(i.ColumnIndex))
            Next
            Dim ReciprocoFirstDisplayedCell_RowIndex As Integer = grid.PrimaryGrid.FirstOnScreenRow.Index
            Dim ReciprocoFirstDisplayedCell_ColumnIndex As Integer = grid.PrimaryGrid.FirstOnScreenColumn.ColumnIndex
            Dim ColumnOrders(grid.PrimaryGrid.Columns.Count - 1) As Integer   ' trova column clipboard in column order
            Dim ActualLen As Integer = 0
            For j As Integer = 0 To grid.PrimaryGrid.Columns.Count - 1   ''''RIPETUTO TROPPE VOLTE
                If grid.PrimaryGrid.Columns.Item(j).Visible Then
                    ActualLen += 1
                    ColumnOrders(VisibleColumnOrder(grid, grid.PrimaryGrid.Columns.Item(j))) = j
                End If
            Next
            Array.Resize(ColumnOrders, ActualLen)
            Dim fg As String = Clipboard.GetText()
            Dim righe() As String = fg.Split(ChrW(13))

            For Each riga As String In righe
                If minRowIndex < grid.PrimaryGrid.Rows.Count Then
                    If riga.Length > 0 Then
                        Dim valori() As String = riga.Split(ChrW(9))
                        For i As Integer = 0 To valori.GetLength(0) - 1
                            If Not PULISCI_STRINGA(valori(i), False, False) = "" Then
                                If minColIndex + i <= UBound(ColumnOrders) Then
                                    ' The target cell is taken by visible position mapped back to
                                    ' a column index.
                                    Dim ActiveRow As GridRow = CType(grid.PrimaryGrid.Rows.Item(minRowIndex), GridRow)
                                    Dim targetgc As GridCell = ActiveRow.Cells(ColumnOrders(minColIndex + i))
                                    Dim cellSelected As Boolean = IsCellSelected(grid, targetgc)
                                    If cellSelected Then
                                        If Not grid.PrimaryGrid.Columns.Item(ColumnOrders(minColIndex + i)).ReadOnly Then
                                            Try
                                                ' The target type comes from the cell's current
                                                ' value. If that value is Nothing, GetType throws,
                                                ' the catch logs it, and the cell is left unchanged.
                                                Dim t As System.Type = CType(grid.PrimaryGrid.Rows.Item(minRowIndex), GridRow).Cells(ColumnOrders(minColIndex + i)).Value.GetType()
                                                CType(grid.PrimaryGrid.Rows.Item(minRowIndex), GridRow).Cells(ColumnOrders(minColIndex + i)).Value = Convert.ChangeType(PULISCI_STRINGA(valori(i), False, False), t)
                                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                            Catch ex As Exception
                                                SuperDebugPrintError(ex.Message)
                                            End Try
                                        End If
                                    End If
                                End If
                            End If
                            If EditorStartup.CurrentDescriptor.GeneralProgressBar.Value < EditorStartup.CurrentDescriptor.GeneralProgressBar.Maximum Then
                                EditorStartup.CurrentDescriptor.GeneralProgressBar.Value += 1
                            End If
                        Next
                    End If
                    minRowIndex += 1
                Else
                    Exit For
                End If
            Next

            ' Called once after all fields rather than per cell. The per-cell flag set above is
            ' what it has to work with.
            UpdateChangeFlagAndRefresh()

            EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = False
            keyArgs.SuppressKeyPress = True
            keyArgs.Handled = True
            Return 2
        End If
        Return 0

    End Function

    Public Sub DoNothing()
    End Sub

    ''' <summary>
    ''' Counts the visible columns whose DisplayIndex is lower than the given column's. With display
    ''' indexes 0 (visible), 1 (hidden), 2 (visible), the column at index 3 gets order 2.
    ''' </summary>
    Private Function VisibleColumnOrder(grid As SuperGridControl, column As GridColumn) As Integer
        Dim order As Integer = 0
        For Each K As GridColumn In grid.PrimaryGrid.Columns
            If K.Visible And K.DisplayIndex < column.DisplayIndex Then order += 1
        Next
        Return order
    End Function


    ''' <summary>
    ''' Every branch sets the text to empty. ShowDetails is True only while this runs and is always
    ''' False on return.
    ''' </summary>
    Public Sub ClearInfoText(textBox As ToolStripTextBox)
        textBox.Text = ""
        ShowDetails = True
        Select Case EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab.Name
            Case "TabPageCalibrationValues"
                textBox.Text = ""
            Case "TabPageCalibrationCurves"
                textBox.Text = ""
            Case "TabPageCalibrationSharedAxes"
                textBox.Text = ""
            Case "TabPageCalibrationMaps"
                textBox.Text = ""
            Case "TabPageCalibrationCuboids"
                textBox.Text = ""
            Case Else
        End Select
        ShowDetails = False
    End Sub

    ''' <summary>
    ''' Activates the cell in the visible column with DisplayIndex 0, on the row taken from the
    ''' active cell, else the active row, else the BindingSource position. If no visible column has
    ''' DisplayIndex 0, nothing happens.
    ''' </summary>
    Public Sub ActivateFirstColumnCell(grid As SuperGridControl)
        Dim primactivecolumn As GridColumn = Nothing
        ' for each colonne visibile displayindex = 0
        For Each K As GridColumn In grid.PrimaryGrid.Columns
            If K.DisplayIndex = 0 And K.Visible Then
                primactivecolumn = K
                Exit For
            End If
        Next
        'metti il cursore sulla prima colonna
        If Not primactivecolumn Is Nothing Then
            Try
                Dim temp As Integer = -1
                If Not grid.PrimaryGrid.ActiveCell Is Nothing Then
                    temp = grid.PrimaryGrid.ActiveCell.RowIndex
                ElseIf Not grid.PrimaryGrid.ActiveRow Is Nothing Then
                    temp = grid.PrimaryGrid.ActiveRow.Index
                Else
                    ' Used only when there is neither an active cell nor an active row. It assumes
                    ' the DataSource is a BindingSource; a failed cast is caught and logged below.
                    Dim vv As BindingSource = CType(grid.PrimaryGrid.DataSource, BindingSource)
                    temp = vv.Position
                End If
                ' A position of -1 means the source has no current item, so no cell is activated.
                If temp >= 0 Then
                    grid.PrimaryGrid.SetActiveCell(CType(grid.PrimaryGrid.Rows.Item(temp), GridRow).Cells(primactivecolumn))
                End If
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True and sets filePath only for a file that reads successfully and has a Channels
    ''' table with FactoryName and TabAdr columns. Cancelling the dialog returns False; every other
    ''' outcome reopens the dialog.
    ''' </summary>
    Public Function OpenDeviceFile(ByRef filePath As String) As Boolean
        Dim Result As Boolean = False
        Dim localChooseFile(0) As String
        ' The start folder is the saved LoadExtraVariablesDevice/Directory setting, falling back
        ' to the data directory's DEVICE subfolder when that setting is empty.
        Dim percorsoDefault As String = Generico.SharedVars.JalvaNoObj.Carica_SingoloSettaggio(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Generico.SharedVars.MyAlterParameter, Generico.SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", False)
        If percorsoDefault = "" Then
            percorsoDefault = GET_Directory_Data_ECT("") & "\DEVICE\"
        End If
DACAPO:
        ' Replace(".XML", ".", "") passes the extension filter as "XML".
        Dim opened As Boolean = ApriFile(Generico.SharedVars.CurrentForm, localChooseFile, Determina_titolo_filedialog(Generico.SharedVars, "OPEN_DEV_TITLE", "STANDARD_OPEN"), "", Replace(".XML", ".", ""), percorsoDefault, "", False)
        If Not opened Then
            Return Result
        End If

        If Not UCase(localChooseFile(0)) = "" Then
            ' Picking the currently loaded device's file (compared ignoring case) is treated like
            ' no choice, and the dialog is shown again.
            If Not UCase(localChooseFile(0)) = UCase(Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice)) Then
                Dim newdattable As New DataSet
                Dim KeepModify As Boolean
                Dim UserModify As Boolean = False
                If Generico.SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, Generico.SharedVars.MyAlterParameter, newdattable, localChooseFile(0), KeepModify, UserModify, False) Then
                    ' If the read reports UserModify, the dataset is discarded and the user must
                    ' choose again.
                    If UserModify Then
                        newdattable.Dispose()
                        GoTo DACAPO
                    End If
                    If newdattable.Tables.Contains("Channels") Then
                        If newdattable.Tables("Channels").Columns.Contains("FactoryName") And newdattable.Tables("Channels").Columns.Contains("TabAdr") Then
                            ' The folder of an accepted file is saved as the next default start
                            ' folder before returning.
                            Generico.SharedVars.JalvaNoObj.Salva_Settaggi(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Generico.SharedVars.MyAlterParameter, Generico.SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", GetPath(localChooseFile(0)), False, False)
                            filePath = localChooseFile(0)
                            Result = True
                            Return Result
                        End If
                    End If
                End If
                ' A dataset that failed validation is disposed before the dialog reopens, so
                ' repeated attempts do not keep old ones.
                newdattable.Dispose()
            End If
        End If
        GoTo DACAPO
    End Function


End Module
End Namespace
