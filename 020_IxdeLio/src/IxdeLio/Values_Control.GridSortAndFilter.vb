' Handles sorting, filtering, navigation and layout events for the VALUES_ALL grid of calibration
' values. Sorting and filtering work on the device's CalibrationValues table and then hand off to
' CalibrationImporter to refresh the display. CalibrationImporter.ShowDetails is shared state:
' while it is True, the cell-activation, rendering, resize and navigator-text handlers exit early,
' and the sort, the filter and the end of data binding each clear it again. After binding
' completes, any pending scroll-to-bottom or position request is applied once and reset, and then
' the current record is reloaded.
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports ECTDbClassLibrary
Imports LandaVik.DataSetUtilitiesModule
Imports System.Data.SqlClient

Imports DevComponents.DotNetBar.SuperGrid.Style
Imports DevComponents.Editors
Imports TorriRix
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits UserControl

    ''' <summary>
    ''' Asks before sorting the values by the clicked column. It does nothing while a rebuild is
    ''' running (ShowDetails), while EditorFlagValuesBound is off, or when the grid has no rows.
    ''' </summary>
    Sub VALUES_ALL_ColumnHeaderMouseClick_Code(ByVal columnindex As Integer)
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        If ControlRegistry.EditorFlagValuesBound = False Then
            Exit Sub
        End If

        If VALUES_ALL.PrimaryGrid.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim ic As Integer = columnindex
        Dim SortCol As String = VALUES_ALL.PrimaryGrid.Columns(ic).DataPropertyName

        ' When the device is not ElfOriented, only the OffsetByte column can be sorted; a click on
        ' any other header returns without asking.
        If Not ActiveDevice.CurrentDevice.ElfOriented Then
            If SortCol <> "OffsetByte" Then
                Exit Sub
            End If
        End If


        Dim stringa() As String = {VALUES_ALL.PrimaryGrid.Columns(ic).HeaderText}
        ' This shows message 5 with the column header text as its argument; only an explicit No
        ' cancels, and any other result goes on to sort.
        Dim risp As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, stringa)

        If risp = MsgBoxResult.No Then
            Exit Sub
        End If

        ' The descriptor is disabled and ShowDetails is raised while the table is rebuilt, so grid
        ' events fired by the rebuild are ignored; both are restored before the current record is
        ' reloaded.
        EditorStartup.CurrentDescriptor.Enabled = False
        CalibrationImporter.ShowDetails = True

        Call SortCalibrationValuesByColumn(SortCol)

        CalibrationImporter.ShowDetails = False
        EditorStartup.CurrentDescriptor.Enabled = True
        Call LoadDataOfCurrentCalibrationValueRecord()
    End Sub

    Private Shared Sub SortCalibrationValuesByColumn(ByVal ColToSortBy As String)

        Dim CopiaDS As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Copy
        Call CopyTables(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues"), CopiaDS, "")

        ' The sort runs on the copy, and then the live table is emptied and refilled from it. The
        ' same DataTable instance stays in the DataSet, and only its row order changes.
        Call SortDataTable(CopiaDS, ColToSortBy, " ASC")
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Clear()
        Call CopyTables(CopiaDS, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues"), "")

        ' Rewriting the rows counts as a change, so the device is flagged before the change state
        ' is updated and the values are redisplayed.
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        Call CalibrationImporter.DoNothing()
        Call CalibrationImporter.UpdateChangeFlagAndRefresh()
        Call CalibrationImporter.ShowCalibrationValues()
    End Sub

    Private Sub OnGridCellActivated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles VALUES_ALL.CellActivated
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If
        If VALUES_ALL.Visible Then
            ' The new active cell's row index goes to LoadRowDataForIndex, which ignores negative
            ' indexes.
            Call LoadRowDataForIndex(e.NewActiveCell.RowIndex, Values_Navigator.BindingSource)
        End If


    End Sub

    ''' <summary>
    ''' Resolves the grid row at index riga to its underlying DataRow through the row's DataRowView.
    ''' </summary>
    Private Sub LoadRowDataForIndex(ByVal riga As Integer, ByVal BS As BindingSource)
        If riga >= 0 Then

            Dim adr As GridRow = CType(VALUES_ALL.PrimaryGrid.Rows(riga), GridRow)
            Dim drv As DataRowView = CType(adr.DataItem, DataRowView)
            Dim cp As DataRow = drv.Row

        End If
    End Sub

    Private Sub OnGridPostRenderCell(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridPostRenderCellEventArgs) Handles VALUES_ALL.PostRenderCell
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        ' The condition string limits matching to the active descriptor's rows: for a
        ' NomeDesAttivo of X it reads "CalibrationTypeID = 'X' AND ", trailing AND included.
        CalibrationImporter.HighlightGridCell(CType(sender, SuperGridControl), e.GridCell, "CalibrationTypeID = " & "'" & ActiveDevice.CurrentDevice.NomeDesAttivo & "'" & " AND ")

    End Sub

    Private Sub VALUES_ALL_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VALUES_ALL.MouseClick

    End Sub

    Private Sub OnGridCellMouseDown(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellMouseEventArgs) Handles VALUES_ALL.CellMouseDown

    End Sub

    Private Sub OnGridCellMouseUp(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellMouseEventArgs) Handles VALUES_ALL.CellMouseUp
        ' A mouse-up on a cell is passed to CalibrationImporter.OnCellMouseDown together with the
        ' grid.
        Call CalibrationImporter.OnCellMouseDown(CType(sender, SuperGridControl), e)
    End Sub

    Private Sub OnGridDataBindingComplete(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridDataBindingCompleteEventArgs) Handles VALUES_ALL.DataBindingComplete
        ' After each bind, the column layout is applied, LayoutApplied is recorded and a cell in
        ' the first column is activated.
        Call CalibrationImporter.ApplyColumnLayout(CType(sender, SuperGridControl), Me)
        CalibrationImporter.LayoutApplied = True
        Call CalibrationImporter.ActivateFirstColumnCell(CType(sender, SuperGridControl))

        ' ScrollToBottomPending is a one-shot request that is cleared before use. It moves the
        ' binding source of the Values instance held by ControlRegistry to the last row, but only
        ' if any rows exist.
        If CalibrationImporter.ScrollToBottomPending Then
            CalibrationImporter.ScrollToBottomPending = False
            VALUES_ALL.PrimaryGrid.ScrollToBottom()
            If ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Count > 0 Then
                ControlRegistry.GetValues().Values_Navigator.BindingSource.Position = ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Count - 1
            End If
        End If

        ' A PendingPosition of -1 means there is no request, and the value is reset before use. An
        ' out-of-range value is clamped: 12 with 10 rows becomes 9, and with 0 rows the position
        ' is left alone.
        If CalibrationImporter.PendingPosition > -1 Then
            Dim pos As Integer = CalibrationImporter.PendingPosition
            CalibrationImporter.PendingPosition = -1
            If pos < Values_Navigator.BindingSource.List.Count Then
                Values_Navigator.BindingSource.Position = pos
            Else
                If Values_Navigator.BindingSource.List.Count > 0 Then
                    pos = Values_Navigator.BindingSource.List.Count - 1
                    Values_Navigator.BindingSource.Position = pos
                End If
            End If
        End If

        ' Clearing ShowDetails here ends event suppression, so the reload and any later grid
        ' events are handled normally.
        CalibrationImporter.ShowDetails = False
        Call LoadDataOfCurrentCalibrationValueRecord()
    End Sub

    Private Sub OnFilterKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Filtrato.KeyUp
        Call ApplyCalibrationFilter()

    End Sub

    Private Sub ApplyCalibrationFilter()

        Dim txt As String = Filtrato.Text
        CalibrationImporter.ShowDetails = True

        ' The filter condition is wrapped in parentheses and keeps only the active descriptor's
        ' rows. Filtrato, the grid and the split container are passed to FilterTableByText
        ' together with it.
        Dim rowAtBottom As Integer = CalibrationImporter.FilterTableByText(Filtrato, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues"), ("(" & "CalibrationTypeID" & "=" & "'" & ActiveDevice.CurrentDevice.NomeDesAttivo & "'" & ")"), VALUES_ALL, ValuesMainSplitContainer)
        Call LoadDataOfCurrentCalibrationValueRecord()
        CalibrationImporter.ShowDetails = False



    End Sub

    Private Sub Values_Navigator_Text_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Values_Navigator_Text.Click

    End Sub

    Private Sub Values_Navigator_Text_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Values_Navigator_Text.KeyPress

        ' A key press in the navigator text moves the text cursor in Filtrato through
        ' CalibrationImporter and then reapplies the filter.
        CalibrationImporter.SetTextCursorPosition(Filtrato)

        Call ApplyCalibrationFilter()
    End Sub

    Private Sub NavigatorMove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BindingNavigatorMoveFirstItem.Click, BindingNavigatorMovePreviousItem.Click, BindingNavigatorMoveNextItem.Click, BindingNavigatorMoveLastItem.Click

    End Sub

    Private Sub Values_Navigator_Text_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Values_Navigator_Text.TextChanged

        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        ' The record is reloaded only when no rebuild is running and the values editor is bound.
        If ControlRegistry.EditorFlagValuesBound Then
            Call LoadDataOfCurrentCalibrationValueRecord()

        End If

    End Sub

    Private Sub VALUES_ALL_ColumnResized(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridColumnEventArgs) Handles VALUES_ALL.ColumnResized

        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        ' Widths are stored under the key "Values", taken from the grid of the Values instance
        ' held by ControlRegistry, not from sender.
        Call CalibrationImporter.StoreColumnWidth("Values", ControlRegistry.GetValues().VALUES_ALL)

    End Sub

    Private Sub Filtrato_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Filtrato.Click

    End Sub

End Class
End Namespace
