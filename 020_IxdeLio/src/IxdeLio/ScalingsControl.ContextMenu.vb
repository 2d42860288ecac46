' Right-clicking the grid of objects linked to the current scaling opens a menu listing the other
' scaling IDs, and choosing one moves each selected linked object from the current scaling to the
' chosen one. ShowScalingContextMenu fills ContextMenuStrip1 with a submenu whose items all share
' Spostainscalatura_Click as their handler, so the clicked item's text carries the target ID. The
' handler takes the current scaling from ScalingsNavigator's binding source and rewrites the
' matching scaling-ID column in calibration, channel or virtual-channel rows of the device data
' set. For each edited row it recalculates derived limits and sets the device change flag, then it
' refreshes the linked list and the importer's change state.
Imports LandaVik.ECxToString
Imports ECTDbClassLibrary.Port
Imports ECTDbClassLibrary.IOForm
Imports ECTDbClassLibrary.IOFormTable.IOFormTables
Imports ECTDbClassLibrary.IOFormTable.Questions.Question
Imports ECTDbClassLibrary.ECTDevice.DialogSettings
Imports ECTDbClassLibrary.CalibrationTableAttachement.CalibrationTableAttachements
Imports ECTDbClassLibrary.CalibrationTableAttachement.CalibrationTableAttachement
Imports ECTDbClassLibrary.CalibrationTable.CalibrationTables
Imports ECTDbClassLibrary.CalibrationTable.Calibrations
Imports ECTDbClassLibrary.CalibrationVariable.Scalings
Imports ECTDbClassLibrary.CalibrationVariable.CalibrationVariables
Imports ECTDbClassLibrary.Dimension.Dimension
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary.Errors
Imports ECTAsap2NormaClass.ASAP2RelatedValuesClass
Imports LandaVik.StringModule
Imports TelvaVik
Imports ECTDbClassLibrary.Condition.Conditions
Imports GallaNor.FileRelated
Imports IxneLor
Imports IxneLor.ListFunc
Imports IxneLor.Constants
Imports IxneLor.DataTables
Imports IxneLor.ECTNumericParsers
Imports GallaNor.Strings
Imports ECTDbClassLibrary.EnumerationsConversionTable.EnumerationConversionTables
Imports ECTDbClassLibrary.EnumerationsConversionTable.EnumerationConversionTable

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits UserControl

#Region "CopyMoveScalingInto"

    ''' <summary>
    ''' The menu opens only for the right button, and only when scalings are bound, the navigator
    ''' and its binding source exist, and at least one grid cell is selected; in any other case
    ''' nothing is shown.
    ''' </summary>
    Private Sub ShowScalingContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ScalingRelatedObjectsList.MouseDown
        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Right
                If DeviceEditorControlRegistry.ControlRegistry.EditorFlagScalingsBound Then
                    If Me.ScalingsNavigator IsNot Nothing Then
                        If Me.ScalingsNavigator.BindingSource IsNot Nothing Then
                            If ScalingRelatedObjectsList.SelectedCells.Count > 0 Then

                                ' Clearing first keeps items from an earlier right-click from
                                ' piling up in the shared strip.
                                ContextMenuStrip1.Items.Clear()
                                ' The caption is a localized database menu entry looked up by form
                                ' name and key.
                                Dim OpeningLItem As New ToolStripMenuItem(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "MENU_MOVEITEMTOSCALING", Nothing))
                                ContextMenuStrip1.Items.Add(OpeningLItem)

                                ' The binding source's current row is the scaling being edited,
                                ' and its ID is left out of the submenu so an object cannot be
                                ' moved onto the scaling it already uses.
                                Dim dRowView As DataRowView = DirectCast(ScalingsNavigator.BindingSource.Current, DataRowView)
                                Dim CurrentRow As DataRow = dRowView.Row
                                Dim ID As String = CurrentRow.Item("ID")

                                Dim i As Integer
                                ' For example, with scalings A, B and C and B current, the submenu
                                ' lists A and C, in table row order.
                                For i = 0 To DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows.Count - 1 Step 1

                                    Dim newNameBytest As String
                                    newNameBytest = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows(i).Item("ID")
                                    If newNameBytest <> ID Then
                                        ' The item text is the target ID itself, which the click
                                        ' handler reads back through sender.
                                        OpeningLItem.DropDownItems.Add(newNameBytest, Nothing, AddressOf Spostainscalatura_Click)
                                    End If

                                Next

                                ' The menu appears at the click point, in coordinates relative to
                                ' the grid that raised the event.
                                ContextMenuStrip1.Show(DirectCast(sender, Control), e.X, e.Y)

                            End If
                        End If
                    End If
                End If
        End Select
    End Sub

    Public Sub Spostainscalatura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim newScalingId As String
        newScalingId = DirectCast(sender, ToolStripMenuItem).Text

        ' An item with empty text changes nothing.
        If newScalingId = "" Then Exit Sub

        Dim pos As Integer
        Try
            ' If the position cannot be read, the handler exits without changing any row.
            pos = ScalingsNavigator.BindingSource.Position
        Catch
            Exit Sub
        End Try

        Dim oldScalingId As String
        ' The old ID comes from the same row the menu excluded, so old and new IDs always differ.
        oldScalingId = DirectCast(ScalingsNavigator.BindingSource.List(pos), DataRowView).Row.Item("ID").ToString

        Dim drs() As DataRow
        Dim dr As DataRow
        Dim tb As DataTable
        ' The loop runs over selected cells, not rows, so a row with several selected cells is
        ' visited more than once. Later visits find nothing because the first visit already
        ' replaced the old ID.
        For Each cell As DataGridViewCell In ScalingRelatedObjectsList.SelectedCells
            Dim rowIndex As Integer = cell.RowIndex

            Dim factoryName, tableName, ScalingIndexName As String
            Dim offsetByte As Integer

            ' The grid's FactoryName, TableName, Descriptor and Offset cells locate the data-set
            ' row that references the old scaling.
            factoryName = ScalingRelatedObjectsList.Rows(rowIndex).Cells("FactoryName").Value.ToString()
            tableName = ScalingRelatedObjectsList.Rows(rowIndex).Cells("TableName").Value.ToString()
            ScalingIndexName = ScalingRelatedObjectsList.Rows(rowIndex).Cells("Descriptor").Value.ToString() ' sarebbe "caltypeDescriptor", la chiave della tabella di calibrazione
            offsetByte = ScalingRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value


            ' Any table whose name contains "Calibration" is treated as a calibration table. A
            ' cell from a table that matches none of the three branches changes nothing.
            If tableName.Contains("Calibration") Then
                Dim DimensionIndex As Integer
                DimensionIndex = ScalingRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndex").Value

                tb = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName)

                ' DimensionIndex selects the column holding the scaling: -1 or 0 for the value
                ' column, 1 to 3 for the breakpoint axes. Any other index edits nothing.
                Select Case DimensionIndex
                    Case -1, 0


                        ' A missing column skips the cell, so tables without this dimension are
                        ' left alone.
                        If tb.Columns.Contains("Var_ScalingID") Then
                            ' With offset 12, type T and old scaling S1, the filter reads
                            ' "OffsetByte = 12 AND CalibrationTypeID = 'T' AND Var_ScalingID =
                            ' 'S1'".
                            drs = tb.Select("OffsetByte = " & offsetByte & " AND CalibrationTypeID = '" & ScalingIndexName & "' AND Var_ScalingID = '" & oldScalingId & "'")
                            For Each dr In drs
                                ' The scaling ID is checked again on the row itself before the
                                ' edit, as a guard on top of the Select filter.
                                If StringaNonNull(dr, "Var_ScalingID") = oldScalingId Then
                                    dr.BeginEdit()
                                    dr.Item("Var_ScalingID") = newScalingId
                                    dr.EndEdit()
                                    ' Representation and limits depend on the scaling, so they are
                                    ' recomputed after the ID changes, and then the device is
                                    ' marked as modified.
                                    DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(dr)
                                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                    ' Breakpoint axes 1 to 3 follow the value case, each on its own BreakPoint
                    ' column.
                    Case 1
                        If tb.Columns.Contains("BreakPoint1_ScalingID") Then
                            drs = tb.Select("OffsetByte = " & offsetByte & " AND CalibrationTypeID = '" & ScalingIndexName & "' AND BreakPoint1_ScalingID = '" & oldScalingId & "'")
                            For Each dr In drs
                                If StringaNonNull(dr, "BreakPoint1_ScalingID") = oldScalingId Then
                                    dr.BeginEdit()
                                    dr.Item("BreakPoint1_ScalingID") = newScalingId
                                    dr.EndEdit()
                                    DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(dr)
                                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                    Case 2
                        If tb.Columns.Contains("BreakPoint2_ScalingID") Then
                            drs = tb.Select("OffsetByte = " & offsetByte & " AND CalibrationTypeID = '" & ScalingIndexName & "' AND BreakPoint2_ScalingID = '" & oldScalingId & "'")
                            For Each dr In drs
                                If StringaNonNull(dr, "BreakPoint2_ScalingID") = oldScalingId Then
                                    dr.BeginEdit()
                                    dr.Item("BreakPoint2_ScalingID") = newScalingId
                                    dr.EndEdit()
                                    DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(dr)
                                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                    Case 3
                        If tb.Columns.Contains("BreakPoint3_ScalingID") Then
                            drs = tb.Select("OffsetByte = " & offsetByte & " AND CalibrationTypeID = '" & ScalingIndexName & "' AND BreakPoint3_ScalingID = '" & oldScalingId & "'")
                            For Each dr In drs
                                If StringaNonNull(dr, "BreakPoint3_ScalingID") = oldScalingId Then
                                    dr.BeginEdit()
                                    dr.Item("BreakPoint3_ScalingID") = newScalingId
                                    dr.EndEdit()
                                    DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(dr)
                                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                End Select

            ElseIf tableName = "Channels" Then
                ' Channels are matched by their TabAdr column against the grid's Offset value.
                tb = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
                drs = tb.Select("TabAdr = " & offsetByte & " AND Channel_ScalingID = '" & oldScalingId & "'")
                For Each dr In drs
                    If StringaNonNull(dr, "Channel_ScalingID") = oldScalingId Then
                        dr.BeginEdit()
                        dr.Item("Channel_ScalingID") = newScalingId
                        dr.EndEdit()
                        ' The channel's minimum and maximum are recalculated against the whole
                        ' device data set after its scaling changes.
                        DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(True, dr, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, False)
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    End If
                Next
            ElseIf tableName = "VirtualChannels" Then
                ' Doubling single quotes in the factory name keeps the filter expression valid
                ' when the name contains an apostrophe.
                Dim tb1 As DataTable = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels")
                ' Virtual channels are matched on FactoryName together with the old scaling ID.
                Dim drs1() As DataRow = tb1.Select("FactoryName = '" & factoryName.Replace("'", "''") & "' AND VirtualChannel_ScalingID = '" & oldScalingId & "'")
                For Each dr1 In drs1
                    If StringaNonNull(dr1, "VirtualChannel_ScalingID") = oldScalingId Then
                        dr1.BeginEdit()
                        dr1.Item("VirtualChannel_ScalingID") = newScalingId
                        dr1.EndEdit()
                        ' Virtual channels get the same limit recalculation as physical channels,
                        ' through their own routine.
                        DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanaleVirtuale(True, dr1, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, False)
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    End If
                Next
            End If

        Next


        ' The linked-objects list is rebuilt once after all edits, so moved objects drop out of
        ' the current scaling's list.
        AggiornaListaScalingCollegati()

        ' The importer's change flag and views are refreshed once, after all the selected rows
        ' have been rewritten.
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

    End Sub

#End Region

End Class
End Namespace
