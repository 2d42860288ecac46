' Loads the calibration array record selected in MyNavigator's binding source into the ArrayBar
' items and the axis grids held by ControlRegistry, then marks the Address item as in error when
' the record's byte range falls outside the active descriptor's address range. _arrayKind decides
' which group of grids is refreshed: shared axes, curves, maps or cuboids, with one variable or
' breakpoint grid per axis. The fill runs with CalibrationImporter's filling-controls flag
' switched on and then restored, so control change events raised while values are written can tell
' a programmatic load from a user edit. The non-ELF address and size check runs last, after that
' flag is back to its earlier value.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports IxdeLio.Generico
Imports DevComponents.DotNetBar.Controls
Imports ECTDbClassLibrary
Imports LandaVik
Imports IxneLor
Imports GallaNor
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports DeviceContext

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits UserControl

#Region "Private Variables"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Call this after the navigator moves to another record. It does nothing while details are
    ''' already being shown or controls are being filled, while the current descriptor is disabled,
    ''' before the navigator is initialised, or once _isInitialized is set.
    ''' </summary>
    Public Sub LoadDataOfCurrentCalibrationArrayRecord()
        ' ShowDetails is set to True below for the length of the fill, so this check stops a
        ' re-entrant call triggered by the fill's own control updates.
        If CalibrationImporter.ShowDetails Then Exit Sub
        If ControlRegistry.EditorFlagFillingControls Then Exit Sub

        If Not EditorStartup.CurrentDescriptor.Enabled Then Exit Sub
        If Not Navigator_inizializzato Then Exit Sub
        If _isInitialized Then Exit Sub

        ' A missing navigator or binding source exits without touching the UI. An empty list also
        ' hides the splitter container, so no stale record stays on screen.
        If Not MyNavigator Is Nothing Then
            If MyNavigator.BindingSource IsNot Nothing Then
                If MyNavigator.BindingSource.List.Count = 0 Then
                    ArraysMainSplitterContainer.Visible = False
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        ' The returned previous value is handed back in the outer Finally, not reset to False, so
        ' a caller that already had the flag on still has it on after this method returns.
        Dim prevstate As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
        Try

        ' When Navigator_text is disabled the toolbar and grids are left as they are, but the
        ' out-of-range check below still runs on the current row.
        If Navigator_text.Enabled Then
            CalibrationImporter.ShowDetails = True
            ' The inner Try makes sure ShowDetails is cleared even if one of the grid or toolbar
            ' updates throws.
            Try

            If Not ArraysMainSplitterContainer.Visible Then
                ArraysMainSplitterContainer.Visible = True
            End If
            Dim Tipo As Integer
            Dim EquiSpaced As Boolean
            ' Item 1 gets the record's Address for every array kind, before the kind-specific
            ' branch. The same item is flagged as in error later by the range check.
            ArrayBar.ChangeItem(1, , CStr(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Item("Address")))
            ' Each branch follows one order: refresh the type list, bind the group columns, then
            ' refresh each axis grid with its column prefix, configure its scaling row and update
            ' its formula state. After the grids it recalculates the size and refreshes the groups
            ' from the matching DeviceDataSet table.
            Select Case _arrayKind
                Case 0 ' Constant/String Array
                    AggiornaTipoInListaArray()
                    Tipo = CInt(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Item("Type"))

                    ' Visualizzazione eventuale informazione su assegnazione ad un gruppo
                    ' di questo descrittore
                    CalibrationImporter.BindGroupColumns(MyNavigator, Groups)
                    ' The unlink-from-group control is usable only when at least one row of the
                    ' Groups grid is selected after binding.
                    eliminaLinkAGruppo.Enabled = Groups.SelectedRows.Count > 0

                    ' Shared axes have a single breakpoint grid and no variable grid, so
                    ' ApplyIncrementId is not called in this branch.
                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetSharedAxesBp1(), "BreakPoint1_")


                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetSharedAxesBp1())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetSharedAxesBp1())

                    RicalcolaSize()
                    CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetSharedAxesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("CalibrationSharedAxes"))

                Case 1 ' Curve
                    AggiornaTipoInListaArray()
                    ' 07/11/2011
                    Tipo = CInt(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Item("Type"))
                    ' EquiSpaced is read only when the table has that column. Without it, item 10
                    ' is left as it was.
                    If DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Table.Columns.Contains("EquiSpaced") Then
                        EquiSpaced = CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("EquiSpaced"))
                        Select Case Tipo
                            Case 7, 8 ' 3D map
                                ' For types 7 and 8 EquiSpaced is forced to False in the
                                ' underlying row. Because that edits the data, the device's change
                                ' flag is raised and the change-flag refresh is called. A row with
                                ' Type 7 and EquiSpaced True therefore ends with EquiSpaced False,
                                ' and item 10 shows False.
                                If EquiSpaced = True Then
                                    DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("EquiSpaced") = False
                                    EquiSpaced = False
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                                End If
                        End Select
                        ' EquiSpaced property add the 18/11/2013
                        ArrayBar.ChangeItem(10, , EquiSpaced)
                    Else
                    End If
                    ' Visualizzazione eventuale informazione su assegnazione ad un gruppo
                    ' di questo descrittore
                    CalibrationImporter.BindGroupColumns(MyNavigator, Groups)
                    eliminaLinkAGruppo.Enabled = Groups.SelectedRows.Count > 0

                    ' Curves refresh two grids: the variable grid with prefix "Var_", which also
                    ' gets ApplyIncrementId, and the first breakpoint grid with prefix
                    ' "BreakPoint1_".
                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCurvesVar(), "Var_")
                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetCurvesVar())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetCurvesVar())
                    ' preferenza utente 29/11/2011
                    CalibrationImporter.ApplyIncrementId(ControlRegistry.GetCurvesVar())

                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCurvesBp1(), "BreakPoint1_")

                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetCurvesBp1())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetCurvesBp1())


                    RicalcolaSize()
                    CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetCurvesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("CalibrationCurves"))


                ' Maps add a second breakpoint grid with prefix "BreakPoint2_". Unlike curves,
                ' EquiSpaced is only shown here and is never forced to False.
                Case 2 ' Map
                    AggiornaTipoInListaArray()
                    ' 07/11/2011
                    Tipo = CInt(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Item("Type"))

                    ' EquiSpaced property add the 18/11/2013
                    If DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Table.Columns.Contains("EquiSpaced") Then ArrayBar.ChangeItem(10, , CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("EquiSpaced")))
                    ' Visualizzazione eventuale informazione su assegnazione ad un gruppo
                    ' di questo descrittore
                    CalibrationImporter.BindGroupColumns(MyNavigator, Groups)
                    eliminaLinkAGruppo.Enabled = Groups.SelectedRows.Count > 0


                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetMapsVar(), "Var_")
                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetMapsVar())

                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetMapsVar())
                    CalibrationImporter.ApplyIncrementId(ControlRegistry.GetMapsVar())

                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetMapsBp1(), "BreakPoint1_")

                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetMapsBp1())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetMapsBp1())


                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetMapsBp2(), "BreakPoint2_")

                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetMapsBp2())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetMapsBp2())

                    RicalcolaSize()
                    CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetMapsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("CalibrationMaps"))

                ' Cuboids refresh four grids: the variable grid plus three breakpoint grids with
                ' prefixes "BreakPoint1_" to "BreakPoint3_". Only the variable grid gets
                ' ApplyIncrementId.
                Case 3 ' Cuboid
                    AggiornaTipoInListaArray()
                    Tipo = CInt(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Item("Type"))
                    ' EquiSpaced property add the 18/11/2013
                    If DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Table.Columns.Contains("EquiSpaced") Then ArrayBar.ChangeItem(10, , CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("EquiSpaced")))
                    ' Visualizzazione eventuale informazione su assegnazione ad un gruppo
                    ' di questo descrittore
                    CalibrationImporter.BindGroupColumns(MyNavigator, Groups)
                    eliminaLinkAGruppo.Enabled = Groups.SelectedRows.Count > 0

                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsVar(), "Var_")
                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsVar())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsVar())
                    CalibrationImporter.ApplyIncrementId(ControlRegistry.GetCuboidsVar())

                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsBp1(), "BreakPoint1_")
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsBp1())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsBp1())

                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsBp2(), "BreakPoint2_")
                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsBp2())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsBp2())

                    AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsBp3(), "BreakPoint3_")
                    ' Lancio il modulo di visualizzazione variabili/breakpoint associate all'oggetto corrente
                    CalibrationImporter.ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsBp3())
                    CalibrationImporter.UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsBp3())
                    RicalcolaSize()
                    CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetCuboidsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item("CalibrationCuboids"))

            End Select
            ' The name and description columns are chosen by the selected language number appended
            ' to "VarNameL" and "DescL", so language 2 reads "VarNameL2" and "DescL2".
            ' StringaNonNull supplies the text for each item.
            If MyNavigator.BindingSource.List.Count > 0 Then
                ArrayBar.ChangeItem(15, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "VarNameL" & CStr(SharedVars.extern_Selected_Language)))
                ArrayBar.ChangeItem(16, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "DescL" & CStr(SharedVars.extern_Selected_Language)))
                ' ASAPName is optional in the table. When it is missing, item 17 is sent with no
                ' value and False as its last argument, not True.
                If DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Table.Columns.Contains("ASAPName") Then
                    ArrayBar.ChangeItem(17, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "ASAPName"), , , True)
                Else
                    ArrayBar.ChangeItem(17, , , , , False)
                End If
                ' ASAP3UsesELFAddress is also optional. When it is missing, item 18 gets False as
                ' its value and as its last argument.
                If DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Table.Columns.Contains("ASAP3UsesELFAddress") Then
                    ArrayBar.ChangeItem(18, , CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("ASAP3UsesELFAddress")), , , True)
                Else
                    ArrayBar.ChangeItem(18, , False, , , False)
                End If
                ArrayBar.ChangeItem(70, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "Notes"))
                ArrayBar.ChangeItem(0, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "FactoryName"))

                ArrayBar.ChangeItem(5, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "NByte"))
                ArrayBar.ChangeItem(3, , StringModule.StringaNonNull(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow), "OffsetByte"))
                ArrayBar.ChangeItem(8, , CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("Signed")))
                ' Item 9 starts as True only when ELFVarType equals 3. Both branches below send
                ' item 9 again with False as its last argument, and the non-ELF branch also sets
                ' its value to False.
                ArrayBar.ChangeItem(9, , CByte(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("ELFVarType")) = 3, , , False)
                ' On a device that is not ELF-oriented, items 7 and 9 are cleared. On an
                ' ELF-oriented device the ASAP2 export check runs, item 60 takes Exportable, and
                ' item 7 takes UseMaxSize when that column exists.
                If Not ActiveDevice.CurrentDevice.ElfOriented Then
                    ArrayBar.ChangeItem(7, , False, , , False)
                    ArrayBar.ChangeItem(9, , False, , , False)
                    ' riga inserita il 23/09/20 --------
                Else
                    CheckExportToAsap2_Method()
                    ' riga inserita il 13/01/21 --------
                    ArrayBar.ChangeItem(60, , CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("Exportable")))
                    ' fine inserimento 13/01/21 ---------------
                    If DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Table.Columns.Contains("UseMaxSize") Then
                        ArrayBar.ChangeItem(7, , CBool(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row.Item("UseMaxSize")), , , True)
                    Else
                        ArrayBar.ChangeItem(7, , False, , , False)
                    End If
                    ' fine inserimento 23/09/20 ---------
                    ArrayBar.ChangeItem(9, , , , , False)
                    ' riga aggiunta il 20/02/2014
                End If

                ' Open is read without a column check, unlike the optional columns above, so every
                ' table shown here must have it.
                ArrayBar.ChangeItem(61, , CBool(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow).Item("Open")), , , True)

            End If ' If MyNavigator.BindingSource.List.Count > 0 Then

            Finally
            CalibrationImporter.ShowDetails = False
            End Try
        End If ' If Navigator_text.Enabled Then

        '---- Check per vedere se il descrittore e' fuori range---------------
        Dim conta As Integer
        Dim buffStartCheck As Long
        Dim buffEndCheck As Long
        ' CreaMappaIndirizziDescrittori fills this list with one Range_Type per descriptor. Each
        ' entry gives an id and an inclusive range from partenza to arrivo.
        Dim MappaDescrittori As New List(Of ECTDevice.Range_Type)
        Dim AddressesAreOutsideElf As Boolean = False

        ActiveDevice.CurrentDevice.CreaMappaIndirizziDescrittori(MappaDescrittori)

        ' Only the first entry whose id matches the active descriptor name is checked. If none
        ' matches, AddressesAreOutsideElf stays False and the error mark is cleared.
        For conta = 0 To MappaDescrittori.Count - 1
            If MappaDescrittori.Item(conta).id = ActiveDevice.CurrentDevice.NomeDesAttivo Then
                ' Address and NByte are parsed by StringModule.ValTollerante_BinEsaDecSeparatori
                ' and converted to Long. The end is inclusive: Address 0x1000 with NByte 16 gives
                ' an end of 0x100F. Against a range of 0x1000 to 0x100F that fits, but NByte 17
                ' gives 0x1010, which is past arrivo and sets the error.
                buffStartCheck = CType(StringModule.ValTollerante_BinEsaDecSeparatori(CStr(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow).Item("Address"))), Long)
                buffEndCheck = buffStartCheck + CType(StringModule.ValTollerante_BinEsaDecSeparatori(CStr(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow).Item("NByte"))), Long) - 1
                If buffStartCheck < MappaDescrittori.Item(conta).partenza Or buffEndCheck > MappaDescrittori.Item(conta).arrivo Then
                    AddressesAreOutsideElf = True
                End If
                Exit For
            End If
        Next conta

        ' The error mark on item 1 is set or cleared on every call, so a record that passes the
        ' check removes a mark left by the previous record.
        If AddressesAreOutsideElf Then
            ArrayBar.SetItemIsInError(1, True)

        Else
            ArrayBar.SetItemIsInError(1, False)

        End If
        Finally
        ' This restore runs whether or not the fill threw, so the flag never stays stuck on after
        ' a failed load.
        CalibrationImporter.ExchangeFillingControlsFlag(prevstate)
        End Try
        ' The non-ELF address and size check runs after the flag is restored and outside both Try
        ' blocks, on the same current row. The controls it updates are therefore not treated as
        ' part of the fill.
        VerificaIndirizzoESizePerDatabaseNonELF_array(DirectCast(DirectCast(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row, System.Data.DataRow))

    End Sub

#End Region ' Public Methods

End Class
End Namespace
