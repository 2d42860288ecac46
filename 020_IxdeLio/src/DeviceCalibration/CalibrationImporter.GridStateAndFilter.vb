' Keeps several views of the device editor consistent: localized column captions, saved grid
' cursor and scroll positions, filtering and searching of the channel table, channel error and
' default-value display, scaled channel values, and snapshots of a grid selection for pasting.
' Grid positions are kept in the shared list ChannelRecords as CellRange entries whose Label is
' the grid's Name. A save must come before the matching restore, and a restore removes the entry
' it used. The filter and search code look at the same set of columns: those named VarNameL*,
' DescL*, FactoryName or ID.
Imports GallaNor
Imports LandaVik

Namespace DeviceCalibration
Partial Module CalibrationImporter

#Region "CalibrationValidation"
    ''' <summary>
    ''' Builds a column caption for TableName.ColName. Per-language columns are matched by suffix
    ''' index: for i = 2 the names tried are "VarNameL2" and "DescL2". Any other column falls back
    ''' to the "Fields" entry keyed "Table.Column".
    ''' </summary>
    Function LocalizeFieldLabel(ByVal TableName As String, ByVal ColName As String) As String
        For i = 0 To IxdeLio.Generico.SharedVars.extern_UltimoIndicelingua
            Dim xx As String = ""
            ' When translations are not collapsed, the language name is added in brackets so
            ' columns for different languages get different captions.
            If Not IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed Then
                xx = " (" & IxdeLio.Generico.SharedVars.LanguageNames(i) & ")"
            End If
            ' Str puts a leading space before a non-negative number, and Trim removes it so the
            ' name reads "VarNameL0" and not "VarNameL 0".
            Dim k As String = "VarNameL" & Trim(Str(i))
            If ColName = k Then
                Return ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID") & xx
            End If
            k = "DescL" & Trim(Str(i))
            If ColName = k Then
                Return ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DESCRIPTION") & xx
            End If
        Next
        ' Reached only when no language index produced a match.
        Return ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "Fields", TableName & "." & ColName)
    End Function
#End Region



#Region "Grid"

    ''' <summary>
    ''' Sends the control to the save routine for its grid type; a control of any other type is
    ''' ignored.
    ''' </summary>
    Public Sub SaveGridState(ByVal dgv As Object)
        If TypeOf dgv Is DataGridView Then
            PushGridState(dgv)
        ElseIf TypeOf dgv Is DevComponents.DotNetBar.SuperGrid.SuperGridControl Then
            PushSuperGridState(dgv)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new entry rather than replacing an old one, so repeated saves of one grid pile up and
    ''' each restore takes the newest.
    ''' </summary>
    Public Sub PushGridState(ByVal dgv As DataGridView)
        If dgv IsNot Nothing Then
            Dim Elem As New CellRange
            ' Whatever Reset leaves in the fields stays there for any part this method skips, for
            ' example when the grid has no rows or is hidden.
            Elem.Reset()
            Elem.Label = dgv.Name
            If dgv.Rows.Count > 0 Then
                ' StartRow and StartColumn hold the current cell; EndRow and EndColumn hold the
                ' top-left displayed cell; Status holds the horizontal scroll offset in pixels.
                If dgv.CurrentCell IsNot Nothing Then
                    Elem.StartRow = dgv.CurrentCell.RowIndex
                    Elem.StartColumn = dgv.CurrentCell.ColumnIndex
                End If
                ' Scroll data is saved only while the grid is visible.
                If dgv.Visible Then
                    If dgv.Rows.Count > 0 Then
                        ' Mono leaves FirstDisplayedCell Nothing until it is set: it is the first displayed row's and column's cell.
                        If dgv.FirstDisplayedCell Is Nothing Then dgv.FirstDisplayedCell = dgv.Rows(dgv.FirstDisplayedScrollingRowIndex).Cells(dgv.FirstDisplayedScrollingColumnIndex)
                        ' The first displayed cell is read after the Mono workaround above.
                        Elem.EndRow = dgv.FirstDisplayedCell.RowIndex
                        Elem.EndColumn = dgv.FirstDisplayedCell.ColumnIndex
                        Elem.Status = dgv.HorizontalScrollingOffset
                    End If
                End If
            End If
            ' The entry is added even when the grid is empty, so the later restore still finds it
            ' and removes it.
            ChannelRecords.Add(Elem)
        End If
    End Sub
    ''' <summary>
    ''' Has no body, so SuperGrid controls get no saved state.
    ''' </summary>
    Public Sub PushSuperGridState(ByVal dgv As DevComponents.DotNetBar.SuperGrid.SuperGridControl)

    End Sub

    ''' <summary>
    ''' Removes every existing entry for this grid and stores one fresh entry. That entry holds only
    ''' the scroll position, and its current-cell fields stay as Reset left them.
    ''' </summary>
    Public Sub ReplaceGridState(ByVal dgv As DataGridView)
        If dgv IsNot Nothing Then
            Dim Elem As New CellRange
            Elem.Reset()
            Elem.Label = dgv.Name
            If dgv.Visible Then
                If dgv.Rows.Count > 0 Then
                    Elem.EndRow = dgv.FirstDisplayedCell.RowIndex
                    Elem.EndColumn = dgv.FirstDisplayedCell.ColumnIndex
                    Elem.Status = dgv.HorizontalScrollingOffset
                End If
            End If
            ' Walks backward so that RemoveAt does not shift entries that have not yet been
            ' checked.
            For i As Integer = ChannelRecords.Count - 1 To 0 Step -1
                If ChannelRecords.Item(i).Label = dgv.Name Then
                    ChannelRecords.RemoveAt(i)
                End If
            Next
            ChannelRecords.Add(Elem)
        End If
    End Sub

    ''' <summary>
    ''' Sends the control to the restore routine for its grid type, matching SaveGridState.
    ''' </summary>
    Public Sub RestoreGridState(ByVal dgv As Object)
        If TypeOf dgv Is DataGridView Then
            ApplyAndPopGridState(dgv)
        ElseIf TypeOf dgv Is DevComponents.DotNetBar.SuperGrid.SuperGridControl Then
            RestoreSuperGridState(dgv)
        End If
    End Sub

    ''' <summary>
    ''' Restores the newest saved entry for this grid, then deletes it. Paired pushes and pops for
    ''' one grid therefore act as a stack.
    ''' </summary>
    Public Sub ApplyAndPopGridState(ByVal dgv As DataGridView)
        If dgv IsNot Nothing Then
            Dim Index As Integer = -1

            ' Searches from the end so that the most recently pushed entry wins.
            For i As Integer = ChannelRecords.Count - 1 To 0 Step -1
                If ChannelRecords.Item(i).Label = dgv.Name Then
                    Index = i
                    Exit For
                End If
            Next

            ' With no saved entry the grid is left untouched.
            If Index > -1 Then
                Dim rowIndex As Integer = ChannelRecords.Item(Index).StartRow
                Dim colIndex As Integer = ChannelRecords.Item(Index).StartColumn

                Dim firstRow As Integer = ChannelRecords.Item(Index).EndRow
                Dim firstCol As Integer = ChannelRecords.Item(Index).EndColumn

                Dim hOffset As Integer = ChannelRecords.Item(Index).Status
                If dgv.Rows.Count > 0 Then
                    ' Row indexes are clamped to the current row count, since rows may have been
                    ' deleted after the save. For example, a saved row of 10 in a grid that now
                    ' has 4 rows restores row 3.
                    If ChannelRecords.Item(Index).StartColumn >= 0 And ChannelRecords.Item(Index).StartColumn < dgv.Columns.Count Then
                        ' ripristino la cella
                        If rowIndex >= dgv.Rows.Count Then
                            rowIndex = dgv.Rows.Count - 1
                        End If
                        If rowIndex >= 0 Then
                            If dgv.Columns(colIndex).Visible Then
                                ' The flag is set to True while CurrentCell changes, and its
                                ' previous value, as returned by the call, is put back afterwards.
                                Dim recursivecell As Boolean = ExchangeFillingControlsFlag(True)
                                dgv.CurrentCell = dgv.Rows(rowIndex).Cells(colIndex)
                                ExchangeFillingControlsFlag(recursivecell)
                            End If
                        End If
                    End If

                    ' The top-left cell is checked column by column, the same way as the current
                    ' cell, before being applied.
                    If dgv.Visible Then
                        If firstRow >= dgv.Rows.Count Then
                            firstRow = dgv.Rows.Count - 1
                        End If
                        If firstRow >= 0 Then
                            If firstCol >= 0 AndAlso firstCol < dgv.Columns.Count AndAlso dgv.Columns(firstCol).Visible Then
                                dgv.FirstDisplayedCell = dgv.Rows(firstRow).Cells(firstCol)
                            End If
                        End If
                        ' A failure to set the horizontal offset is only logged, so the rest of
                        ' the restore still goes ahead.
                        Try
                            dgv.HorizontalScrollingOffset = hOffset
                        Catch ex As Exception
                            SuperDebugPrintError(ex.Message)
                        End Try
                    End If
                End If
                ' The entry is removed whenever it was found, even if the grid now has no rows and
                ' nothing was applied.
                ChannelRecords.RemoveAt(Index)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Has no body, so SuperGrid controls are not restored.
    ''' </summary>
    Public Sub RestoreSuperGridState(ByVal dgv As DevComponents.DotNetBar.SuperGrid.SuperGridControl)

    End Sub

    ''' <summary>
    ''' Restores only the scroll position and never the current cell, then deletes the entry.
    ''' </summary>
    Public Sub RestoreUnsavedGridState(ByVal dgv As DataGridView)
        If dgv IsNot Nothing Then
            Dim Index As Integer = -1
            ' Unlike ApplyAndPopGridState, this searches from the start and so takes the oldest
            ' entry for the grid.
            For i As Integer = 0 To ChannelRecords.Count - 1
                If ChannelRecords.Item(i).Label = dgv.Name Then
                    Index = i
                    Exit For
                End If
            Next

            If Index > -1 Then
                Dim firstRow As Integer = ChannelRecords.Item(Index).EndRow
                Dim firstCol As Integer = ChannelRecords.Item(Index).EndColumn
                Dim hOffset As Integer = ChannelRecords.Item(Index).Status
                If dgv.Visible Then
                    If firstRow >= dgv.Rows.Count Then
                        firstRow = dgv.Rows.Count - 1
                    End If
                    If firstRow >= 0 Then
                        If firstCol >= 0 AndAlso firstCol < dgv.Columns.Count AndAlso dgv.Columns(firstCol).Visible Then
                            dgv.FirstDisplayedCell = dgv.Rows(firstRow).Cells(firstCol)
                        End If
                    End If
                End If
                ' The offset is applied even when the grid is hidden; failures are logged.
                Try
                    dgv.HorizontalScrollingOffset = hOffset
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try
                ChannelRecords.RemoveAt(Index)
            End If
        End If
    End Sub

#End Region

#Region "Altro"

    ''' <summary>
    ''' The ASAP2 menu item is enabled only when there are no pending changes and both validation
    ''' results are True.
    ''' </summary>
    Public Sub UpdateAsap2MenuEnabled()
        If DeviceEditorHost.EditorStartup.CurrentDescriptor IsNot Nothing Then
            ' A change counts either through the device's own flag or through unsaved changes in
            ' its dataset.
            Dim ModExists As Boolean = (DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Or DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges) ' la nuova regola prevede che facendo delle modifiche sul carica canale, non è più possibile salvare il file
            ' When a CalibrationLimits table exists it must also have no rows. Without that table,
            ' the row condition is dropped.
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationLimits") Then
                DeviceEditorHost.EditorStartup.CurrentDescriptor.ASAP2ToolStripMenuItem.Enabled = (DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Rows.Count = 0) And (Not ModExists) And DeviceContext.ActiveDevice.CurrentDevice.Calibrations_ValidationResult And DeviceContext.ActiveDevice.CurrentDevice.ChannelsValidationResult
            Else
                DeviceEditorHost.EditorStartup.CurrentDescriptor.ASAP2ToolStripMenuItem.Enabled = Not ModExists And DeviceContext.ActiveDevice.CurrentDevice.Calibrations_ValidationResult And DeviceContext.ActiveDevice.CurrentDevice.ChannelsValidationResult
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters the table's DefaultView by the typed text across the visible searchable SuperGrid
    ''' columns, shows the result through the editor's values source, and always returns 0. A red
    ''' text box means the text could not be used as a filter.
    ''' </summary>
    Public Function FilterTableByText(ByVal txti As ToolStripTextBox, ByVal dTb As DataTable, ByVal StartFilter As String, ByVal superg4 As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal lbl As Control) As Integer
        Dim t = txti.Text.Trim
        ' Escapes brackets for a DataView LIKE pattern. "[" first becomes a placeholder so that
        ' the "[" added by the "]" escape is not escaped again. Example: a[b] becomes a[[]b[]].
        t = t.Replace("[", "\x01")
        t = t.Replace("]", "[]]")
        t = t.Replace("\x01", "[[]")
        ' Empty text restores the starting filter alone.
        If t.Trim = "" Then
            dTb.DefaultView.RowFilter = StartFilter
            txti.BackColor = SystemColors.Window
        ElseIf t.Contains("'") Or t.Contains(Virgolette) Then
            dTb.DefaultView.RowFilter = StartFilter
            txti.BackColor = Color.Red
        Else
            ' Produces StartFilter AND ((col1 LIKE 'text') OR (col2 LIKE 'text')). No wildcards
            ' are added, so partial matches need wildcards typed by the user.
            Dim [cStr] As String = StartFilter
            If [cStr] <> "" Then [cStr] &= " AND "
            [cStr] &= " ("
            Dim j As Integer = 0
            For Each col In superg4.PrimaryGrid.Columns
                If CType(col, DevComponents.DotNetBar.SuperGrid.GridColumn).Visible Then
                    Dim c As String = CType(col, DevComponents.DotNetBar.SuperGrid.GridColumn).DataPropertyName
                    ' Same column set as NavigateToMatchingRow.
                    If c.StartsWith("VarNameL") Or c.StartsWith("DescL") Or c = "FactoryName" Or c = "ID" Then
                        If j > 0 Then [cStr] &= " OR "
                        [cStr] &= "(" & c & " LIKE '" & t & "')"
                        j += 1
                    End If
                End If
            Next
            [cStr] &= ")"
            Try
                dTb.DefaultView.RowFilter = [cStr]
                txti.BackColor = SystemColors.Window
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
                [cStr] = StartFilter
                If [cStr] <> "" Then [cStr] &= " AND "
                [cStr] &= " ("
                j = 0
                For Each col In superg4.PrimaryGrid.Columns
                    If CType(col, DevComponents.DotNetBar.SuperGrid.GridColumn).Visible Then
                        Dim c As String = CType(col, DevComponents.DotNetBar.SuperGrid.GridColumn).DataPropertyName
                        If c.StartsWith("VarNameL") Or c.StartsWith("DescL") Or c = "FactoryName" Or c = "ID" Then
                            If j > 0 Then [cStr] &= " OR "
                            [cStr] &= "(" & c & " LIKE '_NO_VALID_INPUT_')"
                            j += 1
                        End If
                    End If
                Next
                [cStr] &= ")"
                Try
                    dTb.DefaultView.RowFilter = [cStr]
                Catch exi As Exception
                    dTb.DefaultView.RowFilter = StartFilter
                End Try
                txti.BackColor = Color.Red
            End Try
        End If
        ' A new BindingSource over the filtered view is handed to the editor, which picks up the
        ' new row set.
        Dim bs As New BindingSource
        bs.DataSource = dTb.DefaultView
        DeviceEditorHost.EditorStartup.CurrentDescriptor.SetValuesSource(bs)
        ' The label is shown only when the filtered view has rows.
        lbl.Visible = (DeviceEditorHost.EditorStartup.CurrentDescriptor.GetValuesSource().List.Count > 0)
        Return 0
    End Function

    ''' <summary>
    ''' Moves the navigator to the next row whose searchable columns match FilterString as a Like
    ''' pattern. The search wraps to the top, and the position stays put when nothing matches.
    ''' </summary>
    Public Sub NavigateToMatchingRow(ByVal FilterString As String, ByVal BindingNavigator2 As BindingNavigator)
        ' cerco la riga più vicina fra quelle visibili

        Dim ListCols() As String = {}
        Dim ActualIndex = BindingNavigator2.BindingSource.Position

        Dim startpos As Integer = ActualIndex

        ' ToTable copies the view in its current order and filter, so row indexes here match
        ' BindingSource positions.
        Dim dTab As DataTable = CType(BindingNavigator2.BindingSource.DataSource, DataView).ToTable()
        For Each dc As DataColumn In dTab.Columns
            If dc.ColumnName.StartsWith("VarNameL") Or dc.ColumnName.StartsWith("DescL") Or dc.ColumnName = "FactoryName" Or dc.ColumnName = "ID" Then
                ' ListCols starts empty with UBound -1, so the first ReDim makes it (0 To 0). With
                ' no matching columns, the inner loops never run.
                ReDim Preserve ListCols(0 To UBound(ListCols) + 1)
                ListCols(UBound(ListCols)) = dc.ColumnName
            End If
        Next

        ' The pattern and each cell value are both uppercased, so the comparison ignores case.
        FilterString = EscapeLikePattern(UCase$(Trim$(FilterString)))

        ' The first pass runs from the row after the current one to the end. The second pass
        ' starts at row 0 and includes the current row, so it is tried last.
        For ActualIndex = startpos + 1 To dTab.Rows.Count - 1
            For i = 0 To UBound(ListCols)
                Dim d = UCase(CStr(dTab.Rows(ActualIndex)(ListCols(i))))
                If d Like FilterString Then
                    BindingNavigator2.BindingSource.Position = ActualIndex
                    Exit Sub
                End If
            Next i
        Next
        ' se non trovo n'è prima, a partire dal primo
        For ActualIndex = 0 To startpos
            For i = 0 To UBound(ListCols)
                Dim d = UCase(CStr(dTab.Rows(ActualIndex)(ListCols(i))))
                If d Like FilterString Then
                    BindingNavigator2.BindingSource.Position = ActualIndex
                    Exit Sub
                End If
            Next i
        Next
        ' No match: the original position is set again.
        BindingNavigator2.BindingSource.Position = startpos
    End Sub
#End Region

#Region "Layer ELF Module"
    ''' <summary>
    ''' Sets or clears error marker 32 on the channels bar. Only ELF-oriented devices can be marked:
    ''' level 0 flags a signed non-float channel, level 1 flags an unsigned channel, and any other
    ''' level clears the marker.
    ''' </summary>
    Public Sub SetChannelErrorState(ByVal level As Integer)
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            Select Case level
                Case 0
                    If IsCurrentChannelSigned() And Not IsCurrentChannelFloat() Then
                        DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(32, True)
                    Else
                        DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(32, False)
                    End If
                Case 1
                    If Not IsCurrentChannelSigned() Then
                        DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(32, True)
                    Else
                        DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(32, False)
                    End If
                Case Else
                    DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(32, False)
            End Select
        Else
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(32, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows the default value typed for the current channel, scaled into engineering units, on
    ''' item 23 of the channels bar together with the graph limits. For non-float channels it also
    ''' colours the text box red when the raw value does not fit in NByte bytes.
    ''' </summary>
    Public Sub RefreshChannelDefaults()
        Dim drCanale As DataRow = GetCurrentChannelRow()
        If drCanale Is Nothing Then Exit Sub
        Try
            ' Any conversion or update error here is only logged, and the range check below still
            ' runs.
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeItem(23,
                                                Nothing,
                                                FormatScaledChannelValue(ValTollerante_BinEsaDecSeparatori(DeviceEditorControlRegistry.ControlRegistry.GetChannels().CanDatiDefault.Text), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, drCanale),
                                                Nothing, Nothing, Nothing, Nothing, Nothing, CType(drCanale("MinGraph"), Double), CType(drCanale("MaxGraph"), Double), Nothing)


        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
        ' Range check example: NByte 2 allows 0 to 2^16-1 = 65535, so -1 or 70000 turns red. Text
        ' that does not parse as Long is logged and the colour is left as it was.
        If Not IsCurrentChannelFloat() Then
            Try
                Dim ValCab As Long = CType(DeviceEditorControlRegistry.ControlRegistry.GetChannels().CanDatiDefault.Text, Long)
                Dim NBytePar As Integer = CType(drCanale("NByte"), Integer)
                If (ValCab < 0) Or (ValCab > 2 ^ (NBytePar * 8) - 1) Then
                    DeviceEditorControlRegistry.ControlRegistry.GetChannels().CanDatiDefault.BackColor = Color.Red
                Else
                    DeviceEditorControlRegistry.ControlRegistry.GetChannels().CanDatiDefault.BackColor = Color.White
                End If
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Converts a raw channel value to engineering units using the channel's scaling row and byte
    ''' count, and returns it as text. The numeric result also goes out through the optional ByRef
    ''' argument.
    ''' </summary>
    Public Function FormatScaledChannelValue(ValCanElf As Double,
                                         ByVal DeviceDataSet As DataSet,
                                         ByVal drCanale As DataRow,
                                         Optional ByRef ValofChanScaledInEngUnits As Double = 0) As String
        Dim XcString As String = ""
        ' The output is reset first, so on any exception it stays 0 and the returned text stays
        ' empty.
        ValofChanScaledInEngUnits = 0
        Try
            Dim scaler As New ScaleConverter
            GetScalingParameters(drCanale, DeviceDataSet.Tables("CalibrationScalings"), "Channel_ScalingID", scaler)

            Dim IDSENSOR As Integer = CType(drCanale("NByte"), Integer)

            Dim XXType As Integer = CType(drCanale("Type"), Integer)

            ' Type is divided by 256 dropping the remainder, keeps its low 8 bits and is scaled back. For
            ' example, Type 259 gives 1, then 256, and is handled as SIGNED.
            XXType = ((CType(XXType \ 256, Integer) And 255)) * 256

            Dim ELFVarTypeInteger As Byte
            ' ELFVarType is read only for ELF-oriented devices whose table has that column;
            ' otherwise 0 is used.
            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And drCanale.Table.Columns.Contains("ELFVarType") Then
                ELFVarTypeInteger = CType(drCanale("ELFVarType"), Byte)
            Else
                ELFVarTypeInteger = 0
            End If

            ' Unsigned and signed channels first pass the raw value through ForcePositive with the
            ' byte count and the sign flag, then through binary-to-engineering scaling. An
            ' unsigned channel whose ELFVarType is 3 instead goes straight through
            ' IngOrigToScaledIng_X_Single.
            Select Case XXType
                Case 0 ' "UNSIGNED"
                    If ELFVarTypeInteger = 3 Then
                        ValofChanScaledInEngUnits = scaler.IngOrigToScaledIng_X_Single(ValCanElf)
                        XcString = NUM_to_STRINGA_decimali_significativi(ValofChanScaledInEngUnits)
                    Else
                        ValofChanScaledInEngUnits = scaler.BintoingDouble_X(ForcePositive(ValCanElf, IDSENSOR, False), IDSENSOR, False)
                        XcString = NUM_to_STRINGA_decimali_significativi(ValofChanScaledInEngUnits)
                    End If
                Case 256 ' "SIGNED"
                    ValofChanScaledInEngUnits = scaler.BintoingDouble_X(ForcePositive(ValCanElf, IDSENSOR, True), IDSENSOR, True)
                    XcString = NUM_to_STRINGA_decimali_significativi(ValofChanScaledInEngUnits)

                Case Else ' non ci dovrebbero andare

                    ' Any other type is returned unscaled.
                    ValofChanScaledInEngUnits = ValCanElf
                    XcString = NUM_to_STRINGA_decimali_significativi(ValofChanScaledInEngUnits)
            End Select

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try

        Return XcString

    End Function
#End Region

#Region "Paste in Grid"
    ''' <summary>
    ''' Replaces the caller's context with a new snapshot: every grid column's name and index, plus
    ''' one entry per selected row. The row lists run in parallel, so position k in each list refers
    ''' to the same row.
    ''' </summary>
    Public Sub CaptureSelectionSnapshot(ByVal dgv As DataGridView, ByRef pasteCellData As CalibrationContext)

        ' Because the argument is ByRef, any earlier context held by the caller is discarded.
        pasteCellData = New CalibrationContext

        'colonne della griglia
        For Each co As DataGridViewColumn In dgv.Columns
            pasteCellData._names.Add(co.Name)
            pasteCellData._indexes.Add(co.Index)
        Next

        ' With no selection, only the column lists are filled.
        If dgv.SelectedCells.Count = 0 Then Exit Sub

        'riempo gli array 
        For i As Integer = 0 To dgv.SelectedCells.Count - 1
            ' Several selected cells on one row give a single entry. Entries follow SelectedCells
            ' order, not row order.
            If Not pasteCellData._lists.Indexes.Contains(dgv.SelectedCells(i).RowIndex) Then
                Dim ri = dgv.SelectedCells(i).RowIndex
                pasteCellData._lists.Indexes.Add(ri)
                ' salvo il nome della variabile associata alla riga
                Dim vName As String = CType(dgv.Rows(ri).Cells("FactoryName").Value, String)
                pasteCellData._lists.Names.Add(vName)
                ' salvo l'offsetbit e il tipo
                Dim OffsetBit As Integer = CType(dgv.Rows(ri).Cells("OffsetByte").Value, Integer)
                ' The OffsetByte cell is stored in Addresses and the Type cell in Offsets.
                pasteCellData._lists.Addresses.Add(OffsetBit)
                Dim type As Integer = CType(dgv.Rows(ri).Cells("Type").Value, Integer)
                pasteCellData._lists.Offsets.Add(type)
                ' crea il datarowcanelf
                Dim drCanelf As DataRow = CType(CType(dgv.Rows(ri).DataBoundItem, DataRowView).Row, DataRow)
                ' The underlying DataRow is stored, so the grid's row must be bound through a
                ' DataRowView.
                pasteCellData._lists.Rows.Add(drCanelf)
                ' aggiundo la lista dei dati associati alle colonne
                Dim ListaCanali As New List(Of ColumnValue)
                ' Every column's value is captured for the row, not just the selected cells, keyed
                ' by column name.
                For Each co As DataGridViewColumn In dgv.Columns
                    Dim e As New ColumnValue
                    e.Key = co.Name

                    e.Value = dgv.Rows(ri).Cells(co.Index).Value

                    ListaCanali.Add(e)

                Next
                pasteCellData._lists.Groups.Add(ListaCanali)
            End If
        Next

    End Sub
#End Region


End Module
End Namespace
