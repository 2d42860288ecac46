' Checks and normalizes calibration-value rows and drives the Values grid and its detail bar.
' VerificaNByteSingleCalibrationValue rewrites a row's NByte and NByteSingleValue columns
' according to its Type, marks the active device as changed, recomputes min/max bounds and
' refreshes the bar. On non-ELF devices, offset-overlap results colour the address and size
' fields. The rescale handler gathers selected rows, asks for confirmation, then copies
' Var_Min/Var_Max into the edit columns while the grid is hidden and the filling-controls flag is
' swapped out and restored; the other handlers delegate to CalibrationImporter and reload the
' current record.
Imports LandaVik.StringModule
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTDbClassLibrary.CymeTix
Imports GallaNor.MathModule

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits UserControl

    ''' <summary>
    ''' Normalizes the byte-size columns of one row by its Type and does nothing unless the row's
    ''' table has both NByte and NByteSingleValue columns.
    ''' </summary>
    Public Sub VerificaNByteSingleCalibrationValue(ByVal Riga As DataRow)
        ' Set only when NByte itself is rewritten, and it alone decides whether UpdateValuesBar
        ' runs at the end; a change to NByteSingleValue alone sets the device flag but not this
        ' local.
        Dim VARIABILE_ModificaDB As Boolean
        Dim NByteSingleValue As Integer
        Dim VariableType As Integer

        If Riga.Table.Columns.Contains("NByte") And Riga.Table.Columns.Contains("NByteSingleValue") Then

            ' CInt needs a convertible Type value; the Select below matches the resulting integer
            ' code.
            VariableType = CInt(riga.Item("Type"))

            VARIABILE_ModificaDB = False


            Select Case VariableType

                ' Type 9 forces NByte to 0 and makes NByteSingleValue follow it; unlike the other
                ' cases, the representation check, bar update and min/max recalculation run every
                ' time, even when nothing changed.
                Case 9

                    If CInt(riga.Item("NByte")) <> 0 Then
                        riga.Item("NByte") = 0
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        VARIABILE_ModificaDB = True
                    End If

                    ' Read back after the possible rewrite, so this is 0 on this path.
                    NByteSingleValue = riga.Item("NByte")

                    If CInt(riga.Item("NByteSingleValue")) <> NByteSingleValue Then
                        riga.Item("NByteSingleValue") = NByteSingleValue
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    End If

                    ' Must run before the two ChangeItem calls, because items 21 and 26 display
                    ' Var_Min and Var_Max of the navigator's current row, formatted by
                    ' PreciseRepresentation.
                    DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(riga)

                    ValuesBar.ChangeItem(21, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    ValuesBar.ChangeItem(26, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    'Aggiorna l'eventuale min o, max di ciascuna variabile calibrazione coinvolta (Se è un Array Puntatore deve attuare una procedura particolare)

                    RicalcoloMinMax()


                    ' Called after RicalcoloMinMax so that the colours reflect the recalculated
                    ' bounds.
                    CheckMinEditMaxEditColors()

                ' Type 1: on an ELF-oriented device with an empty Address, NByte is forced to 0;
                ' otherwise NByte 2 or 4 collapses to 1. Example: NByte 4 on a non-ELF device
                ' becomes 1, then NByteSingleValue 4 differs from 1 and triggers the
                ' recalculation.
                Case 1
                    If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(riga, "Address") = "" Then

                        If CInt(riga.Item("NByte")) <> 0 Then

                            riga.Item("NByte") = 0
                            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            VARIABILE_ModificaDB = True

                        End If

                    Else

                        ' NByte values other than 2 and 4 pass through unchanged.
                        Select Case CInt(riga.Item("NByte"))

                            Case 2, 4

                                'Forza il data type a 1 byte

                                riga.Item("NByte") = 1
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                VARIABILE_ModificaDB = True

                        End Select
                    End If

                    NByteSingleValue = riga.Item("NByte")

                    ' In cases 1, 10, 6 and 50, the representation check, bar refresh and min/max
                    ' recalculation run only when NByteSingleValue had to change.
                    If CInt(riga.Item("NByteSingleValue")) <> NByteSingleValue Then

                        riga.Item("NByteSingleValue") = NByteSingleValue
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(riga)

                        ValuesBar.ChangeItem(21, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ValuesBar.ChangeItem(26, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        'Aggiorna l'eventuale min o, max di ciascuna variabile calibrazione coinvolta (Se è un Array Puntatore deve attuare una procedura particolare)

                        RicalcoloMinMax()

                        CheckMinEditMaxEditColors()

                    End If


                ' Type 10: an ELF device with an empty Address gets NByte 0; otherwise NByte 2 is
                ' written back as 2, which keeps the value but still sets the device flag and
                ' VARIABILE_ModificaDB, so UpdateValuesBar runs.
                Case 10

                    If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(riga, "Address") = "" Then

                        If CInt(riga.Item("NByte")) <> 0 Then

                            riga.Item("NByte") = 0
                            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            VARIABILE_ModificaDB = True

                        End If


                    Else

                        Select Case CInt(riga.Item("NByte"))
                            Case 2

                                riga.Item("NByte") = 2
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                VARIABILE_ModificaDB = True

                        End Select

                    End If

                    NByteSingleValue = riga.Item("NByte")

                    If CInt(riga.Item("NByteSingleValue")) <> NByteSingleValue Then

                        riga.Item("NByteSingleValue") = NByteSingleValue
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(riga)

                        ValuesBar.ChangeItem(21, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ValuesBar.ChangeItem(26, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        'Aggiorna l'eventuale min o, max di ciascuna variabile calibrazione coinvolta (Se è un Array Puntatore deve attuare una procedura particolare)

                        RicalcoloMinMax()

                        CheckMinEditMaxEditColors()

                    End If


                ' Types 6 and 50: NByte becomes 0 when the device is ELF-oriented and Address is
                ' empty, and is otherwise raised to at least 1; NByteSingleValue is set to 1
                ' whatever NByte is, so NByte 8 stays 8 while NByteSingleValue becomes 1.
                Case 6, 50

                    If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(riga, "Address") = "" Then

                        If CInt(riga.Item("NByte")) <> 0 Then

                            'Forza il data type ad un default (ZERO)

                            riga.Item("NByte") = 0
                            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            VARIABILE_ModificaDB = True

                        End If


                    Else

                        'Forza il data type ad 1 byte se è minore di 1

                        If CInt(riga.Item("NByte")) < 1 Then

                            riga.Item("NByte") = 1
                            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            VARIABILE_ModificaDB = True

                        End If

                    End If

                    NByteSingleValue = riga.Item("NByte")

                    If CInt(riga.Item("NByteSingleValue")) <> 1 Then

                        riga.Item("NByteSingleValue") = 1
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(riga)

                        ValuesBar.ChangeItem(21, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ValuesBar.ChangeItem(26, Nothing, PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        'Aggiorna l'eventuale min o, max di ciascuna variabile calibrazione coinvolta (Se è un Array Puntatore deve attuare una procedura particolare)

                        RicalcoloMinMax()

                        CheckMinEditMaxEditColors()

                    End If

                ' Types 7 and 8, like any code not listed, leave the row untouched.
                Case 7
                Case 8
            End Select

            ' The value bar is rebuilt only when NByte was rewritten in one of the cases above.
            If VARIABILE_ModificaDB = True Then
                UpdateValuesBar()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True at the first row in the binding source list whose Type is 50; an empty list
    ''' returns False.
    ''' </summary>
    Public Function NameAndDateRecordAlreadyExistsInCalibrationValues() As Boolean

        Dim i As Integer

        Dim row As DataRow


        For i = 0 To Values_Navigator.BindingSource.List.Count - 1

            row = CType(Values_Navigator.BindingSource.List(i), DataRowView).Row

            If CInt(row.Item("Type")) = 50 Then
                Return True
            End If
        Next


        Return False

    End Function
    ''' <summary>
    ''' Same scan as the Type 50 check, matching Type 10 instead; returns False when no listed row
    ''' matches.
    ''' </summary>
    Public Function CheckSumRecordAlreadyExistsInCalibrationValues() As Boolean

        Dim i As Integer

        Dim row As DataRow


        For i = 0 To Values_Navigator.BindingSource.List.Count - 1

            row = CType(Values_Navigator.BindingSource.List(i), DataRowView).Row

            If CInt(row.Item("Type")) = 10 Then
                Return True
            End If
        Next


        Return False

    End Function
    ''' <summary>
    ''' Acts only when the control becomes visible; hiding it does nothing.
    ''' </summary>
    Private Sub HandleVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        If Me.Visible = True Then
            ' A raised filling-controls flag is cleared on show, so later edits are not treated as
            ' a fill in progress.
            If DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
                DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(False)
            End If

            ' Pending column widths are applied once, and the flag is then cleared so the next
            ' show skips this step.
            If DeviceCalibration.CalibrationImporter.ScriptMenuRebuildPending Then

                DeviceCalibration.CalibrationImporter.ApplySuperGridColumnWidths("Values", DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL)

                DeviceCalibration.CalibrationImporter.ScriptMenuRebuildPending = False

            End If

            DeviceCalibration.CalibrationImporter.RefreshValuesScript()


            ' The validation and complete-with-device buttons need an ELF-oriented device with
            ' ELFEST present, while the add button shows only on non-ELF devices.
            DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Pulsante_validazione.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
            DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Pulsante_Aggiungi.Visible = Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented
            DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Pulsante_CompleteWithDevice.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And DeviceContext.ActiveDevice.CurrentDevice.ELFESTExists
            DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_pulsante_Esporta.Visible = DeviceCalibration.CalibrationImporter.HasMatchingCalibrationType()

            DeviceCalibration.CalibrationImporter.SetGroupColumnHeaders(VALUES_AvailableGroups)
            DeviceCalibration.CalibrationImporter.ApplyColumnLayout(VALUES_ALL, Me)

            ' Reloaded last, after the layout and headers have been applied.
            LoadDataOfCurrentCalibrationValueRecord()

        End If


    End Sub

    Private Sub OnEditScalingOrFormulaRequested(sender As Object, e As EventArgs)

        Editazione_Scaling_Or_Formula_Code()

    End Sub

    ''' <summary>
    ''' Jumps to the scaling or formula referenced by the current value row, and does nothing unless
    ''' values are bound. The tab switches first; the navigator then moves to the first row whose ID
    ''' equals the ID taken from the current row with the "Var_" prefix. If no ID matches, the
    ''' position stays where it was.
    ''' </summary>
    Public Sub Editazione_Scaling_Or_Formula_Code()
        Dim ScalingIndex As Integer
        Dim FormulaIndex As Integer

        Dim rossoTemp As DataRow
        ' Nothing happens unless EditorFlagValuesBound is set.
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagValuesBound Then
            rossoTemp = CType(Values_Navigator.BindingSource.Current(), DataRowView).Row


            If CurrentRecordUsesFormula() = False Then
                DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageScalings")

                For ScalingIndex = 0 To DeviceEditorControlRegistry.ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Count - 1

                    Dim rosso As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.List(ScalingIndex), DataRowView).Row
                    If CType(rosso.Item("ID"), String) = DeviceCalibration.CalibrationImporter.GetScalingId(rossoTemp, "Var_") Then
                        DeviceEditorControlRegistry.ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Position = ScalingIndex
                        Exit For
                    End If
                Next ScalingIndex
            Else
                ' The formula tab lives in TabCalibrationsObjects, not in MainTabs like the
                ' scalings tab.
                DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas")

                For FormulaIndex = 0 To DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Count - 1

                    Dim rosso As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.List(FormulaIndex), DataRowView).Row
                    If CType(rosso.Item("ID"), String) = DeviceCalibration.CalibrationImporter.GetFormulaId(rossoTemp, "Var_") Then
                        DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Position = FormulaIndex
                        Exit For
                    End If
                Next FormulaIndex


            End If
        End If
    End Sub


    ''' <summary>
    ''' Ignored while ShowDetails is true; otherwise starts an import for the "CalibrationValues"
    ''' target.
    ''' </summary>
    Private Sub Values_Pulsante_CompleteWithDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Values_Pulsante_CompleteWithDevice.Click

        If DeviceCalibration.CalibrationImporter.ShowDetails Then
            Return
        End If

        DeviceCalibration.CalibrationImporter.ImportCalibrationFile("CalibrationValues")

    End Sub

    Private Sub HandleValuesGridMouseEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Runs only for non-ELF devices. CheckOffsetOverlap fills the two ByRef flags; item 3 is
    ''' coloured by the address result and item 5 by the size result, red on failure and the enabled
    ''' back colour otherwise. On ELF devices the colours are left as they were.
    ''' </summary>
    Public Sub VerificaIndirizzoESizePerDatabaseNonELF(ByVal riga As DataRow)

        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented = False Then

            Dim AddressOK As Boolean
            Dim SizeOK As Boolean

            DeviceCalibration.CalibrationImporter.CheckOffsetOverlap(riga, AddressOK, SizeOK)

            If AddressOK Then
                ValuesBar.ChangeItem(3, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.EnabledControlBackColor, Double.NaN, Double.NaN, Nothing)
            Else
                ValuesBar.ChangeItem(3, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Color.Red, Double.NaN, Double.NaN, Nothing)
            End If

            If SizeOK Then
                ValuesBar.ChangeItem(5, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.EnabledControlBackColor, Double.NaN, Double.NaN, Nothing)
            Else
                ValuesBar.ChangeItem(5, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Color.Red, Double.NaN, Double.NaN, Nothing)
            End If


        End If

    End Sub

    Public Function CurrentRecordUsesFormula() As Boolean
        Return (CStr(CType(Values_Navigator.BindingSource.Current(), DataRowView).Row.Item("Var_FormulaID")) <> "")
    End Function

    ''' <summary>
    ''' Adds a row to the list, and appends its FactoryName to the text with no separator, only if
    ''' it is not already listed, has no formula, its ELFVarType is not 3, and its edit bounds
    ''' differ from Var_Min/Var_Max. The Contains check stops a row selected both through a cell and
    ''' as a whole row from being counted twice.
    ''' </summary>
    Public Sub SelectCalibrationValuesForMinMaxResizing(dtbRow As DataRow, ByRef dbRowList As List(Of DataRow), ByRef veryLargeString As String)

        If dbRowList.Contains(dtbRow) Then
            Return
        End If

        Select Case DeviceCalibration.CalibrationImporter.GetVariableType(dtbRow)

            ' This empty case excludes variable types 6, 10 and 50 from rescaling.
            Case 6, 10, 50
            Case Else

                If CStr(dtbRow.Item("Var_FormulaID")) = "" Then

                    If Not CType(dtbRow.Item("ELFVarType"), Byte) = 3 Then

                        ' Either bound differing is enough; for example, MinEdit 0 with Min 0 and
                        ' MaxEdit 100 with Max 255 selects the row.
                        If (DoubleNonNull(dtbRow, ("Var_MinEdit")) <> DoubleNonNull(dtbRow, ("Var_Min"))) Or (DoubleNonNull(dtbRow, ("Var_MaxEdit")) <> DoubleNonNull(dtbRow, ("Var_Max"))) Then

                            dbRowList.Add(dtbRow)
                            veryLargeString = veryLargeString & StringaNonNull(dtbRow, "FactoryName")

                        End If
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Resets the edit bounds of the selected rows to their full Var_Min/Var_Max range after the
    ''' user confirms. It does nothing on an empty list, shows message 151 when no selected row
    ''' qualifies, and otherwise asks message 150 with the row count as its argument.
    ''' </summary>
    Public Sub RiscalaAlMassimoValoriCalibrazione_Click(sender As System.Object, e As System.EventArgs)
        Dim MsgString() As String = {""}
        Dim stringaAggregatore As String
        Dim listaCalValToReciseMinMax As List(Of DataRow)
        Dim cellaCorrente As GridCell
        Dim rigaCorrente As DataRow
        Dim rigaCorrenteDiGrid As GridRow

        Dim escludiAttivazione As Boolean
        Dim FlagDiChange As Boolean

        If Values_Navigator.BindingSource.List.Count > 0 Then

            DeviceCalibration.CalibrationImporter.PulisciSelezioneMultiCell(VALUES_ALL)

            stringaAggregatore = ""
            listaCalValToReciseMinMax = New List(Of DataRow)

            ' Both selected cells and selected rows are scanned because the grid can hold either
            ' kind of selection; duplicates are dropped inside
            ' SelectCalibrationValuesForMinMaxResizing.
            For Each cellaCorrente In VALUES_ALL.PrimaryGrid.SelectedCells

                rigaCorrente = CType(CType(cellaCorrente.GridRow, GridRow).DataItem, DataRowView).Row()

                SelectCalibrationValuesForMinMaxResizing(rigaCorrente, listaCalValToReciseMinMax, stringaAggregatore)

            Next cellaCorrente

            For Each rigaCorrenteDiGrid In VALUES_ALL.PrimaryGrid.SelectedRows

                rigaCorrente = CType(CType(rigaCorrenteDiGrid, GridRow).DataItem, DataRowView).Row()

                SelectCalibrationValuesForMinMaxResizing(rigaCorrente, listaCalValToReciseMinMax, stringaAggregatore)

            Next rigaCorrenteDiGrid
            stringaAggregatore = stringaAggregatore & vbCrLf

            If listaCalValToReciseMinMax.Count = 0 Then

                Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 151, MsgString)

                Exit Sub

            Else

                ' The message argument array is resized to one element holding the number of
                ' qualifying rows; DefaultButton2 makes No the default answer.
                ReDim MsgString(0)
                MsgString(0) = listaCalValToReciseMinMax.Count

                If Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 150, MsgString) = MsgBoxResult.Yes Then


                    ' The returned value is passed back to ExchangeFillingControlsFlag after the loop,
                    ' restoring the state held before the reset.
                    escludiAttivazione = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)

                    ' The grid is hidden and _isBulkUpdating is set for the duration of the loop;
                    ' both are undone after it, in reverse order.
                    VALUES_ALL.Visible = False
                    VALUES_ALL.Refresh()
                    _isBulkUpdating = True
                    FlagDiChange = False

                    For Each rigaCorrente In listaCalValToReciseMinMax

                        ' Deleted rows are skipped because their current column values cannot be
                        ' read.
                        If Not (rigaCorrente.RowState = DataRowState.Deleted) Then

                            ' Each bound is copied only when it differs, so FlagDiChange is set
                            ' only when a value actually changed.
                            If (DoubleNonNull(rigaCorrente, ("Var_MinEdit")) <> DoubleNonNull(rigaCorrente, ("Var_Min"))) Then

                                rigaCorrente.Item("Var_MinEdit") = rigaCorrente.Item("Var_Min")
                                FlagDiChange = True

                            End If

                            If (DoubleNonNull(rigaCorrente, ("Var_MaxEdit")) <> DoubleNonNull(rigaCorrente, ("Var_Max"))) Then

                                rigaCorrente.Item("Var_MaxEdit") = rigaCorrente.Item("Var_Max")
                                FlagDiChange = True

                            End If

                        End If

                    Next rigaCorrente

                    ' The device change flag and the refresh are applied only if at least one
                    ' bound was copied.
                    If FlagDiChange Then
                        DeviceCalibration.CalibrationImporter.DoNothing()
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                    End If

                    _isBulkUpdating = False

                    ' Puts back the flag value saved before the loop, not a fixed value.
                    DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(escludiAttivazione)

                    VALUES_ALL.Visible = True

                    ' Grid state is restored after the grid is visible again, then the current
                    ' record is reloaded into the detail controls.
                    DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VALUES_ALL)

                    DeviceEditorControlRegistry.ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Clipboard key handling for the grid is delegated entirely to the importer.
    ''' </summary>
    Private Sub HandleValuesGridKeyDown(sender As Object, e As KeyEventArgs) Handles VALUES_ALL.KeyDown
        DeviceCalibration.CalibrationImporter.HandleSuperGridClipboardKey(VALUES_ALL, e)
    End Sub

    ''' <summary>
    ''' Ignored while ShowDetails is true; otherwise the grid selection is cleared before editing
    ''' starts.
    ''' </summary>
    Private Sub VALUES_ALL_BeginEdit(sender As Object, e As GridEditEventArgs) Handles VALUES_ALL.BeginEdit

        If DeviceCalibration.CalibrationImporter.ShowDetails Then

            Return

        End If

        DeviceCalibration.CalibrationImporter.ClearSuperGridSelection(VALUES_ALL)

    End Sub

    ''' <summary>
    ''' Every finished edit marks the device changed. Checkbox editors only re-enable the save
    ''' controls and the Asap2 menu, while every other editor, or a cell without one, goes through
    ''' UpdateChangeFlagAndRefresh. In all cases the current record is reloaded and the grid state
    ''' restored.
    ''' </summary>
    Private Sub VALUES_ALL_EndEdit(sender As Object, e As GridEditEventArgs) Handles VALUES_ALL.EndEdit

        DeviceCalibration.CalibrationImporter.PulisciSelezioneMultiCell(VALUES_ALL)

        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        Dim grid As SuperGridControl = CType(sender, SuperGridControl)
        ' The edited row is located by the event's row index within the primary grid's rows.
        Dim editedRow As GridRow = CType(grid.PrimaryGrid.Rows.Item(e.GridCell.RowIndex), GridRow)

        Select Case True

            Case (editedRow.Cells.Item(e.GridCell.ColumnIndex).EditorType IsNot Nothing)

                If (editedRow.Cells.Item(e.GridCell.ColumnIndex).EditorType.Name = "GridCheckBoxXEditControl") Then

                    DeviceCalibration.CalibrationImporter.SetSaveControlsEnabled(DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag)
                    DeviceCalibration.CalibrationImporter.UpdateAsap2MenuEnabled()

                Else

                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

                End If

            Case Else

                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

        End Select

        LoadDataOfCurrentCalibrationValueRecord()

        DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VALUES_ALL)

    End Sub

    ''' <summary>
    ''' Forwards the clicked column's index to the shared header-click routine.
    ''' </summary>
    Private Sub HandleColumnHeaderClick(sender As Object, e As GridColumnHeaderClickEventArgs) Handles VALUES_ALL.ColumnHeaderClick

        VALUES_ALL_ColumnHeaderMouseClick_Code(CType(e, GridColumnEventArgs).GridColumn.ColumnIndex)

    End Sub

End Class
End Namespace
