' Handles the events of the channels grid, navigator and filter box for the current device's
' Channels table, and copies values from the current channel row into ChannelsBar items. Edits,
' deletes, sorts and filters all work on
' ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels"), then set
' LogicallyDeclaredChangeFlag or call CalibrationImporter refresh helpers.
' CalibrationImporter.ShowDetails acts as a shared suppression flag: sorting and filtering set it
' True while they run, and the pre-render, cell-activated and column-resized handlers exit early
' while it is True. DeleteCurrentChannel leaves an index in _pendingSelectIndex and another path
' may set _addingChannels; OnChannelsDataBindingComplete uses both after the grid rebinds to
' choose which row to select.
Imports TorriRix
Imports TelvaVik
Imports LandaVik
Imports IxneLor
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports GallaNor
Imports DevComponents.DotNetBar.Rendering
Imports BRISATIXDbClassLibrary
Imports ChannelLinksUi
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits UserControl

    ''' <summary>
    ''' Calls CreazioneListaSimboliUtilizzati with (True, False) before the modal ChannelLinksForm
    ''' opens and with (True, True) after it closes. ShowDialog blocks, so the second call sees
    ''' whatever the dialog changed.
    ''' </summary>
    Private Sub ChannelsNavigator_Links_Click(sender As Object, e As EventArgs) Handles ChannelsNavigator_Links.Click
        ActiveDevice.CurrentDevice.CreazioneListaSimboliUtilizzati(True, False)
        Dim Form As New ChannelLinksForm()
        Form.ShowDialog()
        ActiveDevice.CurrentDevice.CreazioneListaSimboliUtilizzati(True, True)
    End Sub
    ''' <summary>
    ''' Copies the current channel's Format text into ChannelsBar item 33, passing True as the fifth
    ''' and sixth arguments. With no current row, or a DBNull Format, the item is left as it was.
    ''' </summary>
    Private Sub RefreshFormatItem()
        Dim ActualChannel As DataRow = CalibrationImporter.GetCurrentChannelRow()
        If ActualChannel Is Nothing Then Exit Sub

        If Not IsDBNull(ActualChannel("Format")) Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(33, Nothing, CStr(ActualChannel("Format")), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Pushes MinGraph, MaxGraph, Min and Max of the current channel into ChannelsBar items 22, 25,
    ''' 21 and 26 as text. Each DBNull column is first set to 0 in the row itself, so this method
    ''' edits the DataRow and does not only change the display: a null MaxGraph becomes 0 and shows
    ''' as "0".
    ''' </summary>
    Private Sub RefreshGraphRangeItems()

        Dim ActualChannel As DataRow = CalibrationImporter.GetCurrentChannelRow()
        If ActualChannel Is Nothing Then Exit Sub

        If IsDBNull(ActualChannel("MinGraph")) Then
            ActualChannel("MinGraph") = 0
        End If
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(22, Nothing, CStr(ActualChannel("MinGraph")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(ActualChannel("MaxGraph")) Then
            ActualChannel("MaxGraph") = 0
        End If
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(25, Nothing, CStr(ActualChannel("MaxGraph")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(ActualChannel("Min")) Then
            ActualChannel("Min") = 0
        End If
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(21, Nothing, CStr(ActualChannel("Min")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(ActualChannel("Max")) Then
            ActualChannel("Max") = 0
        End If
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(26, Nothing, CStr(ActualChannel("Max")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

    End Sub
    ''' <summary>
    ''' Passes True as the sixth argument for items 23, 24 and 35 when the low byte of the current
    ''' type is 1, and False for every other value. Unlike the refresh methods above, it uses this
    ''' instance's ChannelsBar rather than ControlRegistry.GetChannels().
    ''' </summary>
    Public Sub DeterminaVisibilityDefaultCanale()
        Dim int_DeviceTypeSel As Integer = CalibrationImporter.GetCurrentTypeLowByte()

        Select Case int_DeviceTypeSel
            Case 1
                ChannelsBar.ChangeItem(23, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ChannelsBar.ChangeItem(24, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ChannelsBar.ChangeItem(35, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Case Else
                ChannelsBar.ChangeItem(23, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ChannelsBar.ChangeItem(24, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ChannelsBar.ChangeItem(35, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End Select

    End Sub
    Private Sub DeleteCurrentChannel()

        Dim ActualChannel As DataRow = CalibrationImporter.GetCurrentChannelRow()
        If ActualChannel Is Nothing Then Exit Sub

        ' The count check stops the confirmation prompt from appearing when the navigator's list
        ' is empty.
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then
            Dim DestrProfInRes(-1) As String
            ReDim Preserve DestrProfInRes(0 To 0)
            DestrProfInRes(0) = "1"
            ' Message 3 is shown with "1" as its only argument, and No is the default button, so
            ' only an explicit Yes deletes the row.
            If CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, DestrProfInRes) = MsgBoxResult.Yes Then
                ' The position is saved before the row is removed so that
                ' OnChannelsDataBindingComplete can select the same index again, or the new last
                ' row if the deleted row was the last one.
                _pendingSelectIndex = ChannelsNavigator.BindingSource.Position
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows.Remove(ActualChannel)
                ' ExchangeFillingControlsFlag returns the previous value, which is put back right after
                ' AcceptChanges. The flag is therefore True only while AcceptChanges runs.
                Dim PassThroughFlag As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").AcceptChanges()
                CalibrationImporter.ExchangeFillingControlsFlag(PassThroughFlag)
                ' Once the removal is committed, CreaMappaITS and RefreshChannelsGroups run on the
                ' shortened table, and then the device is marked as changed.
                ActiveDevice.CurrentDevice.CreaMappaITS()

                CalibrationImporter.RefreshChannelsGroups()
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            End If

        End If
    End Sub
    Private Sub CHANNELS_ALL_BeginEdit(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridEditEventArgs) Handles CHANNELS_ALL.BeginEdit
        CalibrationImporter.ClearSuperGridSelection(CHANNELS_ALL)
    End Sub
    Private Sub CHANNELS_ALL_EndEdit(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridEditEventArgs) Handles CHANNELS_ALL.EndEdit

        ' Does nothing until ControlRegistry.EditorFlagChannelsBound is set. The key, visibility,
        ' pre-render and activation handlers use the same guard.
        If Not ControlRegistry.EditorFlagChannelsBound Then Exit Sub

        CalibrationImporter.DataGridView_EndEdit(CHANNELS_ALL)

        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        Dim grid As SuperGridControl = sender

        Dim pGridRow As GridRow = grid.PrimaryGrid.Rows(e.GridCell.RowIndex)

        ' A cell with a GridCheckBoxXEditControl editor only updates the save controls from the
        ' change flag, which was just set True, and calls UpdateAsap2MenuEnabled. Any other
        ' editor, or no editor, goes through UpdateChangeFlagAndRefresh.
        If Not (pGridRow.Cells(e.GridCell.ColumnIndex).EditorType Is Nothing) Then
            If pGridRow.Cells(e.GridCell.ColumnIndex).EditorType Is GetType(GridCheckBoxXEditControl) Then
                CalibrationImporter.SetSaveControlsEnabled(ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag)
                CalibrationImporter.UpdateAsap2MenuEnabled()
            Else
                CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        Else
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If

        ' Details are reloaded and the grid state is restored on every path, after the branch.
        CalibrationImporter.LoadChannelDetails()
        CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)

    End Sub
    Private Sub OnChannelsGridKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CHANNELS_ALL.KeyDown
        If Not ControlRegistry.EditorFlagChannelsBound Then Exit Sub
        ' Once the grid is bound, key presses go to HandleSuperGridClipboardKey together with the
        ' grid.
        CalibrationImporter.HandleSuperGridClipboardKey(CHANNELS_ALL, e)
    End Sub
    Private Sub CHANNELS_ALL_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHANNELS_ALL.VisibleChanged
        If Not ControlRegistry.EditorFlagChannelsBound Then Exit Sub
        ' Tests the visibility of this control, not of the grid, before refreshing the delete
        ' button for the active row. Nothing happens when no row is active.
        If Me.Visible Then
            If Not CHANNELS_ALL.ActiveRow Is Nothing Then
                UpdateDeleteButtonState(CHANNELS_ALL.ActiveRow.Index)
            End If
        End If
    End Sub

    Private Sub OnColumnHeaderClickSort(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridColumnHeaderClickEventArgs) Handles CHANNELS_ALL.ColumnHeaderClick
        ' Header clicks sort only for ElfOriented devices with at least one row, and only after a
        ' Yes to message 5, which receives the column's header text.
        If Not ActiveDevice.CurrentDevice.ElfOriented Then Exit Sub

        If CHANNELS_ALL.PrimaryGrid.Rows.Count = 0 Then Exit Sub

        Dim ColumnIndex As Integer = e.GridColumn.ColumnIndex
        Dim ColumnName As String = CHANNELS_ALL.PrimaryGrid.Columns(ColumnIndex).DataPropertyName
        Dim ColumnHeaderText(0 To 0) As String
        ColumnHeaderText(0) = CHANNELS_ALL.PrimaryGrid.Columns(ColumnIndex).HeaderText
        Dim Risp As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, ColumnHeaderText)
        If Risp = MsgBoxResult.No Then Exit Sub
        ' While the table is rewritten, CurrentDescriptor is disabled and ShowDetails is True, so
        ' the pre-render, cell-activated and column-resized handlers ignore any events raised
        ' meanwhile.
        EditorStartup.CurrentDescriptor.Enabled = False
        CalibrationImporter.ShowDetails = True

        SortChannelsTable(ColumnName)

        CalibrationImporter.ShowDetails = False
        EditorStartup.CurrentDescriptor.Enabled = True
    End Sub
    ''' <summary>
    ''' Sorts a copy of the table ascending by the column's DataPropertyName, renumbers TabAdr to
    ''' follow the new order, then clears the live table and copies the sorted rows back in.
    ''' Example: rows whose TabAdr is 4, 0, 9 and that sort into that order end up with 0, 1, 2.
    ''' </summary>
    Private Shared Sub SortChannelsTable(ByVal ColumnName As String)
        Dim DeviceChannelsTableCopy As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Copy()

        CopyTables(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels"), DeviceChannelsTableCopy, "")
        SortDataTable(DeviceChannelsTableCopy, ColumnName, " ASC")

        Dim LastIndex As Integer = DeviceChannelsTableCopy.Rows.Count - 1

        For i As Integer = 0 To LastIndex
            ' Only mismatched values are written, and every row ends with TabAdr equal to its
            ' index in the sorted copy.
            If CInt(DeviceChannelsTableCopy.Rows(i)("TabAdr")) <> i Then
                DeviceChannelsTableCopy.Rows(i)("TabAdr") = i
            End If
        Next

        ' Clearing and refilling keeps the same DataTable instance in the DataSet rather than
        ' replacing it with the copy.
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Clear()
        CopyTables(DeviceChannelsTableCopy, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels"), "")

        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        CalibrationImporter.DoNothing()

        CalibrationImporter.UpdateChangeFlagAndRefresh()
    End Sub

    Private Sub OnChannelsPreRenderCell(sender As Object, e As GridPreRenderCellEventArgs) Handles CHANNELS_ALL.PreRenderCell
        ' Skips highlighting while ShowDetails is True or before the grid is bound.
        If CalibrationImporter.ShowDetails Then Exit Sub
        If Not ControlRegistry.EditorFlagChannelsBound Then Exit Sub
        CalibrationImporter.HighlightGridCell(sender, e.GridCell, "")
    End Sub

    Private Sub CHANNELS_ALL_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CHANNELS_ALL.MouseClick

    End Sub
    Private Sub OnChannelsCellMouseDown(sender As Object, e As GridCellMouseEventArgs) Handles CHANNELS_ALL.CellMouseDown
    End Sub

    Private Sub CHANNELS_ALL_CellMouseUp(sender As Object, e As GridCellMouseEventArgs) Handles CHANNELS_ALL.CellMouseUp
        ' A mouse-up on a cell is routed to CalibrationImporter.OnCellMouseDown.
        CalibrationImporter.OnCellMouseDown(sender, e)
    End Sub

    Private Sub OnChannelsCellActivated(sender As Object, e As GridCellActivatedEventArgs) Handles CHANNELS_ALL.CellActivated
        ' Refreshes the delete button for the newly active row only when ShowDetails is False and
        ' the grid is visible and bound.
        If CalibrationImporter.ShowDetails Then Exit Sub
        If CHANNELS_ALL.Visible Then
            If Not ControlRegistry.EditorFlagChannelsBound Then Exit Sub
            UpdateDeleteButtonState(e.NewActiveCell.RowIndex)
        End If
    End Sub

    Private Sub OnChannelsDataBindingComplete(sender As Object, e As GridDataBindingCompleteEventArgs) Handles CHANNELS_ALL.DataBindingComplete
        ' Runs after every rebind. It applies the column layout, marks a refresh as pending and
        ' activates the first-column cell before choosing which row to select.
        CalibrationImporter.ApplyColumnLayout(sender, Me)

        CalibrationImporter.IsRefreshPending = True

        CalibrationImporter.ActivateFirstColumnCell(CHANNELS_ALL)
        ' When _addingChannels is set, the flag is cleared, the grid scrolls to the bottom, and
        ' the last row becomes current with its details loaded.
        If _addingChannels Then
            _addingChannels = False
            CType(CHANNELS_ALL.PrimaryGrid, GridContainer).ScrollToBottom()
            If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then
                ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count - 1
                CalibrationImporter.LoadChannelDetails()
            End If
        End If
        ' Uses the index saved by DeleteCurrentChannel once and resets it to -1. Example: deleting
        ' position 5 of 6 rows leaves 5 rows; 5 is not below 5, so position 4 is selected. If the
        ' list is now empty, nothing is selected.
        If _pendingSelectIndex > -1 Then
            Dim PosthumousBindingPosition As Integer = _pendingSelectIndex
            _pendingSelectIndex = -1
            If PosthumousBindingPosition < ChannelsNavigator.BindingSource.List.Count Then
                ChannelsNavigator.BindingSource.Position = PosthumousBindingPosition
                CalibrationImporter.LoadChannelDetails()
            Else
                If ChannelsNavigator.BindingSource.List.Count > 0 Then
                    PosthumousBindingPosition = ChannelsNavigator.BindingSource.List.Count - 1
                    ChannelsNavigator.BindingSource.Position = PosthumousBindingPosition
                    CalibrationImporter.LoadChannelDetails()
                End If
            End If
        End If
        If Not ControlRegistry.GetChannels().ChannelsNavigator.BindingSource Is Nothing Then
            UpdateDeleteButtonState(ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position)
        End If
        ' ShowDetails is left False after every rebind, whichever caller set it.
        CalibrationImporter.ShowDetails = False


    End Sub

    Private Sub Filtrato_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Filtrato.KeyUp
        ApplyChannelFilter()
    End Sub
    Private Sub ApplyChannelFilter()
        ' Filters the Channels table by Filtrato's text while ShowDetails is True, then loads the
        ' details of whichever row is current afterwards.
        CalibrationImporter.ShowDetails = True
        Dim RowNumEve As Integer = CalibrationImporter.FilterTableByText(Filtrato, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels"), "", CHANNELS_ALL, ChannelsMainSplitContainer)
        CalibrationImporter.LoadChannelDetails()
        CalibrationImporter.ShowDetails = False
    End Sub
    Private Sub BindingNavigatorPositionItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BindingNavigatorPositionItem.KeyPress
        ' Clears Filtrato while ShowDetails is True, so handlers that check the flag ignore the
        ' change, then applies the filter again with the cleared box.
        CalibrationImporter.ShowDetails = True
        Filtrato.Text = ""
        CalibrationImporter.ShowDetails = False
        ApplyChannelFilter()
    End Sub

    Private Sub NavigatorMove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BindingNavigatorMoveFirstItem.Click, BindingNavigatorMovePreviousItem.Click, BindingNavigatorMoveNextItem.Click, BindingNavigatorMoveLastItem.Click
    End Sub
    Private Sub BindingNavigatorPositionItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorPositionItem.Click
    End Sub
    Private Sub OnChannelsGridScroll(sender As Object, e As GridScrollEventArgs) Handles CHANNELS_ALL.Scroll

    End Sub
    Private Sub CHANNELS_ALL_ColumnResized(sender As Object, e As GridColumnEventArgs) Handles CHANNELS_ALL.ColumnResized
        ' Column widths are stored under "Channels" only while ShowDetails is False, so width
        ' changes made during a sort or filter are not saved.
        If CalibrationImporter.ShowDetails Then Exit Sub
        CalibrationImporter.StoreColumnWidths("Channels", ControlRegistry.GetChannels().CHANNELS_ALL)
    End Sub
    Private Sub ChannelsNavigator_RefreshItems(sender As Object, e As EventArgs) Handles ChannelsNavigator.RefreshItems

    End Sub
End Class

End Namespace
