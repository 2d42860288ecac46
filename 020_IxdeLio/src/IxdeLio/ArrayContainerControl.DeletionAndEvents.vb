' Handles deleting calibration array records, the control's load, visibility, search and button
' events, and filling the breakpoint bar from a data row chosen by column prefix. Most handlers
' exit at once while CalibrationImporter.ShowDetails is set, and otherwise hand the work to
' CalibrationImporter helpers for table NomeTabella and grid ARRAY_ALL. Deletion runs in a fixed
' order: collect the distinct selected rows, ask for confirmation, save the filling-controls flag,
' hide the grid, delete and commit the rows, restore the flag, mark the device changed, then
' re-validate and refresh the groups of all four array editors. _isInitialized is set to True only
' while rows are being deleted and committed, and the load handler sets it to False.
Imports ECTDbClassLibrary
Imports LandaVik
Imports IxneLor
Imports ECTTabOrder
Imports DevComponents.DotNetBar.SuperGrid
Imports ValnoTix
Imports DevComponents.DotNetBar
Imports TorriRix
Imports System.Numerics
Imports TelvaVik
Imports AlreTec
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports ElfSymbolValidation
Imports DeviceEditor.Validation

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits UserControl

#Region "Variabili"

#End Region

#Region "Funzioni comuni ad array e breakpoint"

    ''' <summary>
    ''' Gathers the rows behind both the selected cells and the selected rows of ARRAY_ALL, so one
    ''' record can be reached twice; for example, a row with two selected cells that is also
    ''' selected as a row is still deleted once.
    ''' </summary>
    Public Sub DeleteCalibationArrayItemCode()
        ' While ShowDetails is set, nothing is deleted.
        If CalibrationImporter.ShowDetails Then Exit Sub

        ' An empty binding list leaves nothing to delete, so the prompt is skipped.
        If MyNavigator.BindingSource.List.Count <= 0 Then Exit Sub

        CalibrationImporter.RestoreArrayColorSchema(ARRAY_ALL)

        Dim NomeRecord As String = ""
        Dim ItemsToBeDeleted As New List(Of DataRow)
        'the final list will contain the items that should be deleted

        For Each E As GridCell In ARRAY_ALL.PrimaryGrid.SelectedCells
            'process selcted cells
            Dim row As DataRow = (CType(E.GridRow.DataItem, DataRowView)).Row
            CollectSelectedRow(row, ItemsToBeDeleted, NomeRecord)
        Next

        For Each E As GridRow In ARRAY_ALL.PrimaryGrid.SelectedRows
            'process rows
            Dim row As DataRow = (CType(E.DataItem, DataRowView)).Row
            CollectSelectedRow(row, ItemsToBeDeleted, NomeRecord)
        Next

        NomeRecord = NomeRecord & vbCrLf

        ' The prompt gets one description entry, the number of distinct rows collected; three rows
        ' give "3". DefaultButton2 makes No the default answer.
        Dim descrizioneVoci(-1) As String
        Array.Resize(descrizioneVoci, 1)
        descrizioneVoci(0) = ItemsToBeDeleted.Count
        If ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, descrizioneVoci) = MsgBoxResult.Yes Then

            ' The value returned here is kept and passed back after the deletion, so the
            ' filling-controls flag ends in the state it had before.
            Dim CurrentEventStatus As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)

            ' The grid stays hidden while rows are removed, committed and re-validated, and is
            ' shown again just before its state is restored.
            Me.ARRAY_ALL.Visible = False
            Me.ARRAY_ALL.Refresh()

            ' This stays True only while rows are deleted and committed, and is reset right after
            ' AcceptChanges.
            _isInitialized = True

            ' The navigator position is recorded before any row is removed, so it still refers to
            ' the list as the user saw it.
            CalibrationImporter.NavigatorPositionToSelectAfter = MyNavigator.BindingSource.Position

            For Each rigaDaEliminare As DataRow In ItemsToBeDeleted
                ' Skipping rows already in the Deleted state keeps Delete from being called a
                ' second time on the same row.
                If Not rigaDaEliminare.RowState = DataRowState.Deleted Then rigaDaEliminare.Delete()
            Next

            ' Committing here removes the deleted rows from the table outright, so later Select
            ' calls and row counts no longer include them.
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella).AcceptChanges()
            _isInitialized = False

            CalibrationImporter.ExchangeFillingControlsFlag(CurrentEventStatus)
            ' The device is marked changed before the refresh, so the refresh sees the deletion as
            ' a pending change.
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            CalibrationImporter.UpdateChangeFlagAndRefresh()

            ' Array controls stay enabled only when rows remain whose CalibrationTypeID matches
            ' NomeDesAttivo; deleting the last such row makes Select return zero rows and disables
            ' them.
            CalibrationImporter.SetArrayControlsEnabled(Me, ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella).Select("CalibrationTypeID='" & ActiveDevice.CurrentDevice.NomeDesAttivo & "'").Length > 0)

            ' For ELF-oriented devices, validation is run again against the name returned for the
            ' current ELFEST data, and the validation tab icons are then updated.
            If ActiveDevice.CurrentDevice.ElfOriented Then
                Dim DescrizioneELFESTSuCuiLavorero As String
                Dim QPV As Date

                DescrizioneELFESTSuCuiLavorero = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(QPV)

                Dim result As Boolean = False

                ElfValidationWorkflow.RunWithControlsDisabled(DescrizioneELFESTSuCuiLavorero, False, "", result)
                CalibrationValidationUi.UpdateValidationTabIcons()

            End If
            Me.ARRAY_ALL.Visible = True

            ' The saved grid state is restored only after the grid is visible again.
            CalibrationImporter.RestoreSuperGridState(ARRAY_ALL)

            ' The groups of all four main array editors (curves, maps, cuboids, shared axes) are
            ' refreshed, not only the groups of this control.
            CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetCurvesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"))

            CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetMapsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"))

            CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetCuboidsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"))

            CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetSharedAxesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"))

        End If
    End Sub


    ''' <summary>
    ''' Adds a row only once and appends its FactoryName to NomeRecord with no separator; a row
    ''' reached both through a cell and through a row selection is skipped the second time.
    ''' </summary>
    Private Sub CollectSelectedRow(ByVal e As DataRow, ByRef m As List(Of DataRow), ByRef NomeRecord As String)
        If m.Contains(e) Then
            Exit Sub
        End If

        m.Add(e)

        NomeRecord = NomeRecord & e.Item("FactoryName")
    End Sub


    ''' <summary>
    ''' Runs on Load: sets the localized tooltips and button text, turns off sorting from the column
    ''' headers, and enables groups 7 and 6 of ArrayBar.
    ''' </summary>
    Private Sub OnViewLoaded(sender As Object, e As EventArgs) Handles Me.Load
        cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35", Nothing)
        Filterlabel.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FILTER", Nothing)
        Array_pulsante_eredita.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_INHERITS", Nothing)
        MyNavigator.Visible = True
        _isInitialized = False

        'disable column sorting by clicking on column header
        For Each c As GridColumn In ARRAY_ALL.PrimaryGrid.Columns
            c.ColumnSortMode = ColumnSortMode.None
        Next

        ' Groups 7 and 6 are enabled when NomeTabella has any row at all, whatever its calibration
        ' type.
        ArrayBar.ChangeGroup(7, Nothing, ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella).Rows.Count > 0, Nothing)
        ArrayBar.ChangeGroup(6, Nothing, ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella).Rows.Count > 0, Nothing)
    End Sub


    ''' <summary>
    ''' Maps each prefix to its tab and shows the normal icon when PrefissoOk is True, or the EXC
    ''' variant when it is False. A prefix not listed here changes no tab.
    ''' </summary>
    Public Sub ArrayBPPrefixStatusChanged(ByVal Prefisso As String, ByVal PrefissoOk As Boolean)
        Select Case Prefisso
            Case "Home"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("MainBand").Image = My.Resources.home1
                Else
                    ArrayTabControl.Tabs("MainBand").Image = My.Resources.homeEXC1
                End If
            Case "Var_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("ValueBand").Image = My.Resources.line_chart_icon
                Else
                    ArrayTabControl.Tabs("ValueBand").Image = My.Resources.line_chart_iconEXC1
                End If

            Case "BreakPoint1_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("Bp1Band").Image = My.Resources.one
                Else
                    ArrayTabControl.Tabs("Bp1Band").Image = My.Resources.oneEXC1
                End If

            Case "BreakPoint2_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("Bp2Band").Image = My.Resources.two
                Else
                    ArrayTabControl.Tabs("Bp2Band").Image = My.Resources.twoEXC1
                End If


            Case "BreakPoint3_"
                If PrefissoOk Then
                    ArrayTabControl.Tabs("Bp3Band").Image = My.Resources.Three
                Else
                    ArrayTabControl.Tabs("Bp3Band").Image = My.Resources.threeEXC1
                End If


        End Select
    End Sub

    ''' <summary>
    ''' The size is recalculated only after the navigator has been initialized.
    ''' </summary>
    Public Sub ArrayBPXCOUNTChanged()
        If Navigator_inizializzato Then
            RicalcolaSize()
        End If
    End Sub


    ''' <summary>
    ''' Only the Return key starts a search. The text in RICERCATO_Array is passed to
    ''' NavigateToMatchingRow, which moves MyNavigator to a matching row.
    ''' </summary>
    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Array.KeyDown
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        If e.KeyCode = Keys.Return Then

            CalibrationImporter.NavigateToMatchingRow(RICERCATO_Array.Text, MyNavigator)

        End If

    End Sub

#End Region

#Region "Gestione Array"

    ''' <summary>
    ''' The grid is saved before the current record is reloaded, so the reload works on the saved
    ''' data.
    ''' </summary>
    Private Sub Array_pulsante_eredita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Array_pulsante_eredita.Click

        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        CalibrationImporter.SaveSuperGrid(NomeTabella, ARRAY_ALL)

        LoadDataOfCurrentCalibrationArrayRecord()

    End Sub

    Private Sub Array_Navigator_Aggiungi_Click(sender As Object, e As EventArgs) Handles Array_Navigator_Aggiungi.Click
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        CalibrationImporter.AddCalibrationItem(NomeTabella)

    End Sub


    ''' <summary>
    ''' The delete-link button is enabled only while at least one linked group row is selected.
    ''' </summary>
    Private Sub OnGroupSelectionChanged(sender As Object, e As EventArgs) Handles Groups.SelectionChanged
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If
        eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
    End Sub


    ''' <summary>
    ''' The add-link button is enabled only while at least one available group row is selected.
    ''' </summary>
    Private Sub OnAvailableGroupsSelectionChanged(sender As Object, e As EventArgs) Handles AvailableGroups.SelectionChanged
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If
        AggiungiLinkAGruppo.Enabled = (AvailableGroups.SelectedRows.Count > 0)
    End Sub


    ''' <summary>
    ''' Runs each time the control becomes visible. It clears a pending filling-controls flag,
    ''' applies the saved column widths at most once per importer flag, sets the visibility of the
    ''' validation and export items, then reloads the current record.
    ''' </summary>
    Private Sub OnVisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        If Me.Visible Then
            If ControlRegistry.EditorFlagFillingControls Then
                CalibrationImporter.ExchangeFillingControlsFlag(False)
            End If

            ' _arrayKind chooses the pair: 1 is Curves with IsReadOnly, 2 is Maps with
            ' IsCalibrating, 3 is Cuboids with CuboidsDataToLoad, and 0 is SharedAxes with
            ' IsAutoScaling. Each flag is cleared after use, so the widths are applied again only
            ' after the flag is set again. Any other value skips this step.
            Select Case _arrayKind
                Case 1
                    If CalibrationImporter.IsReadOnly Then
                        CalibrationImporter.ApplySuperGridColumnWidths("Curves", ControlRegistry.GetCurvesMain().ARRAY_ALL)
                        CalibrationImporter.IsReadOnly = False
                    End If
                Case 2
                    If CalibrationImporter.IsCalibrating Then
                        CalibrationImporter.ApplySuperGridColumnWidths("Maps", ControlRegistry.GetMapsMain().ARRAY_ALL)
                        CalibrationImporter.IsCalibrating = False
                    End If

                Case 3
                    If CalibrationImporter.CuboidsDataToLoad Then
                        CalibrationImporter.ApplySuperGridColumnWidths("Cuboids", ControlRegistry.GetCuboidsMain().ARRAY_ALL)
                        CalibrationImporter.CuboidsDataToLoad = False
                    End If
                Case 0
                    If CalibrationImporter.IsAutoScaling Then
                        CalibrationImporter.ApplySuperGridColumnWidths("SharedAxes", ControlRegistry.GetSharedAxesMain().ARRAY_ALL)
                        CalibrationImporter.IsAutoScaling = False
                    End If
            End Select

            ' Validazione is shown only for an ELF-oriented device whose ELFEST exists. With And
            ' instead of AndAlso, both conditions are always evaluated.
            Validazione.Visible = ActiveDevice.CurrentDevice.ElfOriented = True And ActiveDevice.CurrentDevice.ELFESTExists = True

            Array_pulsante_Esporta.Visible = CalibrationImporter.HasMatchingCalibrationType()

            CalibrationImporter.SetGroupColumnHeaders(AvailableGroups)

            LoadDataOfCurrentCalibrationArrayRecord()

        End If

    End Sub

    Private Sub Array_Pulsante_CompleteWithDevice_Click(sender As Object, e As EventArgs) Handles Array_Pulsante_CompleteWithDevice.Click
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If


        CalibrationImporter.ImportCalibrationFile(NomeTabella)
    End Sub

    ''' <summary>
    ''' The current record is reloaded only when the device is marked as changed; otherwise the call
    ''' does nothing.
    ''' </summary>
    Public Sub ReloadArrayItem()
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If

        If ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True Then

            LoadDataOfCurrentCalibrationArrayRecord()

        End If

    End Sub

    ''' <summary>
    ''' For devices that are not ELF-oriented, CheckOffsetOverlap fills the two flags. Item 3 is
    ''' marked in error when the address check fails, and item 5 when the size check fails.
    ''' </summary>
    Public Sub VerificaIndirizzoESizePerDatabaseNonELF_array(ByVal riga As DataRow)
        If ActiveDevice.CurrentDevice.ElfOriented Then
            Exit Sub
        End If

        Dim IndirizzoOk As Boolean
        Dim SizeOk As Boolean

        CalibrationImporter.CheckOffsetOverlap(riga, IndirizzoOk, SizeOk)


        If IndirizzoOk Then
            ArrayBar.SetItemIsInError(3, False)
        Else

            ArrayBar.SetItemIsInError(3, True)
        End If

        If SizeOk Then
            ArrayBar.SetItemIsInError(5, False)
        Else

            ArrayBar.SetItemIsInError(5, True)
        End If


    End Sub

#End Region


    Private Sub Array_pulsante_Esporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Array_pulsante_Esporta.Click
        If CalibrationImporter.ShowDetails Then Exit Sub

        CalibrationImporter.ImportTargetDescriptors(Me.NomeTabella, Me.ARRAY_ALL, Me.MyNavigator)

    End Sub

    ''' <summary>
    ''' Scans every column of the current row's table and returns True at the first column whose
    ''' name ends in FormulaID and whose value is a non-empty string. With no current row, or no
    ''' such column, it returns False.
    ''' </summary>
    Public Function CurrentArrayUsesFormula() As Boolean
        If Me.MyNavigator IsNot Nothing AndAlso Me.MyNavigator.BindingSource IsNot Nothing AndAlso Me.MyNavigator.BindingSource.Current IsNot Nothing Then
            Dim aDataColumn As DataColumn
            For Each aDataColumn In CType(Me.MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns
                If aDataColumn.ColumnName.EndsWith("FormulaID") Then
                    If CStr(CType(Me.MyNavigator.BindingSource.Current, DataRowView).Row.Item(aDataColumn.ColumnName)) <> "" Then
                        Return True
                    End If
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' A record that uses a formula is forced to not exportable: if Exportable was True, it is set
    ''' to False and the change is flagged. Item 60 then shows the value with its sixth argument
    ''' False, while a record with no formula gets True there.
    ''' </summary>
    Public Sub CheckExportToAsap2_Method()
        If CurrentArrayUsesFormula() Then
            If CBool(CType(Me.MyNavigator.BindingSource.Current, DataRowView).Row.Item("Exportable")) Then
                CType(Me.MyNavigator.BindingSource.Current, DataRowView).Row.Item("Exportable") = False
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
            ArrayBar.ChangeItem(60, Nothing, CType(Me.MyNavigator.BindingSource.Current, DataRowView).Row.Item("Exportable"), Nothing, Nothing, False, Nothing, Nothing)
        ElseIf Me.MyNavigator IsNot Nothing AndAlso Me.MyNavigator.BindingSource IsNot Nothing AndAlso Me.MyNavigator.BindingSource.Current IsNot Nothing Then
            ArrayBar.ChangeItem(60, Nothing, CType(Me.MyNavigator.BindingSource.Current, DataRowView).Row.Item("Exportable"), Nothing, Nothing, True, Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Fills BpBar for one axis, chosen by the column prefix (for example "BreakPoint1_" reads
    ''' BreakPoint1_Label, BreakPoint1_Min and so on). It first enables groups 3, 2 and 8 and the
    ''' listed items, then sets each item's value from the row.
    ''' </summary>
    Public Sub AggiornaVariabiliModificabiliBpArray_AssiInclusi(ByVal V_Control As BpControl, ByVal prefisso As String, ByVal riga As DataRow)

        V_Control.BpBar.ChangeGroup(3, Nothing, True, Nothing)
        V_Control.BpBar.ChangeGroup(2, Nothing, True, Nothing)
        V_Control.BpBar.ChangeGroup(8, Nothing, True, Nothing)

        V_Control.BpBar.ChangeItem(90, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(20, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(33, Nothing, Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(34, Nothing, Nothing, Nothing, True, Nothing)

        ' A new EditSelectRowControl is placed in item 93 with its edit command hidden and its
        ' select and clear commands enabled. Item 94 is enabled only when that control's
        ' VariableName text is not blank.
        Dim Campo_BpRif As New EditSelectRowControl
        V_Control.BpBar.ChangeItem(93, Campo_BpRif, Nothing, Nothing, True, True, Nothing)
        Campo_BpRif.EditCommand.Visible = False
        Campo_BpRif.SelectCommand.Enabled = True
        Campo_BpRif.ClearCommand.Enabled = True

        V_Control.BpBar.ChangeItem(93, Campo_BpRif)
        V_Control.BpBar.ChangeItem(94, Nothing, Nothing, Nothing, True, Campo_BpRif.VariableName.Text.Trim <> "")

        V_Control.BpBar.ChangeItem(90, Nothing, CStr(riga(prefisso & "Label")), Nothing, Nothing, True, Nothing)
        V_Control.BpBar.ChangeItem(20, Nothing, , Nothing, , True)
        V_Control.BpBar.ChangeItem(33, Nothing, , Nothing, , True)
        V_Control.BpBar.ChangeItem(34, Nothing, , Nothing, , True)
        ' Item 92 is switched on for every prefix except "Var_".
        V_Control.BpBar.ChangeItem(92, Nothing, , Nothing, True, prefisso <> "Var_")
        ' Each edit limit is written with up to 10 significant decimals and a "." separator. It is
        ' passed together with its neighbours: MinEdit with Min and MaxEdit, and MaxEdit with
        ' MinEdit and Max.
        V_Control.BpBar.ChangeItem(22, Nothing, NUM_to_STRINGA_decimali_significativi(riga(prefisso & "MinEdit"), 10, "."), , , , , , riga(prefisso & "Min"), riga(prefisso & "MaxEdit"))
        V_Control.BpBar.ChangeItem(25, Nothing, NUM_to_STRINGA_decimali_significativi(riga(prefisso & "MaxEdit"), 10, "."), , , , , , riga(prefisso & "MinEdit"), riga(prefisso & "Max"))
        V_Control.BpBar.ChangeItem(21, Nothing, NUM_to_STRINGA_decimali_significativi(riga(prefisso & "Min"), 10, "."))
        V_Control.BpBar.ChangeItem(26, Nothing, NUM_to_STRINGA_decimali_significativi(riga(prefisso & "Max"), 10, "."))

        ' The min/max check runs only after all four limit items hold the row's values.
        V_Control.VerificaMinimoMassimoBP()

        ' Monotonicity is filled in for every prefix except "Var_" and "BreakPoint3_"; the count
        ' item below follows the same rule.
        If prefisso <> "Var_" And prefisso <> "BreakPoint3_" Then
            V_Control.BpBar.ChangeItem(92, Nothing, V_Control.GetDescrizioneMonotonicityDaIDMonotonicy(riga(prefisso & "Monotonicity")))
        End If

        If prefisso <> "Var_" And prefisso <> "BreakPoint3_" Then
            ' The same prefixes show item 91 with the breakpoint count; for "Var_" and
            ' "BreakPoint3_", item 91 gets False for both of its flag arguments.
            V_Control.BpBar.ChangeItem(91, Nothing, CStr(riga(prefisso & "Count")), Nothing, True, True)
        Else
            V_Control.BpBar.ChangeItem(91, Nothing, Nothing, Nothing, False, False)
        End If
        V_Control.BpBar.ChangeItem(33, Nothing, CStr(riga(prefisso & "Format")))

        ' The format item is marked in error whenever FormatoCorretto rejects the row's format,
        ' and cleared otherwise.
        If FormatoCorretto(riga(prefisso & "Format")) = False Then
            V_Control.BpBar.SetItemIsInError(33, True)
        Else

            V_Control.BpBar.SetItemIsInError(33, False)
        End If
        V_Control.BpBar.ChangeItem(34, Nothing, CStr(riga(prefisso & "Unit")))


        ' The reference channel is trimmed before use. Item 94 is enabled only when the trimmed
        ' text is not empty, which overrides the state set earlier from the EditSelectRowControl.
        Dim aRefString As String = CStr(riga.Item(prefisso & "ReferenceChannel")).Trim

        V_Control.BpBar.ChangeItem(93, Nothing, aRefString, Nothing, Nothing, Nothing, Nothing, Nothing)
        V_Control.BpBar.ChangeItem(94, Nothing, Nothing, Nothing, Nothing, aRefString <> "", Nothing)

    End Sub

End Class
End Namespace
