' Compares the table selected in two database panes cell by cell, and shows the result in the grid
' colors, the table lists' status columns and the difference-navigation buttons. State lives in
' module fields: DbControls holds the two panes, each with its dataset, table list, DiffBuffer of
' per-cell codes and DifferentRowsList, and ActiveIndex picks the pane being loaded. Loading runs
' OpenDatabase, ActivateDatabase and RefreshTables, which merges table names through
' CollectTableNames and AddMissingTableRows and then rates every table in CompareAllTables.
' Selecting a table runs CompareTables: DiffTables aligns rows with filler rows, fills the buffers
' and calls PropagateDiffMarks and ComputeDifferences, then ApplyDiffColors paints and
' DetectChanges and UpdateTableListRow refresh the list row. DiffTables must fill the buffers
' before they are painted or scanned.
Imports GallaDor
Imports GallaDor.GallaDorForm
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik
Imports GallaNor
Imports ValnoLin
Imports Utilities

Namespace DatabaseComparison
    Partial Friend Module DatabaseComparer

        Public CurrentRowIndex As Integer
        ''' <summary>
        ''' Reset to False at the start of CompareTables and RefreshTables; CompareTables sets it
        ''' True when both panes enter the row-level diff, whatever DiffTables then finds.
        ''' </summary>
        Public HasDifferences As Boolean = False
        ''' <summary>
        ''' SingleViewIndex is the pane ResizeDbControls shows full width in one-pane mode and on
        ''' the left in two-pane mode; SplitViewIndex is hidden in one-pane mode and placed on the
        ''' right otherwise.
        ''' </summary>
        Public SingleViewIndex As Integer
        Public SplitViewIndex As Integer
        ''' <summary>
        ''' Source of the ColumnResizeMode, FontSize and FontFamily settings read by
        ''' GetColumnResizeMode and GetGridFont.
        ''' </summary>
        Public GeneralSettings As ECTGPSettings
        Public DevicesXml As ECTDbClassLibrary.JalvaNo
        Public RemoteDeviceManagerStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
        Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Public Remotable32AgentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
        Public Remotable32Agent As Remotable32AgentInterface.IRemotable32AgentInterface

        ''' <summary>
        ''' The two database panes, indexed 0 and 1; every comparison routine here reads and writes
        ''' both, including each pane's DiffBuffer grid of per-cell codes and its DifferentRowsList.
        ''' </summary>
        Public WithEvents DbControls As GallaDorArray
        Public IsBusy As Boolean

        ''' <summary>
        ''' Background given to the active pane's TLP and nomelab by UpdatePanelColors, and only in
        ''' two-pane mode.
        ''' </summary>
        Public HighlightColor As System.Drawing.Color

        ''' <summary>
        ''' Pane (0 or 1) that the next load targets and that UpdatePanelColors highlights;
        ''' OpenDatabase picks it before loading and ActivateDatabase acts on it.
        ''' </summary>
        Public ActiveIndex As Short

        Public ScrollOffset As Integer
        Public CompareMode As Integer
        Public RowCounts() As Integer
        Public AuxIndex As Integer
        ''' <summary>
        ''' Holds the last value parsed by GetColumnResizeMode.
        ''' </summary>
        Public ColumnResizeMode As Integer

        ''' <summary>
        ''' Stores the pane index without repainting; UpdatePanelColors must run afterwards for the
        ''' highlight to follow.
        ''' </summary>
        Public Sub SetActiveIndex(ByVal index As Short)
            ActiveIndex = index
        End Sub

        ''' <summary>
        ''' Repaints both panes so that only the active one can carry HighlightColor: the inactive
        ''' pane is reset to the system control color, and the active one is highlighted only when
        ''' TwoMenu is checked. An ActiveIndex other than 0 or 1 matches no case and leaves the
        ''' colors as they are.
        ''' </summary>
        Public Sub UpdatePanelColors()
            'segnalo la tabella corrente cambiando il background del table panel
            Select Case ActiveIndex
                Case 0
                    DbControls(1).TLP.BackColor = System.Drawing.SystemColors.Control
                    DbControls(1).nomelab.BackColor = System.Drawing.SystemColors.Control
                    If XdbEditor.TwoMenu.Checked Then
                        DbControls(0).TLP.BackColor = HighlightColor
                        DbControls(0).nomelab.BackColor = HighlightColor
                    Else
                        DbControls(0).TLP.BackColor = System.Drawing.SystemColors.Control
                        DbControls(0).nomelab.BackColor = System.Drawing.SystemColors.Control
                    End If
                Case 1
                    DbControls(0).TLP.BackColor = System.Drawing.SystemColors.Control
                    DbControls(0).nomelab.BackColor = System.Drawing.SystemColors.Control
                    If XdbEditor.TwoMenu.Checked Then
                        DbControls(1).TLP.BackColor = HighlightColor
                        DbControls(1).nomelab.BackColor = HighlightColor
                    Else
                        DbControls(1).TLP.BackColor = System.Drawing.SystemColors.Control
                        DbControls(1).nomelab.BackColor = System.Drawing.SystemColors.Control
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Returns the name unchanged, so every lookup and comparison that passes through it,
        ''' including IsSameText and IsGreaterText, works on the exact grid text.
        ''' </summary>
        Public Function GetTableName(ByVal tableName As String) As String

            Return tableName

        End Function

        ''' <summary>
        ''' Lays out the panes inside PannelloContenitore: in one-pane mode SingleViewIndex fills it
        ''' and SplitViewIndex is hidden; otherwise each pane takes half the width.
        ''' </summary>
        Public Sub ResizeDbControls()

            Try
                With XdbEditor
                    ' Layout is skipped while the form is minimized, so the panes keep the sizes
                    ' they had before.
                    If .WindowState = FormWindowState.Minimized Then
                        Exit Sub
                    End If

                    If .OneMenu.Checked Then 'una sola
                        DbControls(SplitViewIndex).Visible = False
                        DbControls(SingleViewIndex).SetBounds(0, 0, XdbEditor.PannelloContenitore.Width, XdbEditor.PannelloContenitore.Height)
                        DbControls(SingleViewIndex).Visible = True
                    Else 'due DB
                        ' Width / 2 is a Double rounded when passed as an Integer bound; for a
                        ' width of 801 the value 400.5 rounds to 400, giving both panes width 400
                        ' with the right one starting at x 400.
                        DbControls(SingleViewIndex).SetBounds(0, 0, XdbEditor.PannelloContenitore.Width / 2, XdbEditor.PannelloContenitore.Height)
                        DbControls(SplitViewIndex).SetBounds(XdbEditor.PannelloContenitore.Width / 2, 0, XdbEditor.PannelloContenitore.Width / 2, XdbEditor.PannelloContenitore.Height)
                        DbControls(SingleViewIndex).Visible = True
                        DbControls(SplitViewIndex).Visible = True
                    End If
                End With
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Passes the same row for both panes, so CompareTables takes its row-level path whenever
        ''' both tables exist and at least one holds rows.
        ''' </summary>
        Public Sub CompareSelectedTable(ByVal rowIndex As Integer, ByVal forceCompare As Boolean, ByVal otherIndex As Integer)
            CompareTables(rowIndex, rowIndex, forceCompare)
        End Sub

        ''' <summary>
        ''' Compares the table at list row rowIndex. The work runs only when both row arguments
        ''' match or forceCompare is set; otherwise selectedRow stays 0 and only DetectChanges and
        ''' ShowDataGrids run, against the first list row. Grids are hidden while the DataTables are
        ''' cleaned and compared, and ShowDataGrids makes them visible again at the end.
        ''' </summary>
        Public Sub CompareTables(ByVal rowIndex As Integer, ByVal otherRowIndex As Integer, ByVal forceCompare As Boolean)
            Dim tableNames(1) As String, tableFound(1) As Boolean
            Dim dbIndex As Short
            Dim row, col As Integer
            Dim tableRowCount(1), tableColumnCount(1) As Integer
            HasDifferences = False
            Dim selectedRow As Integer
            If rowIndex = otherRowIndex OrElse forceCompare Then
                selectedRow = rowIndex
                For dbIndex = 0 To 1
                    If DbControls(dbIndex).Attivo Then
                        ' A pane counts as found only when it is active, a row is selected and its
                        ' dataset holds the table named in that list row; its grid then stays
                        ' hidden until ShowDataGrids runs.
                        If selectedRow > -1 AndAlso DbControls(dbIndex).ELVENODtbTableExists(GetTableName(DirectCast(DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows(selectedRow), GridRow).Cells("TableName").Value.ToString)) Then
                            DbControls(dbIndex).MyDataGrid.Visible = False
                            tableFound(dbIndex) = True
                        End If
                    End If
                Next

                If tableFound(0) Then
                    tableNames(0) = GetTableName(DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(selectedRow), GridRow).Cells("TableName").Value.ToString)
                    Dim n0 As DataTable = DbControls(0).MyDataSet.Tables(tableNames(0))
                    ' CleanUpDatatable runs on each table before its row and column counts are
                    ' read, so the counts describe the cleaned table that DiffTables will align.
                    LandaVik.DataSetUtilitiesModule.CleanUpDatatable(n0, False)
                    tableRowCount(0) = DbControls(0).MyDataSet.Tables(tableNames(0)).Rows.Count
                    tableColumnCount(0) = DbControls(0).MyDataSet.Tables(tableNames(0)).Columns.Count
                End If
                If tableFound(1) Then
                    tableNames(1) = GetTableName(DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(selectedRow), GridRow).Cells("TableName").Value.ToString)
                    Dim n1 As DataTable = DbControls(1).MyDataSet.Tables(tableNames(1))
                    LandaVik.DataSetUtilitiesModule.CleanUpDatatable(n1, False)
                    tableRowCount(1) = DbControls(1).MyDataSet.Tables(tableNames(1)).Rows.Count
                    tableColumnCount(1) = DbControls(1).MyDataSet.Tables(tableNames(1)).Columns.Count
                End If

                ' The row-level diff needs the table in both panes, equal row arguments and at
                ' least one non-empty table; an empty pair or a one-sided table falls to the else
                ' branch, which paints every cell as equal.
                If tableFound(0) And tableFound(1) And rowIndex = otherRowIndex And (tableRowCount(0) > 0 Or tableRowCount(1) > 0) Then 'confronto entrambe le colonne e abilito il comando di riallineamento delle due tabelle con inserzione di riga
                    ' Set before the outcome is known, so it records that a two-sided diff ran,
                    ' not that differences were found.
                    HasDifferences = True
                    ' DiffTables aligns the rows, fills both DiffBuffers and returns True when any
                    ' compared row differs or holds a filler; the difference-navigation arrows are
                    ' shown only then.
                    If DiffTables(selectedRow, DbControls(0).MyDataSet.Tables(GetTableName(tableNames(0))), DbControls(1).MyDataSet.Tables(GetTableName(tableNames(1)))) Then
                        XdbEditor.arrowsSeparator.Visible = True
                        XdbEditor.Up1button.Visible = True
                        XdbEditor.Down1button.Visible = True
                        XdbEditor.UpTopButton.Visible = True
                        XdbEditor.DownBottomButton.Visible = True
                    Else
                        XdbEditor.arrowsSeparator.Visible = False
                        XdbEditor.Up1button.Visible = False
                        XdbEditor.Down1button.Visible = False
                        XdbEditor.UpTopButton.Visible = False
                        XdbEditor.DownBottomButton.Visible = False
                    End If
                    ' Counts are read again because AlignRows may have inserted filler rows: table
                    ' 0 with keys A,C against table 1 with A,B,C becomes A,filler,C, so table 0
                    ' goes from 2 to 3 rows.
                    If tableFound(0) Then tableRowCount(0) = DbControls(0).MyDataSet.Tables(tableNames(0)).Rows.Count
                    If tableFound(1) Then tableRowCount(1) = DbControls(1).MyDataSet.Tables(tableNames(1)).Rows.Count

                    ' The bar spans the longer table because ApplyDiffColors walks up to that row
                    ' count.
                    XdbEditor.ProgressBarCompare.Maximum = CommonHelpers.Max(tableRowCount(0), tableRowCount(1))
                    XdbEditor.ProgressBarCompare.Value = 0
                    XdbEditor.ProgressBarCompare.Visible = True
                    XdbEditor.ProgressBarCompare.Refresh()
                    ' Paints from the buffers DiffTables just filled; the counts passed must be
                    ' the post-alignment ones or painting stops short of the inserted rows.
                    ApplyDiffColors(DbControls(0).MyDataSet.Tables(GetTableName(tableNames(0))), DbControls(1).MyDataSet.Tables(GetTableName(tableNames(1))), tableRowCount(0), tableRowCount(1), tableColumnCount(0), tableColumnCount(1))
                Else
                    XdbEditor.arrowsSeparator.Visible = False
                    XdbEditor.Up1button.Visible = False
                    XdbEditor.Down1button.Visible = False
                    XdbEditor.UpTopButton.Visible = False
                    XdbEditor.DownBottomButton.Visible = False

                    ' For a one-sided, empty or unforced comparison, each found table gets a fresh
                    ' DiffBuffer, which ReDim fills with zeros, and every cell is painted with
                    ' code 0, clearing colors left by an earlier comparison.
                    For dbIndex = 0 To 1
                        If tableFound(dbIndex) Then
                            If dbIndex = 0 Then
                                ReDim DbControls(0).DiffBuffer(tableRowCount(dbIndex) - 1, tableColumnCount(dbIndex) - 1)
                                For row = 0 To tableRowCount(dbIndex) - 1
                                    For col = 0 To tableColumnCount(dbIndex) - 1
                                        DbControls(dbIndex).SetEqualColor(row, col, DbControls(0).DiffBuffer(row, col))
                                    Next
                                Next
                            Else
                                ReDim DbControls(1).DiffBuffer(tableRowCount(dbIndex) - 1, tableColumnCount(dbIndex) - 1)
                                For row = 0 To tableRowCount(dbIndex) - 1
                                    For col = 0 To tableColumnCount(dbIndex) - 1
                                        DbControls(dbIndex).SetEqualColor(row, col, DbControls(1).DiffBuffer(row, col))
                                    Next
                                Next
                            End If
                        End If
                    Next
                End If

                ' FirstCompare is flagged for each pane whose table took part, whichever branch
                ' ran.
                XdbEditor.ProgressBarCompare.Visible = False
                For dbIndex = 0 To 1
                    If tableFound(dbIndex) Then DbControls(dbIndex).FirstCompare = True
                Next
            End If

            ' DetectChanges scans the buffers just filled to refresh the list row's status cells,
            ' then the hidden grids are shown again.
            DetectChanges(selectedRow)
            ShowDataGrids(selectedRow)
            ' The single-pane menu stays enabled unless both panes are active; SonoSolo is True
            ' only for an active pane whose partner is inactive.
            XdbEditor.OneMenu.Enabled = Not DbControls(0).Attivo Or Not DbControls(1).Attivo
            DbControls(0).SonoSolo = DbControls(0).Attivo And Not DbControls(1).Attivo
            DbControls(1).SonoSolo = DbControls(1).Attivo And Not DbControls(0).Attivo
        End Sub

        ''' <summary>
        ''' Colors both grids from their DiffBuffers in two passes: rows present in both tables,
        ''' then the extra rows of the longer one. Cells in columns named in the excluded list are
        ''' painted with code 4 instead of their buffer value.
        ''' </summary>
        Public Sub ApplyDiffColors(ByVal table0 As DataTable, ByVal table1 As DataTable, ByVal rowCount0 As Integer, ByVal rowCount1 As Integer, ByVal columnCount0 As Integer, ByVal columnCount1 As Integer)

            'colora le colonne da non confrontare con una tonalità di grigio
            Dim dontCompareColumnsList As New List(Of String)
            LoadExcludedColumns(dontCompareColumnsList)

            ' Both panes resize their color maps before any cell is painted.
            DbControls(0).RidimensionaMappaColoriTabellaCorrente()
            DbControls(1).RidimensionaMappaColoriTabellaCorrente()

            Dim row, col As Integer
            ' The progress bar is refreshed about ten times per table: 37 rows give a step of 4
            ' (3.7 rounded). A table of a few rows can round the step to 0, which would make the
            ' Mod below divide by zero, hence the fallback to 1.
            Dim ProgrStep As Integer = CommonHelpers.Max(rowCount0, rowCount1) / 10
            If ProgrStep = 0 Then ProgrStep = 1
            ' First pass covers only row indices present in both tables, so both row guards inside
            ' hold on every iteration.
            For row = 0 To CommonHelpers.Min(rowCount0, rowCount1) - 1
                If (row Mod ProgrStep = 0) Then
                    XdbEditor.ProgressBarCompare.Value = row
                    XdbEditor.ProgressBarCompare.Refresh()
                End If
                If row < rowCount0 Then
                    For col = 0 To columnCount0 - 1
                        If Not (dontCompareColumnsList.Contains(table0.Columns(col).ColumnName)) Then
                            DbControls(0).SetEqualColor(row, col, DbControls(0).DiffBuffer(row, col))
                        Else
                            DbControls(0).SetEqualColor(row, col, 4)
                        End If
                    Next
                End If
                If row < rowCount1 Then
                    For col = 0 To columnCount1 - 1
                        If Not (dontCompareColumnsList.Contains(table1.Columns(col).ColumnName)) Then
                            DbControls(1).SetEqualColor(row, col, DbControls(1).DiffBuffer(row, col))
                        Else
                            DbControls(1).SetEqualColor(row, col, 4)
                        End If
                    Next
                End If
            Next
            'in questo caso le due tabelle sono disallineate e le righe in più di una tabella non hanno corrispondenza nell'altra

            For row = CommonHelpers.Min(rowCount0, rowCount1) To CommonHelpers.Max(rowCount0, rowCount1) - 1
                ' Second pass covers rows only the longer table has, refreshing the bar on each
                ' row. Their cells are forced to -1 in the buffer, excluded columns aside, so they
                ' paint as unmatched whatever earlier code stored.
                XdbEditor.ProgressBarCompare.Value = row
                XdbEditor.ProgressBarCompare.Refresh()
                If row < rowCount0 Then
                    ' The column bound comes from the buffer's second dimension, which DiffTables
                    ' sized to the table's column count.
                    For col = 0 To UBound(DbControls(0).DiffBuffer, 2)
                        If Not (dontCompareColumnsList.Contains(table0.Columns(col).ColumnName)) Then
                            DbControls(0).DiffBuffer(row, col) = -1
                            DbControls(0).SetEqualColor(row, col, DbControls(0).DiffBuffer(row, col))
                        Else
                            DbControls(0).SetEqualColor(row, col, 4)
                        End If
                    Next
                End If
                If row < rowCount1 Then
                    For col = 0 To UBound(DbControls(1).DiffBuffer, 2)
                        If Not (dontCompareColumnsList.Contains(table1.Columns(col).ColumnName)) Then
                            DbControls(1).DiffBuffer(row, col) = -1
                            DbControls(1).SetEqualColor(row, col, DbControls(1).DiffBuffer(row, col))
                        Else
                            DbControls(1).SetEqualColor(row, col, 4)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recomputes the has-differences flag for one list row and hands it to UpdateTableListRow.
        ''' With both panes active the table counts as different when it is missing from either
        ''' dataset, row counts differ, HaveSameColumns fails, or any DiffBuffer cell in either pane
        ''' holds a code other than 0 or 4. With only one pane active the flag stays False.
        ''' </summary>
        Public Sub DetectChanges(ByVal rowIndex As Integer)
            Dim row, col As Integer
            Dim dataSets(1) As DataSet
            Dim RowDiff As Boolean = False
            Dim ClrDiff As Short

            If DbControls(0).Attivo = True And DbControls(1).Attivo = True Then
                dataSets(0) = New DataSet
                dataSets(1) = New DataSet

                Dim TableName As String

                dataSets(0) = DbControls(0).MyDataSet
                dataSets(1) = DbControls(1).MyDataSet

                TableName = GetTableName(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid.Rows(rowIndex), GridRow).Cells("TableName").Value)

                Dim ex0 As Boolean = (dataSets(0).Tables.Contains(TableName))
                Dim ex1 As Boolean = (dataSets(1).Tables.Contains(TableName))
                If ex0 And ex1 Then

                    ' Differing row counts settle the answer without reading the buffers.
                    If dataSets(0).Tables(TableName).Rows.Count <> dataSets(1).Tables(TableName).Rows.Count Then
                        RowDiff = True
                    Else
                        If HaveSameColumns(dataSets, TableName) = True Then
                            If dataSets(0).Tables(TableName).Rows.Count > 0 Then

                                ' Code 3 counts as a difference here, unlike in
                                ' ComputeDifferences; the buffers read are the ones left by the
                                ' last DiffTables or CompareTables run.
                                For row = 0 To UBound(DbControls(0).DiffBuffer, 1)
                                    For col = 0 To UBound(DbControls(0).DiffBuffer, 2)
                                        ClrDiff = DbControls(0).DiffBuffer(row, col)
                                        Select Case ClrDiff
                                            Case 0
                                            Case 4
                                            Case Else
                                                RowDiff = True

                                                ' Exit For leaves only the column loop; the row loop
                                                ' keeps going, which cannot change the outcome once
                                                ' RowDiff is True.
                                                Exit For
                                        End Select
                                    Next
                                Next

                                ' Pane 1's buffer is scanned only when pane 0's showed nothing.
                                If RowDiff = False Then
                                    For row = 0 To UBound(DbControls(1).DiffBuffer, 1)
                                        For col = 0 To UBound(DbControls(1).DiffBuffer, 2)
                                            ClrDiff = DbControls(1).DiffBuffer(row, col)
                                            Select Case ClrDiff
                                                Case 0

                                                Case 4

                                                Case Else
                                                    RowDiff = True
                                                    Exit For
                                            End Select
                                        Next
                                    Next
                                End If
                            End If
                        Else
                            RowDiff = True
                        End If

                    End If

                Else
                    RowDiff = True
                End If

            End If

            ' Runs even when one pane is inactive, so the list row still gets its Exists and
            ' RowCount cells.
            UpdateTableListRow(RowDiff, rowIndex)

        End Sub

        ''' <summary>
        ''' Aligns and cell-compares two DataTables, filling both panes' DiffBuffers, and returns
        ''' ComputeDifferences' verdict for list row tableIndex. Buffer codes: 0 equal, -1 different
        ''' or unmatched, 1 filler row, 2 column missing on the other side, 3 equal cell sharing a
        ''' row or column with a -1 cell. Without two active panes the buffers are untouched and the
        ''' counts passed on are 0.
        ''' </summary>
        Public Function DiffTables(ByVal tableIndex As Integer, ByVal table0 As DataTable, ByVal table1 As DataTable) As Boolean

            Dim row, col, col0, col1 As Integer
            Dim rowCount0, rowCount1 As Integer
            Dim columnCount0, columnCount1 As Integer
            Dim DiffValue As Short
            Dim columnMap0() As Integer
            Dim columnMap1() As Integer

            'carica la lista delle colonne escluse dal confronto
            Dim dontCompareColumnsList As New List(Of String)
            LoadExcludedColumns(dontCompareColumnsList)

            If DbControls(0).Attivo = True And DbControls(1).Attivo = True Then

                columnCount0 = table0.Columns.Count
                columnCount1 = table1.Columns.Count

                ' HasChanges is captured before alignment so AcceptChanges below runs only on
                ' datasets that had no pending edits; inserted filler rows then do not leave a
                ' clean dataset looking modified, while existing edits are not committed.
                Dim HaveChanges0 As Boolean = table0.DataSet.HasChanges
                Dim HaveChanges1 As Boolean = table1.DataSet.HasChanges

                Dim MinIndex0 As Integer = 0
                Dim MinIndex1 As Integer = 0

                Dim ColumnsCount0 As Integer
                Dim ColumnsCount1 As Integer
                ' The alignment key is, in each grid, the non-excluded column with the lowest
                ' DisplayIndex. The search starts from the last display position with a strict
                ' less-than, so when no qualifying column comes before it, or either grid has no
                ' columns, the key stays at column 0.
                If DbControls(0).MyDataGrid.Columns.Count > 0 And DbControls(1).MyDataGrid.Columns.Count > 0 Then

                    ColumnsCount0 = DbControls(0).MyDataGrid.Columns.Count - 1
                    ColumnsCount1 = DbControls(1).MyDataGrid.Columns.Count - 1

                    'cerco il primo indice della colonna non esclusa
                    For colIndex As Integer = 0 To DbControls(0).MyDataGrid.Columns.Count - 1
                        If Not (dontCompareColumnsList.Contains(DbControls(0).MyDataGrid.Columns(colIndex).Name)) Then
                            'questo è un indice valido, il primo per vedere se sono allineati
                            If DbControls(0).MyDataGrid.Columns(colIndex).DisplayIndex < ColumnsCount0 Then
                                ColumnsCount0 = DbControls(0).MyDataGrid.Columns(colIndex).DisplayIndex
                                MinIndex0 = colIndex
                            End If
                        End If
                    Next
                    For colIndex As Integer = 0 To DbControls(1).MyDataGrid.Columns.Count - 1
                        If Not (dontCompareColumnsList.Contains(DbControls(1).MyDataGrid.Columns(colIndex).Name)) Then
                            'questo è un indice valido, il primo per vedere se sono allineati
                            If DbControls(1).MyDataGrid.Columns(colIndex).DisplayIndex < ColumnsCount1 Then
                                ColumnsCount1 = DbControls(1).MyDataGrid.Columns(colIndex).DisplayIndex
                                MinIndex1 = colIndex
                            End If
                        End If
                    Next

                End If

                ' When the key columns differ by name, rows cannot be matched by key, so alignment
                ' is skipped and cells are compared row by row as they stand.
                If table0.Columns(MinIndex0).ColumnName <> table1.Columns(MinIndex1).ColumnName Then
                    'diversità di schema: ripristino tutti i vecchi valori
                    LandaVik.DataSetUtilitiesModule.CleanUpDatatable(table0, False)
                    LandaVik.DataSetUtilitiesModule.CleanUpDatatable(table1, False)
                Else
                    ' Alternates the direction of AlignRows until one iteration finds no change in
                    ' either direction. i records which direction goes first next time: after a
                    ' change in one direction, the other runs first. Each AlignRows call fixes at
                    ' most one mismatch and returns, so the loop repeats until both tables line up
                    ' key by key.
                    Dim AncoraDaVedere As Boolean = False
                    Dim i As Byte = 0
                    Do
                        If i = 0 Then
                            AncoraDaVedere = AlignRows(table0, table1, MinIndex0, MinIndex1)
                            If AncoraDaVedere = True Then
                                i = 1
                            Else
                                AncoraDaVedere = AlignRows(table1, table0, MinIndex1, MinIndex0)
                                i = 0
                            End If
                        Else
                            AncoraDaVedere = AlignRows(table1, table0, MinIndex1, MinIndex0)
                            If AncoraDaVedere = True Then
                                i = 0
                            Else
                                AncoraDaVedere = AlignRows(table0, table1, MinIndex0, MinIndex1)
                                i = 1
                            End If
                        End If
                    Loop While AncoraDaVedere
                End If

                If HaveChanges0 = False Then
                    Try
                        table0.DataSet.AcceptChanges() ' works on the dataset associated to the first datatable
                    Catch

                    End Try
                End If
                If HaveChanges1 = False Then
                    Try
                        table1.DataSet.AcceptChanges() ' works on the dataset associated to the second datatable
                    Catch

                    End Try
                End If

                ' Counts and buffers are taken after alignment so they include filler rows.
                rowCount0 = table0.Rows.Count
                rowCount1 = table1.Rows.Count
                ReDim DbControls(0).DiffBuffer(rowCount0 - 1, table0.Columns.Count - 1)
                ReDim DbControls(1).DiffBuffer(rowCount1 - 1, table1.Columns.Count - 1)

                ' columnMap0(c) is the index in table1 of the column named like table0's column c,
                ' or -1. Example: columns ID,Name,Age against ID,Age give columnMap0 = 0,-1,1 and
                ' columnMap1 = 0,2.
                ReDim columnMap0(columnCount0 - 1)
                For col0 = 0 To columnCount0 - 1
                    columnMap0(col0) = -1
                    For col1 = 0 To columnCount1 - 1
                        If table0.Columns(col0).ColumnName = table1.Columns(col1).ColumnName Then
                            columnMap0(col0) = col1
                            Exit For
                        End If
                    Next
                Next

                ReDim columnMap1(columnCount1 - 1)
                For col1 = 0 To columnCount1 - 1
                    columnMap1(col1) = -1
                    For col0 = 0 To columnCount0 - 1
                        If table0.Columns(col0).ColumnName = table1.Columns(col1).ColumnName Then
                            columnMap1(col1) = col0
                            Exit For
                        End If
                    Next
                Next

                'metto a "-1" tutte le comparazioni nel caso che aggiungo dei filler
                For row = 0 To rowCount0 - 1
                    ' Every cell starts at -1, so a cell skipped below (row past the other table's
                    ' end, or a comparison that threw) stays marked unmatched.
                    For col = 0 To columnCount0 - 1
                        DbControls(0).DiffBuffer(row, col) = -1
                    Next
                Next
                For row = 0 To rowCount1 - 1
                    For col = 0 To columnCount1 - 1
                        DbControls(1).DiffBuffer(row, col) = -1
                    Next
                Next

                'memorizzo tutte le diversità che ci sono tra i due dataset
                For row = 0 To rowCount0 - 1
                    ' A cell is compared only when neither row is a filler, the other table has
                    ' that row and the column exists there. Equal values store 0 and differing
                    ' values -1, because Not on the Boolean converts to Short as True = -1, False
                    ' = 0: Not("5" = "7") is True, stored as -1.
                    If Not CBool(table0.Rows(row).Item("_ELVENO_SF_FILLER_")) Then
                        For col = 0 To columnCount0 - 1
                            If rowCount1 > row AndAlso columnMap0(col) > -1 Then
                                Try
                                    If Not CBool(table1.Rows(row).Item("_ELVENO_SF_FILLER_")) Then

                                        'ESCLUSIONE DEI CAMPI NON DA COMPARARE
                                        If Not (dontCompareColumnsList.Contains(table0.Columns(col).ColumnName)) Then
                                            ' Matching runtime types compare through
                                            ' StringaNonNull; mixed types, such as DBNull against
                                            ' a string, go through ToStringOrEmpty, where DBNull
                                            ' becomes an empty string.
                                            If table0.Rows(row)(col).GetType.Equals(table1.Rows(row)(columnMap0(col)).GetType) Then
                                                DiffValue = Not (StringaNonNull(table0.Rows(row)(col)) = StringaNonNull(table1.Rows(row)(columnMap0(col))))
                                                DbControls(0).DiffBuffer(row, col) = DiffValue
                                            Else
                                                DiffValue = Not (ToStringOrEmpty(table0.Rows(row)(col)) = ToStringOrEmpty(table1.Rows(row)(columnMap0(col))))
                                                DbControls(0).DiffBuffer(row, col) = DiffValue
                                            End If
                                        Else
                                            DbControls(0).DiffBuffer(row, col) = 0
                                        End If

                                    Else
                                        ' A real row facing a filler row stores 0 here; the filler
                                        ' side is set to 1 in a later pass.
                                        DbControls(0).DiffBuffer(row, col) = 0
                                    End If
                                Catch
                                    SuperDebugPrint("errore")
                                End Try
                            End If
                        Next
                    End If
                Next
                ' Same comparison in the other direction, so each buffer holds codes indexed by
                ' its own table's columns.
                For row = 0 To rowCount1 - 1
                    If Not CBool(table1.Rows(row).Item("_ELVENO_SF_FILLER_")) Then
                        For col = 0 To columnCount1 - 1
                            If rowCount0 > row AndAlso columnMap1(col) > -1 Then
                                Try
                                    If Not CBool(table0.Rows(row).Item("_ELVENO_SF_FILLER_")) Then

                                        'ESCLUSIONE DEI CAMPI NON DA COMPARARE
                                        If Not (dontCompareColumnsList.Contains(table1.Columns(col).ColumnName)) Then
                                            If table1.Rows(row)(col).GetType.Equals(table0.Rows(row)(columnMap1(col)).GetType) Then
                                                DiffValue = Not (StringaNonNull(table1.Rows(row)(col)) = StringaNonNull(table0.Rows(row)(columnMap1(col))))
                                                DbControls(1).DiffBuffer(row, col) = DiffValue
                                            Else
                                                DiffValue = Not (ToStringOrEmpty(table1.Rows(row)(col)) = ToStringOrEmpty(table0.Rows(row)(columnMap1(col))))
                                                DbControls(1).DiffBuffer(row, col) = DiffValue
                                            End If
                                        Else
                                            DbControls(1).DiffBuffer(row, col) = 0
                                        End If

                                    Else
                                        DbControls(1).DiffBuffer(row, col) = 0
                                    End If
                                Catch
                                    SuperDebugPrint("errore")
                                End Try

                            End If
                        Next
                    End If
                Next

                'memorizzo tutte le diversità tra righe e colonne esistenti da una parte non presenti nell'altra 
                For row = 0 To rowCount0 - 1
                    ' Columns absent from the other table get 2 on rows the other table also has;
                    ' rows beyond it keep -1.
                    For col = 0 To columnCount0 - 1
                        If rowCount1 > row AndAlso columnMap0(col) < 0 Then
                            DbControls(0).DiffBuffer(row, col) = 2
                        End If
                    Next
                Next
                For row = 0 To rowCount1 - 1
                    For col = 0 To columnCount1 - 1
                        If rowCount0 > row AndAlso columnMap1(col) < 0 Then
                            DbControls(1).DiffBuffer(row, col) = 2
                        End If
                    Next
                Next

                'commuto i diffbuffer della gestione filler
                For row = 0 To rowCount0 - 1
                    ' Filler rows are overwritten with 1 last, so a filler row carries that code
                    ' whatever the earlier passes stored.
                    If CBool(table0.Rows(row).Item("_ELVENO_SF_FILLER_")) Then
                        For col = 0 To columnCount0 - 1
                            DbControls(0).DiffBuffer(row, col) = 1
                        Next
                    End If
                Next
                For row = 0 To rowCount1 - 1
                    If CBool(table1.Rows(row).Item("_ELVENO_SF_FILLER_")) Then
                        For col = 0 To columnCount1 - 1
                            DbControls(1).DiffBuffer(row, col) = 1
                        Next
                    End If
                Next

                ' Spreads each -1 to the equal cells in its row and column as 3 before the verdict
                ' is computed.
                PropagateDiffMarks(columnCount0, rowCount0, columnCount1, rowCount1)

            End If

            ' Runs even without two active panes; the zero counts then make it return False after
            ' resetting the list row's attributes to True, provided both attribute arrays reach
            ' tableIndex.
            Return ComputeDifferences(tableIndex, columnCount0, rowCount0, columnCount1, rowCount1, table0, table1)

        End Function

        ''' <summary>
        ''' Makes one alignment step: walks both tables in lockstep and, at the first pair of
        ''' non-filler rows whose key columns differ, inserts filler rows and returns True. When the
        ''' target runs out first, a filler is appended to the target for each remaining source row,
        ''' and that alone does not set the return value. An empty source returns False untouched.
        ''' </summary>
        Public Function AlignRows(ByVal sourceTable As DataTable, ByVal targetTable As DataTable, ByVal sourceKeyColumn As Integer, ByVal targetKeyColumn As Integer) As Boolean

            Dim changed As Boolean = False
            Dim sourceRowCount As Integer = sourceTable.Rows.Count
            Dim targetRowCount As Integer = targetTable.Rows.Count
            Dim sourceRow As Integer = 0
            Dim targetRow As Integer = 0
            Dim searchRow, insertRow As Integer
            Dim sourceKey, targetKey As String
            Dim fillerRow As DataRow

            If sourceRowCount > 0 Then
                Do
                    sourceKey = StringaNonNull(sourceTable.Rows(sourceRow)(sourceKeyColumn))
                    If targetRow < targetRowCount Then
                        targetKey = StringaNonNull(targetTable.Rows(targetRow)(targetKeyColumn))
                        ' verifico se non ci sono filler e la chiave delle righe è diversa
                        If Not CBool(sourceTable.Rows(sourceRow).Item("_ELVENO_SF_FILLER_")) And Not CBool(targetTable.Rows(targetRow).Item("_ELVENO_SF_FILLER_")) Then
                            If sourceKey <> targetKey Then 'situazione di non allineamento tra i due dataset
                                ' Looks for the source key further down the target. Found at
                                ' searchRow, searchRow - sourceRow fillers go into the source
                                ' starting at sourceRow (both indices are equal here), pushing the
                                ' source row down to meet its match. Example: source A,C against
                                ' target A,B,C: at row 1, C is found at target row 2 and one
                                ' filler is inserted, giving A,filler,C.
                                For searchRow = targetRow + 1 To targetRowCount - 1
                                    targetKey = StringaNonNull(targetTable.Rows(searchRow)(targetKeyColumn))
                                    If sourceKey = targetKey Then
                                        For insertRow = sourceRow To searchRow - 1 'push delle righe vuote per compattare il datatable
                                            fillerRow = sourceTable.NewRow()
                                            fillerRow.Item("_ELVENO_SF_FILLER_") = True
                                            sourceTable.Rows.InsertAt(fillerRow, insertRow)
                                            sourceRowCount = sourceRowCount + 1
                                        Next
                                        changed = True
                                        Exit Do
                                    End If
                                Next
                                ' The key does not occur further down: one filler goes into the
                                ' target at this row, so the source row faces an empty row on the
                                ' other side.
                                fillerRow = targetTable.NewRow()
                                fillerRow.Item("_ELVENO_SF_FILLER_") = True
                                targetTable.Rows.InsertAt(fillerRow, targetRow)
                                targetRowCount = targetRowCount + 1
                                changed = True
                                Exit Do 'di fatto distruggo tutto questo ordinamento e riparto
                            End If
                        End If
                    Else
                        ' Target exhausted: a filler is appended so each remaining source row has
                        ' a counterpart, and the walk continues with the next pair.
                        fillerRow = targetTable.NewRow()
                        fillerRow.Item("_ELVENO_SF_FILLER_") = True
                        targetTable.Rows.Add(fillerRow)
                        targetRowCount = targetRowCount + 1
                    End If

                    sourceRow = sourceRow + 1
                    targetRow = targetRow + 1
                Loop While sourceRow < sourceRowCount

            End If

            Return changed
        End Function

        ''' <summary>
        ''' For each cell holding -1, turns every 0 in the same column (all rows) and the same row
        ''' (all columns) of that pane's buffer into 3. Only 0 cells change, so 1, 2, 4 and other -1
        ''' cells keep their codes and a new 3 never spreads further. Example: a 2x2 buffer with
        ''' only (0,1) at -1 ends with (0,0)=3 and (1,1)=3, while (1,0) stays 0. The panes are
        ''' processed independently.
        ''' </summary>
        Public Sub PropagateDiffMarks(ByVal columnCount0 As Integer, ByVal rowCount0 As Integer, ByVal columnCount1 As Integer, ByVal rowCount1 As Integer)

            Dim otherRow As Integer
            Dim otherCol As Integer
            Dim row As Integer
            Dim col As Integer
            Dim cellValue As Short

            For row = 0 To rowCount0 - 1
                For col = 0 To columnCount0 - 1
                    cellValue = DbControls(0).DiffBuffer(row, col)
                    If cellValue = -1 Then
                        For otherRow = 0 To rowCount0 - 1
                            If DbControls(0).DiffBuffer(otherRow, col) = 0 Then
                                DbControls(0).DiffBuffer(otherRow, col) = 3 'cambio il buffer per riflettere colore diverso tra le due entità nell'altra tabella
                            End If
                        Next
                        For otherCol = 0 To columnCount0 - 1
                            If DbControls(0).DiffBuffer(row, otherCol) = 0 Then
                                DbControls(0).DiffBuffer(row, otherCol) = 3
                            End If
                        Next
                    End If
                Next
            Next
            For row = 0 To rowCount1 - 1
                For col = 0 To columnCount1 - 1
                    cellValue = DbControls(1).DiffBuffer(row, col)
                    If cellValue = -1 Then
                        For otherRow = 0 To rowCount1 - 1
                            If DbControls(1).DiffBuffer(otherRow, col) = 0 Then
                                DbControls(1).DiffBuffer(otherRow, col) = 3 'cambio il buffer per riflettere colore diverso tra le due entità nell'altra tabella
                            End If
                        Next
                        For otherCol = 0 To columnCount1 - 1
                            If DbControls(1).DiffBuffer(row, otherCol) = 0 Then
                                DbControls(1).DiffBuffer(row, otherCol) = 3
                            End If
                        Next
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Derives each pane's Schema and Content flags for list row tableIndex and its
        ''' DifferentRowsList from the finished buffers. Flags start True; code -1 or 1 in a
        ''' non-excluded column clears Content and marks the row different, code 2 clears Schema
        ''' only, and codes 0, 3 and 4 count as equal. Returns True when any row in either pane is
        ''' marked different, so a missing column on its own returns False.
        ''' </summary>
        Public Function ComputeDifferences(ByVal tableIndex As Integer, ByVal columnCount0 As Integer, ByVal rowCount0 As Integer, ByVal columnCount1 As Integer, ByVal rowCount1 As Integer, ByVal table0 As DataTable, ByVal table1 As DataTable) As Boolean

            Dim foundDifferences As Boolean = False

            Dim row, col As Integer
            Dim rowDifferent As Boolean
            Dim cellDiff As Short

            ' tableIndex must address a slot in both attribute arrays; otherwise nothing is
            ' recorded and False is returned.
            If DbControls(0).TabelAttributesArray.Length - 1 < tableIndex Then Return False
            If DbControls(1).TabelAttributesArray.Length - 1 < tableIndex Then Return False

            DbControls(0).TabelAttributesArray(tableIndex).Schema = True
            DbControls(0).TabelAttributesArray(tableIndex).Content = True
            DbControls(1).TabelAttributesArray(tableIndex).Schema = True
            DbControls(1).TabelAttributesArray(tableIndex).Content = True

            'carica la lista delle colonne escluse
            Dim dontCompareColumnsList As New List(Of String)
            LoadExcludedColumns(dontCompareColumnsList)

            ' The lists are rebuilt on each call, so they describe only the table compared last.
            DbControls(0).DifferentRowsList.Clear()

            For row = 0 To rowCount0 - 1
                rowDifferent = False 'SCORRO l'intera riga, e non esco prima non appena trovo la diversità, perchè colorerei
                'incompletamente il datagrid
                For col = 0 To columnCount0 - 1
                    If Not (dontCompareColumnsList.Contains(table0.Columns(col).ColumnName)) Then
                        cellDiff = DbControls(0).DiffBuffer(row, col)

                        With DbControls(0)
                            Select Case cellDiff
                                Case 3
                                Case 4
                                Case -1, 1
                                    .TabelAttributesArray(tableIndex).Content = False
                                    rowDifferent = True
                                Case 2
                                    ' colonna mancante nell'altra tabella: diversità di schema
                                    .TabelAttributesArray(tableIndex).Schema = False
                            End Select
                        End With
                    End If

                Next
                ' Checked once the whole row has been scanned, so each differing row is added
                ' once. Rows are added in ascending order, and UpdateNavigationButtons reads
                ' only the first and last entries.
                If rowDifferent Then
                    foundDifferences = True
                    DbControls(0).DifferentRowsList.Add(row)
                End If
            Next

            DbControls(1).DifferentRowsList.Clear()
            For row = 0 To rowCount1 - 1

                rowDifferent = False
                For col = 0 To columnCount1 - 1
                    If Not (dontCompareColumnsList.Contains(table1.Columns(col).ColumnName)) Then
                        With DbControls(1)
                            Select Case .DiffBuffer(row, col)
                                Case 3
                                Case 4
                                Case -1, 1
                                    .TabelAttributesArray(tableIndex).Content = False
                                    rowDifferent = True
                                Case 2
                                    .TabelAttributesArray(tableIndex).Schema = False
                            End Select
                        End With
                    End If
                Next
                If rowDifferent Then
                    foundDifferences = True
                    DbControls(1).DifferentRowsList.Add(row)
                End If
            Next
            Return foundDifferences

        End Function

        ''' <summary>
        ''' Sets the four difference-navigation buttons for one pane from its DifferentRowsList: all
        ''' are disabled first, then the up pair is enabled when a difference lies above currentRow
        ''' and the down pair when one lies below. Example: differences at rows 3 and 9 enable both
        ''' pairs on row 5, only the down pair on row 3 and only the up pair on row 9. A dbIndex
        ''' other than 0 uses pane 1.
        ''' </summary>
        Public Sub UpdateNavigationButtons(ByVal dbIndex As Integer, ByVal currentRow As Integer)

            If dbIndex = 0 Then
                XdbEditor.UpTopButton.Enabled = False
                XdbEditor.Up1button.Enabled = False
                XdbEditor.Down1button.Enabled = False
                XdbEditor.DownBottomButton.Enabled = False
                If DbControls(0).DifferentRowsList.Count = 0 Then
                    XdbEditor.UpTopButton.Enabled = False
                    XdbEditor.Up1button.Enabled = False
                    XdbEditor.Down1button.Enabled = False
                    XdbEditor.DownBottomButton.Enabled = False
                Else
                    If currentRow > DbControls(0).DifferentRowsList(0) Then
                        XdbEditor.UpTopButton.Enabled = True
                        XdbEditor.Up1button.Enabled = True
                    End If
                    If currentRow < DbControls(0).DifferentRowsList(DbControls(0).DifferentRowsList.Count - 1) Then
                        XdbEditor.Down1button.Enabled = True
                        XdbEditor.DownBottomButton.Enabled = True
                    End If
                End If
            Else
                XdbEditor.UpTopButton.Enabled = False
                XdbEditor.Up1button.Enabled = False
                XdbEditor.Down1button.Enabled = False
                XdbEditor.DownBottomButton.Enabled = False
                If DbControls(1).DifferentRowsList.Count = 0 Then
                    XdbEditor.UpTopButton.Enabled = False
                    XdbEditor.Up1button.Enabled = False
                    XdbEditor.Down1button.Enabled = False
                    XdbEditor.DownBottomButton.Enabled = False
                Else
                    If currentRow > DbControls(1).DifferentRowsList(0) Then
                        XdbEditor.UpTopButton.Enabled = True
                        XdbEditor.Up1button.Enabled = True
                    End If
                    If currentRow < DbControls(1).DifferentRowsList(DbControls(1).DifferentRowsList.Count - 1) Then
                        XdbEditor.Down1button.Enabled = True
                        XdbEditor.DownBottomButton.Enabled = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loads fileName into the first free pane: pane 0 when it is inactive, otherwise pane 1,
        ''' which also switches the view to two panes. Does nothing when both are active.
        ''' AperturaDatabase_in_corso stays True for the load; on failure
        ''' OperazioniDiAnnullamentoCaricamento runs instead of ActivateDatabase, and layout and
        ''' highlight are refreshed either way.
        ''' </summary>
        Public Sub OpenDatabase(ByVal fileName As String)

            Dim loaded As Boolean

            If Not (DbControls(0).Attivo And DbControls(1).Attivo) Then
                If Not DbControls(0).Attivo Then
                    ActiveIndex = 0
                Else
                    XdbEditor.TwoMenu.Checked = True
                    XdbEditor.OneMenu.Checked = False
                    ActiveIndex = 1
                End If
                DbControls(ActiveIndex).AperturaDatabase_in_corso = True
                loaded = DbControls(ActiveIndex).CaricaDatabase(fileName)
                If loaded Then
                    ActivateDatabase()
                Else
                    DbControls(ActiveIndex).OperazioniDiAnnullamentoCaricamento()
                End If
                DbControls(ActiveIndex).AperturaDatabase_in_corso = False
                ResizeDbControls()
                UpdatePanelColors()
            End If

        End Sub

        ''' <summary>
        ''' Reads the setting as text with default "0" and stores it in ColumnResizeMode; text that
        ''' does not parse leaves 0, since TryParse writes 0 on failure.
        ''' </summary>
        Public Function GetColumnResizeMode() As Integer

            Integer.TryParse(GeneralSettings.GetGeneralSetting("ColumnResizeMode", "0").settingValue, ColumnResizeMode)
            Return ColumnResizeMode

        End Function

        ''' <summary>
        ''' FontSize is stored in hundredths of a point: the default "825" gives 8.25, because /
        ''' keeps the fraction before the value becomes a Single.
        ''' </summary>
        Public Function GetGridFont() As Font
            Dim fontSize As Integer
            Integer.TryParse(GeneralSettings.GetGeneralSetting("FontSize", "825").settingValue, fontSize)
            Dim size As Single = fontSize / 100
            Return New Font(GeneralSettings.GetGeneralSetting("FontFamily", "Microsoft Sans Serif").settingValue, size)
        End Function

        ''' <summary>
        ''' Turns the pane at ActiveIndex on, rebuilds the table lists and then selects a table so a
        ''' comparison shows at once. When the other pane is active with a selected row above 0 that
        ''' this list also has, both panes load that row; otherwise this pane loads row 0.
        ''' CompareTables is forced, so it runs even when the two selected rows differ.
        ''' </summary>
        Public Sub ActivateDatabase()
            DbControls(ActiveIndex).Attivo = True
            DbControls(ActiveIndex).FirstCompare = False

            DbControls(ActiveIndex).AggiornaColumnResizeMode(GetColumnResizeMode)
            DbControls(ActiveIndex).AggiornaListaTabelle(GetGridFont)
            DbControls(ActiveIndex).AbilitaMenu()
            DbControls(ActiveIndex).AbilitaMenuTabella()

            ResizeDbControls()
            Dim selectedRow As Integer
            Dim otherIndex As Integer
            If ActiveIndex = 0 Then
                otherIndex = 1
            Else
                otherIndex = 0
            End If
            ' RefreshTables rebuilds both lists and their attribute arrays before any row is
            ' selected, so list rows line up across panes.
            RefreshTables()
            'mostro il controllo di selezione della lista delle tabelle
            DbControls(ActiveIndex).LIstaTabelle.Visible = True

            'simulo un click stile windows sulla tabella che è già selezionata, anche se questa è la prima
            'In modo che se ho due DB diversi comincio subito a vedere di che colore sono
            If DirectCast(DbControls(ActiveIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count > 0 Then
                selectedRow = 0
                If DbControls(otherIndex).Attivo Then
                    If DbControls(otherIndex).IndiceRigaSelezionataNellaGridDelleTabelle > 0 Then
                        If DirectCast(DbControls(ActiveIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count > DbControls(otherIndex).IndiceRigaSelezionataNellaGridDelleTabelle Then
                            DbControls(otherIndex).EseguiCaricamentoTabella_Programmatico(DbControls(otherIndex).IndiceRigaSelezionataNellaGridDelleTabelle, False, True)
                            selectedRow = DbControls(otherIndex).IndiceRigaSelezionataNellaGridDelleTabelle
                        End If
                    End If
                End If
                DbControls(ActiveIndex).EseguiCaricamentoTabella_Programmatico(selectedRow, False, True)
                DbControls(ActiveIndex).AbilitaMenuTabella()
                CompareTables(DbControls(ActiveIndex).IndiceRigaSelezionataNellaGridDelleTabelle, DbControls(otherIndex).IndiceRigaSelezionataNellaGridDelleTabelle, True)
                ' Cleared here as well as by OpenDatabase once loading returns.
                DbControls(ActiveIndex).AperturaDatabase_in_corso = False
            End If

            XdbEditor.OneMenu.Enabled = Not DbControls(0).Attivo Or Not DbControls(1).Attivo
            DbControls(0).SonoSolo = DbControls(0).Attivo And Not DbControls(1).Attivo
            DbControls(1).SonoSolo = DbControls(1).Attivo And Not DbControls(0).Attivo
            ' Settings stay editable only while no pane is active.
            XdbEditor.SettingsMenu.Enabled = Not DbControls(0).Attivo And Not DbControls(1).Attivo
        End Sub

        ''' <summary>
        ''' Rebuilds the table lists and their status columns. With one active pane, only that
        ''' pane's comparison columns are hidden and its list refreshed; with both active, both
        ''' lists are refreshed and the Exists, RowCount, Schema and Content columns are shown. Each
        ''' path collects names, inserts missing rows, sizes the attribute arrays and then compares
        ''' every table, in that order.
        ''' </summary>
        Public Sub RefreshTables()

            HasDifferences = False
            Dim tableNames() As String
            If Not (DbControls(0).Attivo And DbControls(1).Attivo) Then
                'se una delle due è vuota -----------------------------------------------------
                If DbControls(0).Attivo Then
                    'disabilito le colonne di confronto
                    DbControls(0).LIstaTabelle.PrimaryGrid.Columns("Exists").Visible = False
                    DbControls(0).LIstaTabelle.PrimaryGrid.Columns("RowCount").Visible = False
                    DbControls(0).LIstaTabelle.PrimaryGrid.Columns("Schema").Visible = False
                    DbControls(0).LIstaTabelle.PrimaryGrid.Columns("Content").Visible = False
                    DbControls(0).AggiornaColumnResizeMode(GetColumnResizeMode)
                    DbControls(0).AggiornaListaTabelle(GetGridFont)
                    ReDim tableNames(0)
                    CollectTableNames(tableNames)
                    AddMissingTableRows(tableNames)
                    ' CollectTableNames returns a 1-based array, so Length - 1 is the highest name
                    ' index; ReDim to that bound gives slots 0 to n, covering list rows 0 to n-1.
                    ReDim DbControls(0).TabelAttributesArray(tableNames.Length - 1)
                    CompareAllTables(tableNames)
                End If
                If DbControls(1).Attivo Then
                    'disabilito le colonne di confronto
                    DbControls(1).LIstaTabelle.PrimaryGrid.Columns("Exists").Visible = False
                    DbControls(1).LIstaTabelle.PrimaryGrid.Columns("RowCount").Visible = False
                    DbControls(1).LIstaTabelle.PrimaryGrid.Columns("Schema").Visible = False
                    DbControls(1).LIstaTabelle.PrimaryGrid.Columns("Content").Visible = False
                    DbControls(1).AggiornaColumnResizeMode(GetColumnResizeMode)
                    DbControls(1).AggiornaListaTabelle(GetGridFont)
                    ReDim tableNames(0)
                    CollectTableNames(tableNames)
                    AddMissingTableRows(tableNames)
                    ReDim DbControls(1).TabelAttributesArray(tableNames.Length - 1)
                    CompareAllTables(tableNames)
                End If
            Else
                'se entrambe le barre non sono vuote
                DbControls(0).AggiornaColumnResizeMode(GetColumnResizeMode)
                DbControls(1).AggiornaColumnResizeMode(GetColumnResizeMode)
                DbControls(0).AggiornaListaTabelle(GetGridFont)
                DbControls(1).AggiornaListaTabelle(GetGridFont)
                ReDim tableNames(0)
                CollectTableNames(tableNames)
                AddMissingTableRows(tableNames)
                ReDim DbControls(0).TabelAttributesArray(tableNames.Length - 1)
                ReDim DbControls(1).TabelAttributesArray(tableNames.Length - 1)
                CompareAllTables(tableNames)
                'abilito le colonne di confronto
                DbControls(0).LIstaTabelle.PrimaryGrid.Columns("Exists").Visible = True
                DbControls(0).LIstaTabelle.PrimaryGrid.Columns("RowCount").Visible = True
                DbControls(0).LIstaTabelle.PrimaryGrid.Columns("Schema").Visible = True
                DbControls(0).LIstaTabelle.PrimaryGrid.Columns("Content").Visible = True
                'abilito le colonne di confronto
                DbControls(1).LIstaTabelle.PrimaryGrid.Columns("Exists").Visible = True
                DbControls(1).LIstaTabelle.PrimaryGrid.Columns("RowCount").Visible = True
                DbControls(1).LIstaTabelle.PrimaryGrid.Columns("Schema").Visible = True
                DbControls(1).LIstaTabelle.PrimaryGrid.Columns("Content").Visible = True

            End If
            XdbEditor.SettingsMenu.Enabled = Not DbControls(0).Attivo And Not DbControls(1).Attivo
        End Sub

        ''' <summary>
        ''' Builds the duplicate-free union of table names from the active panes into tableNames,
        ''' 1-based with slot 0 unused. Names are pushed into ProSort and read back in its item
        ''' order, then a name is kept only when it differs from the one before it, so duplicates
        ''' are removed only when adjacent. Example: pane 0 with B,A and pane 1 with A,C; if ProSort
        ''' returns A,A,B,C, the result is A,B,C.
        ''' </summary>
        Public Sub CollectTableNames(ByRef tableNames() As String)
            Dim index, position As Integer
            Dim allNames() As String
            Dim totalCount As Integer
            If DbControls(0).Attivo Then totalCount = DbControls(0).MyDataSet.Tables.Count
            If DbControls(1).Attivo AndAlso DbControls(1).MyDataSet IsNot Nothing Then totalCount += DbControls(1).MyDataSet.Tables.Count

            If totalCount <> 0 Then
                ' Both arrays get totalCount + 1 slots because index 0 is never used; with no
                ' tables at all, tableNames is left as passed in.
                ReDim allNames(totalCount)
                ReDim tableNames(totalCount)
                position = 0
                Dim tableCount0 As Integer
                If DbControls(0).Attivo Then
                    tableCount0 = DbControls(0).MyDataSet.Tables.Count
                    For index = 1 To tableCount0
                        position += 1
                        allNames(position) = DbControls(0).MyDataSet.Tables(index - 1).TableName
                    Next
                End If
                Dim DbCnt As Integer
                If DbControls(1).Attivo Then
                    DbCnt = DbControls(1).MyDataSet.Tables.Count
                    For index = 1 To DbCnt
                        position += 1
                        allNames(position) = DbControls(1).MyDataSet.Tables(index - 1).TableName
                    Next
                End If
                XdbEditor.ProSort.Items.Clear()
                For index = 1 To UBound(allNames)
                    XdbEditor.ProSort.Items.Add(allNames(index))
                Next
                For index = 1 To UBound(allNames)
                    allNames(index) = XdbEditor.ProSort.Items(index - 1)
                Next
                index = 1
                position = 1
                tableNames(position) = allNames(index)
                For index = 2 To UBound(allNames)
                    If Not IsSameText(allNames(index), allNames(index - 1)) Then
                        position = position + 1
                        tableNames(position) = allNames(index)
                    End If
                Next
                ' Trims the array to the kept names, so position is also the highest valid index.
                ReDim Preserve tableNames(position)
            End If
        End Sub

        ''' <summary>
        ''' Adds to each pane's table list a row for every collected name it lacks, so both lists
        ''' end up with the same set of names. Matching is case-insensitive through UCase. A new row
        ''' is requested through NewRow at the index just past the first existing row whose name
        ''' sorts after it, or past the end when none does. Only the first kind of insert sets
        ''' rowAdded, which triggers RiordinaListaTabelle on the active panes.
        ''' </summary>
        Public Sub AddMissingTableRows(ByVal tableNames() As String)
            Dim index As Integer
            Dim tableName As String
            Dim found As Boolean
            Dim dbIndex As Integer
            Dim gridRowIndex As Integer
            Dim inserted As Boolean
            Dim rowAdded As Boolean = False
            For dbIndex = 0 To 1
                ' Starts at 1 to match the 1-based array from CollectTableNames.
                For index = 1 To UBound(tableNames)
                    tableName = tableNames(index)
                    found = False
                    For gridRowIndex = 0 To DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count - 1
                        If IsSameText(UCase(tableName), UCase(CStr(DirectCast(DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows(gridRowIndex), GridRow).Cells("TableName").Value))) Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        inserted = False

                        For gridRowIndex = 0 To DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count - 1
                            If IsGreaterText(UCase(CStr(DirectCast(DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows(gridRowIndex), GridRow).Cells("TableName").Value)), UCase(tableName)) Then
                                Dim objRow3 As GridRow
                                ' Add a new row to the grid.
                                objRow3 = DbControls(dbIndex).LIstaTabelle.PrimaryGrid.NewRow(gridRowIndex + 1)
                                objRow3.CellStyles.Default.Font = GetGridFont()
                                objRow3.Cells("TableName").Value = tableName
                                inserted = True
                                rowAdded = True
                                Exit For
                            End If
                        Next
                        ' A loop that ran to completion leaves gridRowIndex equal to the row
                        ' count, so this row is requested past the current end.
                        If Not inserted Then
                            Dim objRow4 As GridRow
                            ' Add a new row to the grid.
                            objRow4 = DbControls(dbIndex).LIstaTabelle.PrimaryGrid.NewRow(gridRowIndex + 1)
                            objRow4.CellStyles.Default.Font = GetGridFont()
                            objRow4.Cells("TableName").Value = tableName
                        End If
                    End If
                Next
            Next
            If rowAdded Then
                If Not DbControls(0) Is Nothing Then
                    If DbControls(0).Attivo Then DbControls(0).RiordinaListaTabelle(GetGridFont)
                End If
                If Not DbControls(1) Is Nothing Then
                    If DbControls(1).Attivo Then DbControls(1).RiordinaListaTabelle(GetGridFont)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Plain equality after GetTableName, which leaves names as they are; callers uppercase
        ''' first when case must not matter.
        ''' </summary>
        Public Function IsSameText(ByVal first As String, ByVal second As String) As Boolean

            first = GetTableName(first)
            second = GetTableName(second)
            IsSameText = (first = second)

        End Function

        ''' <summary>
        ''' Ordering test that AddMissingTableRows uses to find where a missing name belongs.
        ''' </summary>
        Public Function IsGreaterText(ByVal first As String, ByVal second As String) As Boolean

            first = GetTableName(first)
            second = GetTableName(second)
            IsGreaterText = (first > second)

        End Function

        ''' <summary>
        ''' Walks pane 0's table list and refreshes each row's status. Tables present in a dataset
        ''' are cleaned first. When both datasets hold the table, Schema comes from HaveSameColumns
        ''' and Content from equal row counts, and only a pair matching on both gets a full
        ''' DiffTables pass. The list row index is also the attribute index for both panes, so both
        ''' lists must hold the same names in the same order.
        ''' </summary>
        Public Sub CompareAllTables(ByVal tableNames() As String)
            Dim dataSets(1) As DataSet
            Dim rowIndex As Integer
            Dim tableName As String
            Dim isDifferent As Boolean

            For rowIndex = 0 To DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count - 1
                tableName = GetTableName(DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("TableName").Value)
                If DbControls(0).ELVENODtbTableExists(tableName) Then
                    dataSets(0) = New DataSet
                    dataSets(0) = DbControls(0).MyDataSet

                    Dim n0 As DataTable = dataSets(0).Tables(tableName)
                    LandaVik.DataSetUtilitiesModule.CleanUpDatatable(n0, False)
                End If
                If DbControls(1).ELVENODtbTableExists(tableName) Then
                    dataSets(1) = New DataSet
                    dataSets(1) = DbControls(1).MyDataSet

                    Dim n1 As DataTable = dataSets(1).Tables(tableName)
                    LandaVik.DataSetUtilitiesModule.CleanUpDatatable(n1, False)

                End If
                If DbControls(0).ELVENODtbTableExists(tableName) And DbControls(1).ELVENODtbTableExists(tableName) Then
                    dataSets(0) = New DataSet
                    dataSets(1) = New DataSet
                    dataSets(0) = DbControls(0).MyDataSet
                    dataSets(1) = DbControls(1).MyDataSet

                    isDifferent = False

                    Dim SameRowsCount As Boolean = (dataSets(0).Tables(tableName).Rows.Count = dataSets(1).Tables(tableName).Rows.Count)
                    Dim SameSchema As Boolean = HaveSameColumns(dataSets, tableName)

                    ' Both panes receive the same flags because they share the list row's
                    ' attribute slot.
                    DbControls(0).TabelAttributesArray(rowIndex).Schema = SameSchema
                    DbControls(1).TabelAttributesArray(rowIndex).Schema = SameSchema
                    DbControls(0).TabelAttributesArray(rowIndex).Content = SameRowsCount
                    DbControls(1).TabelAttributesArray(rowIndex).Content = SameRowsCount

                    ' A mismatch in row counts or columns marks the table different without a
                    ' cell-level diff.
                    If Not SameRowsCount Or Not HaveSameColumns(dataSets, tableName) Then
                        isDifferent = True
                    Else
                        ' Buffers are sized for this table before DiffTables, which sizes them
                        ' again after alignment.
                        ReDim DbControls(0).DiffBuffer(dataSets(0).Tables(tableName).Rows.Count - 1, dataSets(0).Tables(tableName).Columns.Count - 1)
                        ReDim DbControls(1).DiffBuffer(dataSets(1).Tables(tableName).Rows.Count - 1, dataSets(1).Tables(tableName).Columns.Count - 1)
                        isDifferent = DiffTables(rowIndex, dataSets(0).Tables(tableName), dataSets(1).Tables(tableName))
                    End If
                End If
                UpdateTableListRow(isDifferent, rowIndex)
            Next

        End Sub

        ''' <summary>
        ''' Writes the Exists, RowCount, Schema and Content cells of one list row in both panes. A
        ''' table absent from a pane shows Exists False, an empty RowCount and both status flags
        ''' True. Only when both panes hold the table and isDifferent is set do Schema and Content
        ''' take the values in TabelAttributesArray; in the other cases they are True. A negative
        ''' rowIndex does nothing.
        ''' </summary>
        Public Sub UpdateTableListRow(ByVal isDifferent As Boolean, ByVal rowIndex As Integer)
            ' Copio negli attributi della griglia lista tabelle lo stato delle tabelle presenti nei dataset db0 e/o db1
            If rowIndex < 0 Then Exit Sub
            Dim exists0 As Boolean = False
            Dim exists1 As Boolean = False
            Dim tableNames(1) As String
            'trovo il nome della tabella che sta elencato nella griglia lista tabelle
            If DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count > rowIndex Then
                tableNames(0) = GetTableName(DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("TableName").Value.ToString)
                'verifico che ci sia anche nel dataset, non indispensabile, perchè se è in elenco deve esserci
                If DbControls(0).Attivo Then exists0 = DbControls(0).MyDataSet.Tables.Contains(tableNames(0))
            End If
            If DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count > rowIndex Then
                tableNames(1) = GetTableName(DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("TableName").Value.ToString)
                'verifico che ci sia anche nel dataset, non indispensabile, perchè se è in elenco deve esserci
                If DbControls(1).Attivo Then exists1 = DbControls(1).MyDataSet.Tables.Contains(tableNames(1))
            End If
            Dim tableRowCount(1) As Integer
            'recupero/imposto dati per almeno un elemento presente
            If exists0 Then
                If rowIndex < DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count Then
                    tableRowCount(0) = DbControls(0).MyDataSet.Tables(tableNames(0)).Rows.Count
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = True
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = tableRowCount(0)
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = True
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = True
                End If
            Else
                If rowIndex < DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count Then
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = False
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = ""
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = True
                    DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = True
                End If
            End If
            If exists1 Then
                If rowIndex < DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count Then
                    tableRowCount(1) = DbControls(1).MyDataSet.Tables(tableNames(1)).Rows.Count
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = True
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = tableRowCount(1)
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = True
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = True
                End If
            Else
                If rowIndex < DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count Then
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = False
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = ""
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = True
                    DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = True
                End If
            End If

            'analizzo i dati della tabella corrente e imposto true o false dentro i due stati della tabella
            If exists0 Then
                ' This second pass overrides the first only when both panes hold the table.
                If exists1 Then
                    If isDifferent Then
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = True
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = tableRowCount(0)
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = DbControls(0).TabelAttributesArray(rowIndex).Schema
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = DbControls(0).TabelAttributesArray(rowIndex).Content

                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = True
                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = tableRowCount(1)
                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = DbControls(1).TabelAttributesArray(rowIndex).Schema
                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = DbControls(1).TabelAttributesArray(rowIndex).Content
                    Else
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = exists0
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = tableRowCount(0)
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = True
                        DirectCast(DirectCast(DbControls(0).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = True

                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Exists").Value = exists1
                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("RowCount").Value = tableRowCount(1)
                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Schema").Value = True
                        DirectCast(DirectCast(DbControls(1).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("Content").Value = True
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' True when both tables have the same number of columns and every column of table 0 is
        ''' found in table 1 with the same name and data type. Two tables with no columns at all give False, because found starts
        ''' False.
        ''' </summary>
        Public Function HaveSameColumns(ByVal dataSets() As DataSet, ByVal tableName As String) As Boolean
            Dim found As Boolean
            If dataSets(0).Tables(tableName).Columns.Count <> dataSets(1).Tables(tableName).Columns.Count Then
                HaveSameColumns = False
            Else
                For Each column0 As DataColumn In dataSets(0).Tables(tableName).Columns
                    found = False
                    For Each column1 As DataColumn In dataSets(1).Tables(tableName).Columns
                        ' A column with the same name but a different DataType, such as Int32
                        ' against String, does not count as a match.
                        If column1.ColumnName = column0.ColumnName AndAlso column1.DataType.Equals(column0.DataType) Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then Exit For
                Next
                HaveSameColumns = found
            End If

        End Function

        ''' <summary>
        ''' Makes each active pane's grid visible again when the list row is in range and its
        ''' dataset holds that table; a grid hidden by CompareTables otherwise stays hidden.
        ''' </summary>
        Public Sub ShowDataGrids(ByVal rowIndex As Integer)

            For dbIndex As Integer = 0 To 1
                If DbControls(dbIndex).Attivo Then
                    If rowIndex > -1 And DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows.Count > rowIndex Then
                        If DbControls(dbIndex).ELVENODtbTableExists(GetTableName(DirectCast(DirectCast(DbControls(dbIndex).LIstaTabelle.PrimaryGrid, GridContainer).Rows(rowIndex), GridRow).Cells("TableName").Value.ToString)) Then
                            DbControls(dbIndex).MyDataGrid.Visible = True
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Fills the list of column names that every comparison treats as excluded, from the
        ''' string-array registry value ExcludedFromComparison. The per-user key is tried first; the
        ''' machine-wide key is read only if that read throws, not when it returns nothing. A failed
        ''' or empty read leaves an empty list, so every column is compared.
        ''' </summary>
        Public Sub LoadExcludedColumns(ByRef dontCompareColumnsList As List(Of String))

            'carica la lista delle colonne escluse dal confronto
            dontCompareColumnsList = New List(Of String)
            Try
                Dim dont() As String = CType(LandaVik.RegistryUtilityModule.GetValue("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\BelnoNor", "ExcludedFromComparison", Microsoft.Win32.RegistryValueOptions.None), String())
                If Not dont Is Nothing Then
                    dontCompareColumnsList = New List(Of String)(dont)
                End If
            Catch ex As Exception
                Try
                    Dim dont() As String = CType(LandaVik.RegistryUtilityModule.GetValue("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\BelnoNor", "ExcludedFromComparison", Microsoft.Win32.RegistryValueOptions.None), String())
                    If Not dont Is Nothing Then
                        dontCompareColumnsList = New List(Of String)(dont)
                    End If
                Catch
                End Try
            End Try

        End Sub

        ''' <summary>
        ''' DBNull becomes an empty string and any other value converts implicitly to String, so in
        ''' DiffTables a DBNull and a real empty string compare as equal.
        ''' </summary>
        Public Function ToStringOrEmpty(ByVal value As Object) As String
            If IsDBNull(value) Then
                ToStringOrEmpty = ""
            Else
                ToStringOrEmpty = value
            End If
        End Function

    End Module
End Namespace
