' Sets or clears the checkbox column named by ActiveName across the rows of whichever grid
' ActiveGrid holds, which may be a WinForms DataGridView or a SuperGridControl, with a
' near-identical routine for each grid type. Each routine follows the same sequence: clear IsBusy,
' disable the grid, save its state and hide it, change the cells, call UpdateChangeFlagAndRefresh
' if anything changed, then show the grid, restore its state and re-enable it. When something
' changed, the routine also moves the current cell away and back, then sets IsBusy again. A
' separate handler builds a grid context menu from the active cell.
Imports DevComponents.DotNetBar.SuperGrid

Namespace DeviceCalibration
Partial Module CalibrationImporter

#Region "GridSelect"
    ''' <summary>
    ''' Value = True limits the change to rows whose ActiveName cell is selected. Value = False
    ''' checks every unchecked row. Rows that are already checked are skipped, so changed is True
    ''' only when at least one box actually flips.
    ''' </summary>
    Public Sub CheckDataGridRows(ByVal Value As Boolean)

        ' IsBusy stays False through the whole pass and is set back to True only when a change was
        ' made.
        IsBusy = False
        Dim changed As Boolean = False
        Dim k As DataGridView = DirectCast(ActiveGrid, DataGridView)
        k.Enabled = False
        ' The push here pairs with ApplyAndPopGridState below. The state is saved before the grid
        ' is hidden and reapplied only after it is visible again, so each call must keep that
        ' pairing.
        PushGridState(k)
        k.Visible = False

        For Each row As DataGridViewRow In k.Rows
            If Not CBool(DirectCast(row.Cells(ActiveName), DataGridViewCheckBoxCell).Value) Then
                ' VB's Or evaluates both sides. The selection test runs even when Value is False,
                ' but it cannot change the result.
                If Not Value Or k.SelectedCells.Contains(row.Cells(ActiveName)) Then
                    DirectCast(row.Cells(ActiveName), DataGridViewCheckBoxCell).Value = True
                    changed = True
                End If
            End If
        Next
        ' The refresh runs while the grid is still hidden and disabled, so the user sees only the
        ' final state.
        If changed Then UpdateChangeFlagAndRefresh()
        k.Visible = True
        ApplyAndPopGridState(k)
        k.Enabled = True
        If changed Then
            Dim r As Integer
            Dim c As Integer
            If k.CurrentCell IsNot Nothing Then
                r = k.CurrentCell.RowIndex
                c = k.CurrentCell.ColumnIndex
                ' Moving to a neighbouring row and then back makes the grid leave and re-enter the
                ' row. Example: with 5 rows and the current row r = 4, r + 1 = 5 is not less than
                ' 5, so the cell goes to row 3 and then back to row 4. With a single row, neither
                ' branch runs and the cell is simply reassigned.
                If r + 1 < k.Rows.Count Then
                    k.CurrentCell = k.Rows(r + 1).Cells(c)
                ElseIf r > 0 Then
                    k.CurrentCell = k.Rows(r - 1).Cells(c)
                End If
                k.CurrentCell = k.Rows(r).Cells(c)
            End If
            IsBusy = True
        End If
    End Sub

    ''' <summary>
    ''' This is the SuperGridControl counterpart of CheckDataGridRows. It uses the same Value
    ''' meaning and the same order of state save, hide, change, refresh, show and restore.
    ''' </summary>
    Public Sub CheckSuperGridRows(ByVal Value As Boolean)

        IsBusy = False
        Dim changed As Boolean = False
        Dim k As SuperGridControl = DirectCast(ActiveGrid, SuperGridControl)
        k.Enabled = False
        PushSuperGridState(k)
        k.Visible = False

        For Each row As GridRow In k.PrimaryGrid.Rows
            If Not CBool(row.Cells(ActiveName).Value) Then
                ' Selection is tested by row and column index through IsCellSelected rather than
                ' by cell identity.
                If Not Value Or IsCellSelected(k, row.Cells(ActiveName)) Then
                    row.Cells(ActiveName).Value = True
                    changed = True
                End If
            End If
        Next
        If changed Then UpdateChangeFlagAndRefresh()
        k.Visible = True
        ' RestoreSuperGridState pairs with the PushSuperGridState call made before the grid was
        ' hidden.
        RestoreSuperGridState(k)
        k.Enabled = True
        If changed Then
            If k.PrimaryGrid.ActiveCell IsNot Nothing Then
                Dim r As Integer = k.PrimaryGrid.ActiveCell.RowIndex
                Dim c As Integer = k.PrimaryGrid.ActiveCell.ColumnIndex
                ' SetActiveCell moves to a neighbouring row and then back to row r, just as the
                ' DataGridView version does with CurrentCell.
                If r + 1 < k.PrimaryGrid.Rows.Count Then
                    k.PrimaryGrid.SetActiveCell(
                        DirectCast(k.PrimaryGrid.Rows(r + 1), GridRow).Cells(c))
                ElseIf r > 0 Then
                    k.PrimaryGrid.SetActiveCell(
                        DirectCast(k.PrimaryGrid.Rows(r - 1), GridRow).Cells(c))
                End If
                k.PrimaryGrid.SetActiveCell(
                    DirectCast(k.PrimaryGrid.Rows(r), GridRow).Cells(c))
            End If
            IsBusy = True
        End If
    End Sub

    ''' <summary>
    ''' Scans the grid's selected cells in order and stops at the first one whose row and column
    ''' indices both match cell. An empty selection returns False.
    ''' </summary>
    Private Function IsCellSelected(ByVal byGrid As SuperGridControl, ByVal cell As GridCell) As Boolean
        Dim result As Boolean = False

        Dim c As GridCell
        For Each c In byGrid.PrimaryGrid.SelectedCells
            If c.RowIndex = cell.RowIndex And c.ColumnIndex = cell.ColumnIndex Then
                result = True
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Routes the click to UncheckRows with True, so only selected rows are cleared.
    ''' </summary>
    Public Sub OnUncheckSelectedClick(ByVal sender As Object, ByVal e As EventArgs)
        UncheckRows(True)
    End Sub

    ''' <summary>
    ''' Routes the click to UncheckRows with False, so every checked row is cleared.
    ''' </summary>
    Public Sub OnUncheckAllClick(ByVal sender As Object, ByVal e As EventArgs)
        UncheckRows(False)
    End Sub

    ''' <summary>
    ''' Chooses the routine by the runtime type of ActiveGrid. Any other type does nothing.
    ''' </summary>
    Public Sub UncheckRows(ByVal value As Boolean)
        If TypeOf ActiveGrid Is DataGridView Then
            UncheckDataGridRows(value)
        ElseIf TypeOf ActiveGrid Is SuperGridControl Then
            UncheckSuperGridRows(value)
        End If
    End Sub

    ''' <summary>
    ''' This mirrors CheckDataGridRows but clears checked boxes instead. X records whether any box
    ''' was cleared and controls the refresh and the current-cell nudge.
    ''' </summary>
    Public Sub UncheckDataGridRows(ByVal Value As Boolean)
        Dim X As Boolean = False
        IsBusy = False
        Dim k As DataGridView = DirectCast(ActiveGrid, DataGridView)
        k.Enabled = False
        PushGridState(k)
        k.Visible = False

        For Each row As DataGridViewRow In k.Rows
            If CBool(DirectCast(row.Cells(ActiveName), DataGridViewCheckBoxCell).Value) Then
                ' Value = True restricts the change to selected ActiveName cells. Value = False
                ' clears every checked row.
                If Not Value Or k.SelectedCells.Contains(row.Cells(ActiveName)) Then
                    DirectCast(row.Cells(ActiveName), DataGridViewCheckBoxCell).Value = False
                    X = True
                End If
            End If
        Next
        If X Then UpdateChangeFlagAndRefresh()
        k.Visible = True
        ApplyAndPopGridState(k)
        k.Enabled = True
        If X Then
            Dim r As Integer
            Dim c As Integer
            If k.CurrentCell IsNot Nothing Then
                r = k.CurrentCell.RowIndex
                c = k.CurrentCell.ColumnIndex
                If r + 1 < k.Rows.Count Then
                    k.CurrentCell = k.Rows(r + 1).Cells(c)
                ElseIf r > 0 Then
                    k.CurrentCell = k.Rows(r - 1).Cells(c)
                End If
                k.CurrentCell = k.Rows(r).Cells(c)
            End If
            IsBusy = True
        End If
    End Sub

    ''' <summary>
    ''' This is the SuperGridControl form of UncheckDataGridRows, with the same selection rule, the
    ''' same state handling and the same current-cell nudge.
    ''' </summary>
    Public Sub UncheckSuperGridRows(ByVal Value As Boolean)

        Dim X As Boolean = False
        IsBusy = False
        Dim k As SuperGridControl = DirectCast(ActiveGrid, SuperGridControl)
        k.Enabled = False
        PushSuperGridState(k)
        k.Visible = False

        For Each row As GridRow In k.PrimaryGrid.Rows
            If CBool(row.Cells(ActiveName).Value) Then
                If Not Value Or IsCellSelected(k, row.Cells(ActiveName)) Then
                    row.Cells(ActiveName).Value = False
                    X = True
                End If
            End If
        Next
        If X Then UpdateChangeFlagAndRefresh()
        k.Visible = True
        RestoreSuperGridState(k)
        k.Enabled = True
        If X Then
            If k.PrimaryGrid.ActiveCell IsNot Nothing Then
                Dim r As Integer = k.PrimaryGrid.ActiveCell.RowIndex
                Dim c As Integer = k.PrimaryGrid.ActiveCell.ColumnIndex
                If r + 1 < k.PrimaryGrid.Rows.Count Then
                    k.PrimaryGrid.SetActiveCell(
                        DirectCast(k.PrimaryGrid.Rows(r + 1), GridRow).Cells(c))
                ElseIf r > 0 Then
                    k.PrimaryGrid.SetActiveCell(
                        DirectCast(k.PrimaryGrid.Rows(r - 1), GridRow).Cells(c))
                End If
                k.PrimaryGrid.SetActiveCell(
                    DirectCast(k.PrimaryGrid.Rows(r), GridRow).Cells(c))
            End If

            IsBusy = True
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the grid type in the same way as UncheckRows, but calls the routines that
    ''' filter rows by their Type field.
    ''' </summary>
    Public Sub OnUncheckTextItemsClick(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf ActiveGrid Is DataGridView Then
            UncheckDataGridChannelRows()
        ElseIf TypeOf ActiveGrid Is SuperGridControl Then
            UncheckSuperGridChannelRows()
        End If
    End Sub

    ''' <summary>
    ''' Decides which rows to clear from the bound DataRow rather than the grid cell, based on the
    ''' name of the table behind the grid's DataView. A table with any other name leaves checked
    ''' False, so nothing is refreshed.
    ''' </summary>
    Public Sub UncheckDataGridChannelRows()
        Dim checked As Boolean = False
        IsBusy = False
        Dim k As DataGridView = DirectCast(ActiveGrid, DataGridView)
        k.Enabled = False
        PushGridState(k)
        k.Visible = False

        ' This assumes the grid is bound through a BindingSource whose DataSource is a DataView;
        ' any other binding makes the DirectCast throw.
        Dim table As String = DirectCast(DirectCast(k.DataSource, BindingSource) _
            .DataSource, DataView).Table.TableName

        Select Case table
            Case "Channels"
                For Each row As DataGridViewRow In k.Rows
                    Dim DR As DataRow = DirectCast(row.DataBoundItem, DataRowView).Row
                    ' Clears only rows whose Type is 1024 and whose ActiveName field is True. The
                    ' flag is read from the DataRow, but the cell is written.
                    If CInt(DR("Type")) = 1024 And CBool(DR(ActiveName)) Then
                        DirectCast(row.Cells(ActiveName), DataGridViewCheckBoxCell).Value = False
                        checked = True
                    End If
                Next
            ' For this table, rows with Type 6 or 50 are cleared when their ActiveName field is
            ' True. All other Type values are left alone.
            Case "CalibrationValues"
                For Each row As DataGridViewRow In k.Rows
                    Dim DR As DataRow = DirectCast(row.DataBoundItem, DataRowView).Row
                    Select Case CInt(DR("Type"))
                        Case 6, 50
                            If CBool(DR(ActiveName)) Then
                                DirectCast(row.Cells(ActiveName), DataGridViewCheckBoxCell).Value = False
                                checked = True
                            End If
                    End Select
                Next
        End Select

        If checked Then UpdateChangeFlagAndRefresh()
        k.Visible = True
        ApplyAndPopGridState(k)
        k.Enabled = True
        If checked Then
            Dim r As Integer
            Dim c As Integer
            If k.CurrentCell IsNot Nothing Then
                r = k.CurrentCell.RowIndex
                c = k.CurrentCell.ColumnIndex
                If r + 1 < k.Rows.Count Then
                    k.CurrentCell = k.Rows(r + 1).Cells(c)
                ElseIf r > 0 Then
                    k.CurrentCell = k.Rows(r - 1).Cells(c)
                End If
                k.CurrentCell = k.Rows(r).Cells(c)
            End If
            IsBusy = True
        End If
    End Sub

    ''' <summary>
    ''' This is the SuperGridControl version of UncheckDataGridChannelRows. It reads each row's
    ''' bound DataRowView through DataItem and uses the same table-name and Type filters.
    ''' </summary>
    Public Sub UncheckSuperGridChannelRows()
        Dim checked As Boolean = False
        IsBusy = False
        Dim k As SuperGridControl = DirectCast(ActiveGrid, SuperGridControl)
        k.Enabled = False
        PushSuperGridState(k)
        k.Visible = False

        ' This uses the same binding assumption as the DataGridView version: the BindingSource
        ' must wrap a DataView, or the cast fails.
        Select Case DirectCast(DirectCast(k.PrimaryGrid.DataSource, BindingSource) _
            .DataSource, DataView).Table.TableName
            Case "Channels"
                For Each row As GridRow In k.PrimaryGrid.Rows
                    Dim DR As DataRow = DirectCast(row.DataItem, DataRowView).Row
                    If CInt(DR("Type")) = 1024 And CBool(DR(ActiveName)) Then
                        row.Cells(ActiveName).Value = False
                        checked = True
                    End If
                Next
            Case "CalibrationValues"
                For Each row As GridRow In k.PrimaryGrid.Rows
                    Dim DR As DataRow = DirectCast(row.DataItem, DataRowView).Row
                    Select Case CInt(DR("Type"))
                        Case 6, 50
                            If CBool(DR(ActiveName)) Then
                                row.Cells(ActiveName).Value = False
                                checked = True
                            End If
                    End Select
                Next
        End Select

        If checked Then UpdateChangeFlagAndRefresh()
        k.Visible = True
        RestoreSuperGridState(k)
        k.Enabled = True
        If checked Then
            If k.PrimaryGrid.ActiveCell IsNot Nothing Then
                Dim r As Integer = k.PrimaryGrid.ActiveCell.RowIndex
                Dim c As Integer = k.PrimaryGrid.ActiveCell.ColumnIndex
                If r + 1 < k.PrimaryGrid.Rows.Count Then
                    k.PrimaryGrid.SetActiveCell(
                        DirectCast(k.PrimaryGrid.Rows(r + 1), GridRow).Cells(c))
                ElseIf r > 0 Then
                    k.PrimaryGrid.SetActiveCell(
                        DirectCast(k.PrimaryGrid.Rows(r - 1), GridRow).Cells(c))
                End If
                k.PrimaryGrid.SetActiveCell(
                    DirectCast(k.PrimaryGrid.Rows(r), GridRow).Cells(c))
            End If
            IsBusy = True
        End If
    End Sub

#End Region

#Region "JumpToContext"

    ''' <summary>
    ''' Gathers the active cell's column index and name, the mouse position from the event, the row
    ''' count and the bound DataTable, and passes them all to ShowGridContextMenu. The column comes
    ''' from the active cell, not from the cell under the mouse.
    ''' </summary>
    Public Sub OnCellMouseDown(ByVal sb As SuperGridControl, ByVal e As GridCellMouseEventArgs)

        ' Nothing is shown when there is no active cell or when the active cell is merged.
        If sb.PrimaryGrid.ActiveCell Is Nothing Then Exit Sub
        If sb.PrimaryGrid.ActiveCell.Merged Then Exit Sub

        Dim relPosition As New Point()
        relPosition.X = e.X
        relPosition.Y = e.Y

        Dim _column As Integer = sb.PrimaryGrid.ActiveCell.ColumnIndex
        Dim _columnName As String = sb.PrimaryGrid.Columns(_column).Name

        ' This requires the same binding chain as the other routines: the grid's DataSource must
        ' be a BindingSource over a DataView.
        Dim _dataTable As DataTable = DirectCast(DirectCast(sb.PrimaryGrid.DataSource, BindingSource) _
            .DataSource, DataView).Table

        ShowGridContextMenu(sb, sb.Name, e, sb.PrimaryGrid.Rows.Count, _column, _columnName, _dataTable, relPosition)

    End Sub

#End Region

End Module
End Namespace
