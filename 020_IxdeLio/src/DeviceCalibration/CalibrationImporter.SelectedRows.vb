' Records the rows a user has selected in a SuperGrid into a CalibrationContext: the grid's column
' names and indexes, each row's index and key values, the matching DataRow from the bound table,
' and every cell value as a name/value pair. Rows reached through selected cells or whole-row
' selection are captured once each, keyed by row index. The two save routines take such a
' snapshot, push grid state, paste the given text through PasteRows, then restore the state in
' that order.
Imports ECTDbClassLibrary.DBModule
Imports ECTDbClassLibrary.LangDBModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.DBWrapper

Imports TorriRix.SharedModule

Imports TorriRix.cSCDataManager

Namespace DeviceCalibration
    Partial Module CalibrationImporter

#Region "Coping with removed rows from XML"

        Public Sub CollectSelectedRows(
            ByVal e As DevComponents.DotNetBar.SuperGrid.SuperGridControl,
            ByRef m As CalibrationContext)


            ' Because m is ByRef and replaced here, any context the caller passed in is discarded
            ' and the caller receives this new one.
            m = New CalibrationContext() 'List to store rows.

            For Each o As DevComponents.DotNetBar.SuperGrid.GridColumn In e.PrimaryGrid.Columns
                m._names.Add(o.Name)
                m._indexes.Add(o.ColumnIndex)
            Next

            ' Column names and indexes are already filled at this point, so a grid with no
            ' selection still returns a context with its column lists set.
            If e.PrimaryGrid.SelectedCellCount = 0 And e.PrimaryGrid.SelectedRowCount = 0 Then
                Exit Sub
            End If

            ' A row with several selected cells, or one that is also row-selected, is captured
            ' only once because its index is checked first.
            For Each c As DevComponents.DotNetBar.SuperGrid.GridCell In e.PrimaryGrid.SelectedCells
                If m._lists.Indexes.Contains(c.RowIndex) = False Then
                    CaptureRow(e, m, c.RowIndex)
                End If
            Next

            For Each r As DevComponents.DotNetBar.SuperGrid.GridRow In e.PrimaryGrid.SelectedRows
                If m._lists.Indexes.Contains(r.RowIndex) = False Then
                    CaptureRow(e, m, r.RowIndex)
                End If
            Next

        End Sub

        Private Sub CaptureRow(
            ByVal e As DevComponents.DotNetBar.SuperGrid.SuperGridControl,
            ByVal m As CalibrationContext,
            ByVal o As Integer)

            ' The index is added before anything else so the duplicate checks in
            ' CollectSelectedRows skip this row on later passes.
            m._lists.Indexes.Add(o)

            Dim r As DevComponents.DotNetBar.SuperGrid.GridRow = e.PrimaryGrid.Rows(o)

            Dim facroryName As String = r.Cells("FactoryName").Value
            m._lists.Names.Add(facroryName)

            ' OffsetByte goes into Addresses and Type into Offsets.
            Dim offsetByte As Integer = r.Cells("OffsetByte").Value
            m._lists.Addresses.Add(offsetByte)

            Dim inType As Integer = r.Cells("Type").Value
            m._lists.Offsets.Add(inType)

            Dim calibrationID As String = r.Cells("CalibrationTypeID").Value
            Dim dt1 As DataTable = ResolveDataTable(e.PrimaryGrid.DataSource)
            ' Single quotes are doubled so text values with apostrophes stay valid in the filter,
            ' e.g. Bay's becomes 'Bay''s'. The numeric fields are inserted unquoted.
            Dim rows() As DataRow = dt1.Select("CalibrationTypeID = '" + Replace(calibrationID, "'", "''") + "' AND FactoryName = '" + Replace(facroryName, "'", "''") + "' AND OffsetByte = " + offsetByte.ToString + " AND Type = " + inType.ToString)

            ' Only the first match is kept, and with no match nothing is added, so Rows can be
            ' shorter than the other lists.
            If rows.Length > 0 Then m._lists.Rows.Add(rows(0))

            Dim ae As New List(Of ColumnValue)

            For Each c As DevComponents.DotNetBar.SuperGrid.GridColumn In e.PrimaryGrid.Columns
                Dim af As New ColumnValue()
                af.Key = c.Name
                af.Value = r.Cells(c.ColumnIndex).Value
                ae.Add(af)
            Next

            m._lists.Groups.Add(ae)
        End Sub

        Public Function ResolveDataTable(ByVal e As Object) As DataTable
            Dim m As DataTable = Nothing
            Dim o As BindingSource = e
            Dim r As Type = o.DataSource.GetType

            ' The exact type is compared, so a class derived from DataTable falls to the Else
            ' branch and Nothing is returned. A DataView yields its whole underlying table.
            If r Is GetType(DataView) Then
                Dim p As DataView = DirectCast(o.DataSource, DataView)
                m = p.Table
            ElseIf r Is GetType(DataTable) Then
                m = DirectCast(o.DataSource, DataTable)
            Else
                SuperDebugPrint("Unknown datasource type")
            End If

            Return m

        End Function

        '''''  Paste cells to datagridview  '''''
        Public Sub SaveDataGridView(ByVal e As String, ByVal m As DataGridView)

            Dim displayedRowIndexList As New CalibrationContext

            CaptureSelectionSnapshot(m, displayedRowIndexList)
            PushGridState(m)

            'Paste from list back to datagridview
            PasteRows(e, m, displayedRowIndexList)

            ApplyAndPopGridState(m)

        End Sub

        '''''  Paste cells to datagridview  '''''
        Public Sub SaveSuperGrid(ByVal e As String, ByVal m As DevComponents.DotNetBar.SuperGrid.SuperGridControl)

            Dim displayedRowIndexList As New CalibrationContext

            ' The context created above is replaced inside CollectSelectedRows, which is ByRef.
            CollectSelectedRows(m, displayedRowIndexList)
            PushSuperGridState(m)

            'Paste from list back to datagridview
            PasteRows(e, m, displayedRowIndexList)

            RestoreSuperGridState(m)

        End Sub

#End Region


    End Module
End Namespace
