' Sorts and filters the ARRAY_ALL grid and handles its events for a container control whose
' behaviour depends on _arrayKind (0 to 3). ShowDetails acts as a reentrancy guard: routines that
' rebuild or filter the table set it True, so grid and navigator events exit early, then clear it
' and reload the current record. Sorting rewrites the device dataset table in place and marks the
' device changed before reloading the view chosen by _arrayKind. After each data binding, the grid
' applies any pending scroll or row position request once.
Imports Generico
Imports LandaVik.DataSetUtilitiesModule
Imports DorroLio.CymeTix
Imports DevComponents.DotNetBar.SuperGrid
Imports DeviceCalibration.CalibrationImporter
Imports DeviceContext.ActiveDevice
Imports DeviceEditorHost.EditorStartup
Imports DeviceEditorControlRegistry.ControlRegistry

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

#Region "Procedure generali_______________________"

    ''' <summary>
    ''' Sorts by a clicked column header after the user confirms with message 5, which shows the
    ''' header text. It does nothing while ShowDetails is set, before the navigator is initialised,
    ''' or when the grid has no rows.
    ''' </summary>
    Public Sub ARRAY_ALL_ColumnHeaderMouseClick_Code(ByVal columnindex As Integer)

        If ShowDetails Then Exit Sub
        If Not Navigator_inizializzato Then Exit Sub
        If ARRAY_ALL.PrimaryGrid.Rows.Count = 0 Then Exit Sub
        Dim nomecamposelez As String

        Dim e As Integer = columnindex
        nomecamposelez = ARRAY_ALL.PrimaryGrid.Columns(e).DataPropertyName

        ' When the device is not ElfOriented, only the OffsetByte column can be sorted; clicks on
        ' any other header are ignored.
        If CurrentDevice.ElfOriented = False Then
            If nomecamposelez <> "OffsetByte" Then Exit Sub
        End If

        Dim Lista(0) As String : Lista(0) = ARRAY_ALL.PrimaryGrid.Columns(e).HeaderText
        Dim risposta As MsgBoxResult

        risposta = Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, Lista)
        If risposta = MsgBoxResult.No Then Exit Sub
        ' CurrentDescriptor is disabled and ShowDetails raised so events fired while the table is
        ' rewritten are ignored; both are restored before the record is reloaded.
        CurrentDescriptor.Enabled = False
        ShowDetails = True
        Call SortTableByColumn(nomecamposelez)

        ShowDetails = False
        CurrentDescriptor.Enabled = True
        LoadDataOfCurrentCalibrationArrayRecord()

    End Sub

    ''' <summary>
    ''' Builds a sorted copy, clears the live dataset table, then refills it from that copy, so the
    ''' new ascending order is held in the dataset table itself.
    ''' </summary>
    Private Sub SortTableByColumn(ByVal campo As String)
        Dim temp1 As DataTable = CurrentDevice.DeviceDataSet.Tables(NomeTabella).Copy
        CopyTables(CurrentDevice.DeviceDataSet.Tables(NomeTabella), temp1, "")
        SortDataTable(temp1, campo, " ASC")
        CurrentDevice.DeviceDataSet.Tables(NomeTabella).Clear()
        CopyTables(temp1, CurrentDevice.DeviceDataSet.Tables(NomeTabella), "")

        ' The table was changed by code rather than by user edits, so the device change flag is
        ' raised explicitly before the refresh.
        CurrentDevice.LogicallyDeclaredChangeFlag = True
        DoNothing()
        UpdateChangeFlagAndRefresh()
        ' Reloads the view that matches the array kind: 1 curves, 2 maps, 3 the calibration view,
        ' 0 reapplies the axis activity filter.
        Select Case _arrayKind
            Case 1
                LoadCurves()
            Case 2
                LoadMaps()
            Case 3
                RefreshCalibrationView()
            Case 0
                ReImpostaFiltroAttivitaSuTuttiAssi()
        End Select
    End Sub

    Private Sub OnCellActivated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles ARRAY_ALL.CellActivated
        If ShowDetails Then Exit Sub
        'NullDoNothing
        If ARRAY_ALL.Visible = True Then
        End If

    End Sub

    Private Sub ARRAY_ALL_MouseClick(sender As Object, e As MouseEventArgs) Handles ARRAY_ALL.MouseClick
        'scambiato con mousedown per iniziare a editare senza click(un click in un campo che debba essere editato dovrebbe iniziare l'edit senza passare per la selezione del campo
    End Sub

    Private Sub OnCellMouseEvent(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridCellMouseEventArgs) _
        Handles ARRAY_ALL.CellMouseDown
    End Sub

    Private Sub ARRAY_ALL_CellMouseUp(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridCellMouseEventArgs) _
        Handles ARRAY_ALL.CellMouseUp
        ' Mouse-up is passed on to OnCellMouseDown, so the cell handling runs when the button is
        ' released.
        OnCellMouseDown(DirectCast(sender, SuperGridControl), e)
    End Sub

    Private Sub OnPostRenderCell(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridPostRenderCellEventArgs) Handles _
        ARRAY_ALL.PostRenderCell
        If ShowDetails Then Exit Sub
        ' The filter fragment limits matching to the active CalibrationTypeID and ends in AND, so
        ' it serves as a prefix for further conditions.
        HighlightGridCell(DirectCast(sender, SuperGridControl), e.GridCell, "CalibrationTypeID = '" & CurrentDevice.NomeDesAttivo & "' AND ")
    End Sub

    Private Sub OnDataBindingComplete(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridDataBindingCompleteEventArgs) Handles _
        ARRAY_ALL.DataBindingComplete
        ApplyColumnLayout(DirectCast(sender, SuperGridControl), Me)

        ' Sets one kind-specific flag after binding: read-only for 1, calibrating for 2, cuboid
        ' refresh for 3, auto-scaling for 0.
        Select Case _arrayKind
            Case 1
                IsReadOnly = True
            Case 2
                IsCalibrating = True
            Case 3
                refreshCuboids = True
            Case 0
                IsAutoScaling = True
        End Select

        ActivateFirstColumnCell(DirectCast(sender, SuperGridControl))
        ' One-shot request: scroll to the end and select the last row, for example position 9 when
        ' there are 10 rows; an empty list gets no position change.
        If ReqBottomScroll Then
            ReqBottomScroll = False

            ARRAY_ALL.PrimaryGrid.ScrollToBottom()
            If MyNavigator.BindingSource.List.Count > 0 Then
                MyNavigator.BindingSource.Position = MyNavigator.BindingSource.List.Count - 1
            End If
        End If

        ' A value of -1 means no pending reposition. A stored index beyond the list is clamped to
        ' the last row: index 7 with 5 rows selects position 4.
        If repositionRowincell > -1 Then
            Dim tempan As Integer = repositionRowincell
            repositionRowincell = -1
            If tempan < MyNavigator.BindingSource.List.Count Then
                MyNavigator.BindingSource.Position = tempan
            Else
                If MyNavigator.BindingSource.List.Count > 0 Then
                    tempan = MyNavigator.BindingSource.List.Count - 1
                    MyNavigator.BindingSource.Position = tempan
                End If
            End If
        End If
        ShowDetails = False
        LoadDataOfCurrentCalibrationArrayRecord()

    End Sub

    Private Sub ARRAY_ALL_DataFilteringComplete(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridDataFilteringCompleteEventArgs) Handles _
        ARRAY_ALL.DataFilteringComplete
    End Sub

    Private Sub Filtrato_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        Filtrato.KeyUp
        ApplyFilter()
    End Sub

    ''' <summary>
    ''' Shows only rows of the active CalibrationTypeID that match the Filtrato text, suppressing
    ''' grid events while the filter runs, then reloads the selected record.
    ''' </summary>
    Private Sub ApplyFilter()
        ShowDetails = True
        Dim risultato As Integer = FilterTableByText(Filtrato, CurrentDevice.DeviceDataSet.Tables(NomeTabella), "(CalibrationTypeID='" & CurrentDevice.NomeDesAttivo & "')", ARRAY_ALL, ArraysMainSplitterContainer)
        LoadDataOfCurrentCalibrationArrayRecord()
        ShowDetails = False
    End Sub

    Private Sub Navigator_text_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _
        Navigator_text.KeyPress
        ' Each key press in the navigator text box checks the decimal dot in Filtrato and then
        ' runs the filter again.
        CheckDecimalDotKeyPressedInGenericTextBox(Filtrato)
        ApplyFilter()
    End Sub

    Private Sub NavigatorMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorMoveFirstItem.Click, _
        BindingNavigatorMovePreviousItem.Click, BindingNavigatorMoveNextItem.Click, BindingNavigatorMoveLastItem.Click

    End Sub

    ''' <summary>
    ''' Reloads the current record when the navigator position text changes, but not during rebuilds
    ''' or before the navigator is initialised.
    ''' </summary>
    Private Sub Navigator_text_TextChanged(sender As Object, e As System.EventArgs) Handles Navigator_text.TextChanged

        If ShowDetails Then Exit Sub
        If Navigator_inizializzato = False Then Exit Sub
        LoadDataOfCurrentCalibrationArrayRecord()

    End Sub

    ''' <summary>
    ''' Copies the new column widths to the filter columns of the main grid for the matching kind:
    ''' Curves, Maps, Cuboids or SharedAxes.
    ''' </summary>
    Private Sub ARRAY_ALL_ColumnResized(sender As Object, e As GridColumnEventArgs) Handles ARRAY_ALL.ColumnResized
        If ShowDetails Then Exit Sub
        Select Case _arrayKind
            Case 1
                Cuspidi_ChangeSuperGridFilterColumnsWidth("Curves", GetCurvesMain().ARRAY_ALL)

            Case 2
                Cuspidi_ChangeSuperGridFilterColumnsWidth("Maps", GetMapsMain().ARRAY_ALL)
            Case 3
                Cuspidi_ChangeSuperGridFilterColumnsWidth("Cuboids", GetCuboidsMain().ARRAY_ALL)
            Case 0
                Cuspidi_ChangeSuperGridFilterColumnsWidth("SharedAxes", GetSharedAxesMain().ARRAY_ALL)
        End Select

    End Sub

    Private Sub MyNavigator_RefreshItems(sender As Object, e As EventArgs) Handles MyNavigator.RefreshItems

    End Sub

#End Region

End Class
End Namespace
