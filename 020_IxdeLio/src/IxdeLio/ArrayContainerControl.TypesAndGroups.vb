' Edits the array records of one calibration kind: one, two or three breakpoint axes, with or
' without a value band. `_arrayKind` is set once through `SetTipoArray`, which picks the table
' name and tab pages. Later, the type-change and validation handlers branch on it to decide which
' breakpoint axes or loaders to run. Every editing handler returns at once when `ShowDetails` is
' set. Each one also brackets its row edits with `DisabilitaEventiRowChanged_DataGridArray` and
' `RestoreSuperGridState` on `ARRAY_ALL`. `TypeIDList` and `TypeNameList` are parallel lists and
' must stay aligned by index for the two lookups to agree.
Imports DevComponents.Editors
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Scans `TypeIDList` from index 0 and returns the `TypeNameList` entry at the first matching
    ''' index. If no ID matches or the list is empty, it returns "".
    ''' </summary>
    Private Function GetTypeNameById(ByVal ID As Integer) As String
        Dim Tipo As String = ""
        Dim i As Integer = 0
        While i <= (TypeIDList.Count - 1)
            If TypeIDList.Item(i) = ID Then
                Tipo = TypeNameList.Item(i)
                Exit While
            End If
            i = i + 1
        End While
        GetTypeNameById = Tipo
    End Function

    ''' <summary>
    ''' Reverse of `GetTypeNameById`: the first equal name wins, and 0 is returned when nothing
    ''' matches. For example, with `TypeIDList` {5, 7} and `TypeNameList` {"A", "B"}, "B" is found
    ''' at index 1 and yields 7.
    ''' </summary>
    Private Function GetTypeIdByName(ByVal Tipo As String) As Integer
        Dim Id As Integer = 0
        Dim i As Integer = 0
        While i <= (TypeNameList.Count - 1)
            If TypeNameList.Item(i) = Tipo Then
                Id = TypeIDList.Item(i)
                Exit While
            End If
            i = i + 1
        End While
        GetTypeIdByName = Id
    End Function

#Region "Dichiarazioni Variabili"
#End Region

    ''' <summary>
    ''' Each kind keeps the tab pages for its own bands and removes the rest. Kind 0 drops
    ''' `ValueBand`, `Bp2Band` and `Bp3Band`; kind 1 drops `Bp2Band` and `Bp3Band`; kind 2 drops
    ''' only `Bp3Band`; kind 3 keeps all of them. Any other value leaves `NomeTabella` and the tabs
    ''' untouched.
    ''' </summary>
    Public Sub SetTipoArray(ByVal tipo As Byte)
        _arrayKind = tipo
        Select Case _arrayKind
            Case 0
                NomeTabella = "CalibrationSharedAxes"
                ArrayTabControl.Tabs.Remove(ArrayTabControl.Tabs("ValueBand"))
                ArrayTabControl.Tabs.Remove(ArrayTabControl.Tabs("Bp2Band"))
                ArrayTabControl.Tabs.Remove(ArrayTabControl.Tabs("Bp3Band"))
            Case 1
                NomeTabella = "CalibrationCurves"
                ArrayTabControl.Tabs.Remove(ArrayTabControl.Tabs("Bp2Band"))
                ArrayTabControl.Tabs.Remove(ArrayTabControl.Tabs("Bp3Band"))
            Case 2
                NomeTabella = "CalibrationMaps"
                ArrayTabControl.Tabs.Remove(ArrayTabControl.Tabs("Bp3Band"))
            Case 3
                NomeTabella = "CalibrationCuboids"
        End Select
    End Sub

    ''' <summary>
    ''' Runs only when the navigator is initialised and the new code is positive. It works on the
    ''' row at the binding source's current position, and re-selecting the row's existing type does
    ''' nothing. `TYPES_Code` is passed `ByRef` but is only read.
    ''' </summary>
    Public Sub TYPES_LIST_SelectedIndexChanged_Code(ByRef TYPES_Code As Integer)
        If DeviceCalibration.CalibrationImporter.ShowDetails = True Then
            Exit Sub
        End If
        If Me.Navigator_inizializzato = True Then

            If TYPES_Code > 0 Then
                ' The cast assumes the binding source's list holds `DataRowView` items, as a
                ' `DataTable`-backed source does.
                Dim drv As DataRowView = DirectCast(Me.MyNavigator.BindingSource.List.Item(Me.MyNavigator.BindingSource.Position), DataRowView)
                Dim NewRow As DataRow = drv.Row

                If CInt(NewRow.Item("Type")) <> TYPES_Code Then
                    ' Grid row-changed handling is switched off before the row is put into edit.
                    ' `RestoreSuperGridState` near the end switches it back after `EndEdit`.
                    DeviceCalibration.CalibrationImporter.DisabilitaEventiRowChanged_DataGridArray(Me.ARRAY_ALL)
                    NewRow.BeginEdit()
                    NewRow.Item("Type") = TYPES_Code


                    ' Each kind refreshes exactly as many breakpoint axes as it has bands. Kinds 0
                    ' and 1 refresh Bp1, kind 2 refreshes Bp1 and Bp2, and kind 3 refreshes Bp1 to
                    ' Bp3. For each axis, the editable-variable update, scaling row and formula
                    ' state are applied in that order. The prefix passed always matches the axis
                    ' number.
                    Select Case _arrayKind
                        Case 0
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1(), "BreakPoint1_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesBp1())
                        Case 1
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1(), "BreakPoint1_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetCurvesBp1())
                        Case 2
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1(), "BreakPoint1_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp1())
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2(), "BreakPoint2_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetMapsBp2())
                        Case 3
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1(), "BreakPoint1_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp1())
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2(), "BreakPoint2_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp2())
                            AggiornaVariabiliModificabiliBpArray(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3(), "BreakPoint3_")
                            DeviceCalibration.CalibrationImporter.ConfigureBreakPointScalingRow(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3())
                            DeviceCalibration.CalibrationImporter.UpdateBreakpointFormulaState(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsBp3())
                    End Select

                    ' These steps run while the row is still in edit. Min/max and representation
                    ' are recalculated on the edited row, and the record's data is reloaded before
                    ' `EndEdit` commits it.
                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                    RicalcolaSize()
                    DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(NewRow)
                    LoadDataOfCurrentCalibrationArrayRecord()
                    NewRow.EndEdit()

                    DeviceCalibration.CalibrationImporter.RestoreSuperGridState(Me.ARRAY_ALL)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlinks the group under the first selected cell. It passes "" as the group to add and that
    ''' row's `ID` as the group to remove. Nothing happens when `Groups` is empty or has no selected
    ''' cell.
    ''' </summary>
    Private Sub eliminaLinkAGruppo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles eliminaLinkAGruppo.Click
        If DeviceCalibration.CalibrationImporter.ShowDetails = True Then
            Exit Sub
        End If
        If Groups.Rows.Count > 0 Then
            If Groups.SelectedCells.Count > 0 Then
                DeviceCalibration.CalibrationImporter.DisabilitaEventiRowChanged_DataGridArray(Me.ARRAY_ALL)
                DeviceCalibration.CalibrationImporter.UpdateGroupIdFromGrid(Me.MyNavigator, Groups, "", CStr(Groups.Rows(Groups.SelectedCells(0).RowIndex).Cells("ID").Value))
                ' After the grid update, the remove button is enabled only if some row of `Groups`
                ' is still selected.
                eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
                DeviceCalibration.CalibrationImporter.RestoreSuperGridState(Me.ARRAY_ALL)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Links the single selected available group to the current record. It needs a non-empty
    ''' navigator list and exactly one selected row in `AvailableGroups`.
    ''' </summary>
    Private Sub AggiungiLinkAGruppo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AggiungiLinkAGruppo.Click
        If DeviceCalibration.CalibrationImporter.ShowDetails = True Then
            Exit Sub
        End If
        If Me.MyNavigator.BindingSource.List.Count > 0 Then
            If AvailableGroups.Rows.Count > 0 Then
                If AvailableGroups.SelectedRows.Count = 1 Then
                    Dim CalId As String = CStr(AvailableGroups.SelectedRows.Item(0).Cells("ID").Value)
                    Dim LinkFound As Boolean
                    Dim i As Integer = 0
                    ' Linear scan that stops at the first `ID` already in `Groups` with the same
                    ' text, so an already linked group is never added twice.
                    While i <= (Groups.Rows.Count - 1)
                        If CStr(Groups.Rows(i).Cells("ID").Value) = CalId Then
                            LinkFound = True
                            Exit While
                        End If
                        i = i + 1
                    End While
                    ' The group `ID` goes in the add position with an empty remove value,
                    ' mirroring the call in `eliminaLinkAGruppo_Click`.
                    If LinkFound = False Then
                        DeviceCalibration.CalibrationImporter.DisabilitaEventiRowChanged_DataGridArray(Me.ARRAY_ALL)
                        DeviceCalibration.CalibrationImporter.UpdateGroupIdFromGrid(Me.MyNavigator, Groups, CalId, "")
                        eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
                        DeviceCalibration.CalibrationImporter.RestoreSuperGridState(Me.ARRAY_ALL)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches on the session-wide automatic validation flag, then reloads the grid for the
    ''' current kind.
    ''' </summary>
    Private Sub Validazione_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Validazione.Click
        If DeviceCalibration.CalibrationImporter.ShowDetails = True Then
            Exit Sub
        End If

        ' The flag is only ever set here, never cleared. The descriptor's checkbox is updated only
        ' on the transition from off to on.
        If Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = False Then
            Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
            DeviceEditorHost.EditorStartup.CurrentDescriptor.AutomaticValidationIsEnabledDuringCurrentSession.Checked = Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        End If

        ' Each branch reloads `ARRAY_ALL` through the loader for this kind's table, then reloads
        ' the current record. A kind outside 0 to 3 reloads nothing.
        Select Case _arrayKind
            Case 0
                DeviceCalibration.CalibrationImporter.LoadCalibrationSharedAxes(Me.ARRAY_ALL)
                LoadDataOfCurrentCalibrationArrayRecord()
            Case 1
                DeviceCalibration.CalibrationImporter.LoadCalibrationCurves(Me.ARRAY_ALL)
                LoadDataOfCurrentCalibrationArrayRecord()
            Case 2
                DeviceCalibration.CalibrationImporter.LoadCalibrationMaps(Me.ARRAY_ALL)
                LoadDataOfCurrentCalibrationArrayRecord()
            Case 3
                DeviceCalibration.CalibrationImporter.LoadCalibrationCuboids(Me.ARRAY_ALL)
                LoadDataOfCurrentCalibrationArrayRecord()

        End Select
    End Sub
End Class
End Namespace
