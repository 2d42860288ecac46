' Handles the editing panel's increment inputs and the columns of the group/object tree for the
' calibration in slot myWindowIndex. The absolute and percent increment inputs share one pattern.
' Enter or Validating runs a Validate routine, which checks that the calibration is fully loaded
' and not refreshing its table list, normalises the typed number, stores it on the selected entry
' of OGGETTI_ARRAY and writes it back to the input. Two check boxes keep the absolute/percent
' choice mutually exclusive and mirror it into PercentChange. Tree handlers recompute column
' widths, visibility, comparison columns and sort order when a node expands, and turn Enter,
' Insert, Ctrl+C/V and double-click into edit, copy and paste requests.
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.Controls
Imports GallaNor
Imports LandaVik.CSBComm
Imports ECT_CheckSum_Provider.ECT_Check_Sum_Provider
Imports System.Windows.Forms.Control
Imports Nevron.GraphicsCore
Imports IxneLor
Imports TorriRix
Imports App.State
Imports CalibrationGrid2
Imports Calibration.Conversion

Namespace DalmeTra
Partial Public Class CalibC

    Inherits System.Windows.Forms.UserControl


#Region " Variabili "




#End Region



#Region "Incremento DI disabled"

    ''' <summary>
    ''' Normalises the absolute base increment from AbsIncDI and stores it as IncrementoIngBase. It
    ''' returns without writing anything when the slot index is negative, the editor is not fully
    ''' loaded, the table list is being refreshed, or indice_oggetto is 0.
    ''' </summary>
    Sub ValidateAbsIncDI()
        '22-01-2014   INITIALIZE
        If myWindowIndex < 0 Then Exit Sub
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        '15-01-2014   PER ORA SE IL CARICAMENTO E' IN CORSO ESCO SENZA FARE NULLA
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub
        Dim CalibSlot As Integer = myWindowIndex
        '02-07-2013   RECUPERO I PUNTATORI AL GRUPPO/OGGETTO
        Dim IndicePrimoLivelloG As Integer, IndiceSottoLivello As Integer
        ' Fills the two indexes from the grid's current cell; GetDimensionKind turns them into the
        ' row Y whose Scaling is used for the conversion below.
        Grid_Filter.GetCurrentCellBPsIndexes(IndicePrimoLivelloG, IndiceSottoLivello)
        '22-01-2014   VERIFICA DELL'INDICE FINALE DELL'OGGETTO
        Dim Toggleindex As Integer = ApplicationState.Calibrations(CalibSlot).indice_oggetto
        If Toggleindex = 0 Then Exit Sub
        Dim Y As Integer = CalibrationGridModule.GetDimensionKind(CalibSlot, Toggleindex, IndicePrimoLivelloG, IndiceSottoLivello)


        Dim myDouble As Double = ApplicationState.CalibrationEditors(CalibSlot).AbsIncDI.Value
        With ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex)
            ' Converts the typed engineering value to its raw form and back, using row Y's scaling
            ' and the entry's byte size and sign. The stored value is therefore whatever that
            ' round trip yields, not the number as typed.
            myDouble = .riga(Y).Scaling.BintoingDouble_X(.riga(Y).Scaling.Ingtobin_X(myDouble, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)
        End With
        '21-03-2013-- AGGIORNO IL VALORE SUL DB
        ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex).IncrementoIngBase = myDouble
        'QUI (6) SOLO AGGIORNAMENTO CORRETTO DELLA VARIABILE
        ApplicationState.CalibrationEditors(CalibSlot).AbsIncDI.Value = myDouble
    End Sub
    ''' <summary>
    ''' Enter and Validating on AbsShiftIncDI both go through ValidateAbsShiftincDI, so the value is
    ''' normalised either when the user confirms it or when focus leaves the input.
    ''' </summary>
    Private Sub OnAbsIncDIKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AbsShiftIncDI.KeyDown
        If e.KeyCode = Keys.Enter Then ValidateAbsShiftincDI()
    End Sub
    Private Sub OnAbsIncDIValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AbsShiftIncDI.Validating
        ValidateAbsShiftincDI()
    End Sub

    ''' <summary>
    ''' Same steps as ValidateAbsIncDI, but reads AbsShiftIncDI and stores the result in
    ''' IncrementoIngShift.
    ''' </summary>
    Sub ValidateAbsShiftincDI()
        '22-01-2014   INITIALIZE
        If myWindowIndex < 0 Then Exit Sub
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        '15-01-2014   PER ORA SE IL CARICAMENTO E' IN CORSO ESCO SENZA FARE NULLA
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub
        Dim CalibSlot As Integer = myWindowIndex
        '02-07-2013   RECUPERO I PUNTATORI AL GRUPPO/OGGETTO
        Dim IndicePrimoLivelloG As Integer, IndiceSottoLivello As Integer
        Grid_Filter.GetCurrentCellBPsIndexes(IndicePrimoLivelloG, IndiceSottoLivello)
        '22-01-2014   VERIFICA DELL'INDICE FINALE DELL'OGGETTO
        Dim Toggleindex As Integer = ApplicationState.Calibrations(CalibSlot).indice_oggetto
        If Toggleindex = 0 Then Exit Sub
        Dim Y As Integer = CalibrationGridModule.GetDimensionKind(CalibSlot, Toggleindex, IndicePrimoLivelloG, IndiceSottoLivello)


        Dim myDouble As Double = ApplicationState.CalibrationEditors(CalibSlot).AbsShiftIncDI.Value
        With ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex)
            ' Same raw round trip as for the base increment, so the shift value is also held in a
            ' form the entry's byte size and sign can represent.
            myDouble = .riga(Y).Scaling.BintoingDouble_X(.riga(Y).Scaling.Ingtobin_X(myDouble, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)
        End With
        '21-03-2013-- AGGIORNO IL VALORE SUL DB
        ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex).IncrementoIngShift = myDouble
        'QUI (6) SOLO AGGIORNAMENTO DELLA VARIABILE
        ApplicationState.CalibrationEditors(CalibSlot).AbsShiftIncDI.Value = myDouble
    End Sub
    ''' <summary>
    ''' Runs when AbsCheckBox changes and sets PercCheckBox to the opposite state. Setting
    ''' PercCheckBox raises its own handler, which writes AbsCheckBox back to the state it already
    ''' has, so the exchange ends after one round.
    ''' </summary>
    Private Sub OnPercCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AbsCheckBox.CheckedChanged
        '22-01-2014   INITIALIZE
        If myWindowIndex < 0 Then Exit Sub
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        '15-01-2014   PER ORA SE IL CARICAMENTO E' IN CORSO ESCO SENZA FARE NULLA
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub

        Dim CalibSlot As Integer = myWindowIndex
        Dim Toggleindex As Integer = ApplicationState.Calibrations(CalibSlot).indice_oggetto


        'QUI (7) AGGIORNO O LA BARRA O LA VERA VARIABILE
        If Toggleindex = 0 Then Exit Sub
        PercCheckBox.Checked = Not AbsCheckBox.Checked
        ' PercentChange is True exactly when the absolute box is unchecked, which matches what the
        ' PercCheckBox handler stores.
        ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex).PercentChange = Not AbsCheckBox.Checked

    End Sub
    ''' <summary>
    ''' Mirror of the AbsCheckBox handler. It runs when PercCheckBox changes, keeps AbsCheckBox
    ''' opposite, and stores the percent box's state directly.
    ''' </summary>
    Private Sub OnAbsCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PercCheckBox.CheckedChanged
        '22-01-2014   INITIALIZE
        If myWindowIndex < 0 Then Exit Sub
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        '15-01-2014   PER ORA SE IL CARICAMENTO E' IN CORSO ESCO SENZA FARE NULLA
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub

        Dim CalibSlot As Integer = myWindowIndex
        Dim Toggleindex As Integer = ApplicationState.Calibrations(CalibSlot).indice_oggetto


        'QUI (7) AGGIORNO O LA BARRA O LA VERA VARIABILE
        If Toggleindex = 0 Then Exit Sub
        AbsCheckBox.Checked = Not PercCheckBox.Checked
        ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex).PercentChange = PercCheckBox.Checked

    End Sub
    Private Sub OnPercDIKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PercDI.KeyDown
        If e.KeyCode = Keys.Enter Then ValidatePercDI()
    End Sub
    Private Sub OnPercDIValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PercDI.Validating
        ValidatePercDI()
    End Sub
    ''' <summary>
    ''' Snaps the PercDI value to the input's grid MinValue + n*Increment and stores it as
    ''' IncrementoPercBase; the same guards as the absolute routines apply.
    ''' </summary>
    Sub ValidatePercDI()
        '22-01-2014   INITIALIZE
        If myWindowIndex < 0 Then Exit Sub
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        '15-01-2014   PER ORA SE IL CARICAMENTO E' IN CORSO ESCO SENZA FARE NULLA
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub

        Dim CalibSlot As Integer = myWindowIndex
        Dim Toggleindex As Integer = ApplicationState.Calibrations(CalibSlot).indice_oggetto
        If Toggleindex = 0 Then Exit Sub


        Dim myDouble As Double = ApplicationState.CalibrationEditors(CalibSlot).PercDI.Value
        ' The Double quotient is converted implicitly to Long, which rounds to the nearest whole
        ' step, with halves going to the even step. Example with MinValue 0 and Increment 0.5: 1.3
        ' gives 2.6, then 3, so 1.5 is stored; 1.25 gives 2.5, then 2, so 1.0 is stored. An
        ' Increment of zero makes the quotient infinite or NaN, and the conversion then throws an
        ' overflow.
        Dim myTime As Long = (myDouble - ApplicationState.CalibrationEditors(CalibSlot).PercDI.MinValue) / ApplicationState.CalibrationEditors(CalibSlot).PercDI.Increment
        myDouble = ApplicationState.CalibrationEditors(CalibSlot).PercDI.MinValue + myTime * ApplicationState.CalibrationEditors(CalibSlot).PercDI.Increment

        ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex).IncrementoPercBase = myDouble
        'QUI (8) SOLO AGGIORNAMENTO DELLA VARIABILE
        ApplicationState.CalibrationEditors(CalibSlot).PercDI.Value = myDouble
    End Sub
    Private Sub OnPercShiftDIKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PercShiftDI.KeyDown
        If e.KeyCode = Keys.Enter Then ValidatePercShiftDI()
    End Sub
    Private Sub PercShiftDI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PercShiftDI.Validating
        ValidatePercShiftDI()
    End Sub
    ''' <summary>
    ''' Same grid snapping as ValidatePercDI, applied to PercShiftDI and stored in
    ''' IncrementoPercShift.
    ''' </summary>
    Sub ValidatePercShiftDI()
        '22-01-2014   INITIALIZE
        If myWindowIndex < 0 Then Exit Sub
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        '15-01-2014   PER ORA SE IL CARICAMENTO E' IN CORSO ESCO SENZA FARE NULLA
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub

        Dim CalibSlot As Integer = myWindowIndex
        Dim Toggleindex As Integer = ApplicationState.Calibrations(CalibSlot).indice_oggetto
        If Toggleindex = 0 Then Exit Sub


        Dim myDouble As Double = ApplicationState.CalibrationEditors(CalibSlot).PercShiftDI.Value
        Dim myTime As Long = (myDouble - ApplicationState.CalibrationEditors(CalibSlot).PercShiftDI.MinValue) / ApplicationState.CalibrationEditors(CalibSlot).PercShiftDI.Increment
        myDouble = ApplicationState.CalibrationEditors(CalibSlot).PercShiftDI.MinValue + myTime * ApplicationState.CalibrationEditors(CalibSlot).PercShiftDI.Increment

        ApplicationState.Calibrations(CalibSlot).OGGETTI_ARRAY(Toggleindex).IncrementoPercShift = myDouble
        'QUI (8) SOLO AGGIORNAMENTO DELLA VARIABILE
        ApplicationState.CalibrationEditors(CalibSlot).PercShiftDI.Value = myDouble
    End Sub
#End Region

#Region "new dev-combs----------------------------"
    ''' <summary>
    ''' After a node expands, its column widths and visibility are set first, then comparison
    ''' columns are added or refreshed, then the node is sorted and the tree resized. Sorting last
    ''' means the order also covers comparison columns added just before.
    ''' </summary>
    Private Sub OnTreeNodeRefreshColumns(ByVal sender As Object, ByVal e As AdvTreeNodeEventArgs) Handles ElencoGruppiEOggettiTreeDEV.AfterExpand
        Dim cNode As Node = e.Node
        Me.RidefinisciParametriColonneDEV(cNode)

        '03-02-2014
        Dim CalibSlot As Integer = Me.myWindowIndex
        ' Comparison columns are refreshed here only when a comparison is active for this slot; a
        ' loaded reference calibration is handled separately below.
        If ComparisonModule.HasComparison(CalibSlot) = True Then
            ComparisonModule.RefreshComparisonColumns(CalibSlot, cNode, False)
        End If

        '16-01-2014   ROUTINE IN CASO DI REFERENCEMODE # NESSUNO
        If ApplicationState.Calibrations(CalibSlot).ReferenceCalibrationLoaded Then
            'CODICE PER DISABILITARE IL MODO CONFRONTO
            'VERRA' RIATTIVATO IMMEDIATAMENTE E TUTTE LE VARI FLAG CANCELLATE NEL METODO GESTESTION VIEW
            Dim memCompareMode_idx As Integer = ApplicationState.Calibrations(CalibSlot).finestra_confronto
            ' Saves the five comparison fields so the reference refresh can borrow them and give
            ' them back afterwards.
            Dim memCompareMode_Class As Integer = ApplicationState.Calibrations(CalibSlot).CompareMode_Class
            Dim memCompareMode_ING_Possibile As Boolean = ApplicationState.Calibrations(CalibSlot).CompareMode_ING_Possibile
            Dim memCompareMode_NAME_Possibile As Boolean = ApplicationState.Calibrations(CalibSlot).CompareMode_NAME_Possibile
            Dim memMemCompMode As Integer = ApplicationState.Calibrations(CalibSlot).memberCompareMode
            '30-11-2015  NEL COMMON RIAGGANCIO LA FINESTRA ED IMPOSTO LA CLASSE
            ApplicationState.Calibrations(CalibSlot).finestra_confronto = ApplicationState.Calibrations(CalibSlot).ReferenceCalibrationIndex
            ApplicationState.Calibrations(CalibSlot).CompareMode_Class = 1
            ApplicationState.Calibrations(CalibSlot).CompareMode_ING_Possibile = False
            ApplicationState.Calibrations(CalibSlot).CompareMode_NAME_Possibile = False
            ApplicationState.Calibrations(CalibSlot).memberCompareMode = 1

            ComparisonModule.RefreshComparisonColumns(CalibSlot, cNode, False)

            ' Restoring all five fields after the refresh leaves the calibration's own comparison
            ' settings as they were, for code that reads them later.
            ApplicationState.Calibrations(CalibSlot).finestra_confronto = memCompareMode_idx
            ApplicationState.Calibrations(CalibSlot).CompareMode_Class = memCompareMode_Class
            ApplicationState.Calibrations(CalibSlot).CompareMode_ING_Possibile = memCompareMode_ING_Possibile
            ApplicationState.Calibrations(CalibSlot).CompareMode_NAME_Possibile = memCompareMode_NAME_Possibile
            ApplicationState.Calibrations(CalibSlot).memberCompareMode = memMemCompMode
        End If

        Me.OrdinaColonne(cNode)
        Me.AutoResizeTree(False)
    End Sub

    ''' <summary>
    ''' Resets and sorts the columns of parentnode, but only if it is expanded, then of each direct
    ''' child, expanded or not. It does not call itself, so grandchildren are not visited. Children
    ''' that have no column set return early inside RidefinisciParametriColonneDEV.
    ''' </summary>
    Sub RidefinisciParametriColonneDEV_tuttiiNodi_ricorsivo(ByVal parentnode As Node)

        If parentnode.Expanded = True Then
            Me.RidefinisciParametriColonneDEV(parentnode)
            Me.OrdinaColonne(parentnode)
        End If

        For Each myCNode As Node In parentnode.Nodes
            Me.RidefinisciParametriColonneDEV(myCNode)
            Me.OrdinaColonne(myCNode)
        Next

    End Sub
    Sub RidefinisciParametriColonneDEV(ByVal parentnode As Node)
        ' A node with no column headers of its own has nothing to size, so it is left alone.
        If parentnode.NodesColumns.Count = 0 Then Exit Sub

        Select Case CalibrationGridModule.ColumnsResizeMode

            ' Mode 1 lets every column size itself to its content and header, with no relative
            ' share.
            Case 1
                For Each myColHeader As DevComponents.AdvTree.ColumnHeader In parentnode.NodesColumns

                    myColHeader.Width.AutoSizeMinHeader = True
                    myColHeader.Width.AutoSize = True
                    myColHeader.Width.Relative = 0
                Next

            ' Any other mode gives fixed relative shares that add up to 100: name 29, description
            ' 40, notes 4, value 10, unit 10, comparison 7. Only the value column also auto-sizes.
            ' These lines assume the six keyed columns exist on the node.
            Case Else

                parentnode.NodesColumns("cname").Width.AutoSizeMinHeader = True
                parentnode.NodesColumns("cname").Width.AutoSize = False
                parentnode.NodesColumns("cname").Width.Relative = 29

                parentnode.NodesColumns("cdesc").Width.AutoSizeMinHeader = True
                parentnode.NodesColumns("cdesc").Width.AutoSize = False
                parentnode.NodesColumns("cdesc").Width.Relative = 40

                parentnode.NodesColumns("cnotes").Width.AutoSizeMinHeader = True
                parentnode.NodesColumns("cnotes").Width.AutoSize = False
                parentnode.NodesColumns("cnotes").Width.Relative = 4

                parentnode.NodesColumns("cvalue").Width.AutoSizeMinHeader = True
                parentnode.NodesColumns("cvalue").Width.AutoSize = True
                parentnode.NodesColumns("cvalue").Width.Relative = 10

                parentnode.NodesColumns("cunit").Width.AutoSizeMinHeader = True
                parentnode.NodesColumns("cunit").Width.AutoSize = False
                parentnode.NodesColumns("cunit").Width.Relative = 10

                parentnode.NodesColumns("ccomparison").Width.AutoSizeMinHeader = True
                parentnode.NodesColumns("ccomparison").Width.AutoSize = False
                parentnode.NodesColumns("ccomparison").Width.Relative = 7
        End Select

        ' Mode 1 shows only names, mode 2 only descriptions, any other value shows both.
        ' Stretching to fill is turned on only when ColumnsResizeMode is exactly 0. For example,
        ' resize mode 2 still gets the relative widths above, but no column stretches.
        Select Case CalibrationGridModule.ColumnsVisibility
            Case 1  'Visualizzo solo VARIABILI
                parentnode.NodesColumns("cname").Visible = True
                parentnode.NodesColumns("cdesc").Visible = False
                If CalibrationGridModule.ColumnsResizeMode = 0 Then
                    parentnode.NodesColumns("cname").StretchToFill = True
                Else
                    parentnode.NodesColumns("cname").StretchToFill = False
                End If

            Case 2  'Visualizzo solo DESCRIZIONI
                parentnode.NodesColumns("cname").Visible = False
                parentnode.NodesColumns("cdesc").Visible = True
                If CalibrationGridModule.ColumnsResizeMode = 0 Then
                    parentnode.NodesColumns("cdesc").StretchToFill = True
                Else
                    parentnode.NodesColumns("cdesc").StretchToFill = False
                End If
            Case Else
                parentnode.NodesColumns("cname").Visible = True
                parentnode.NodesColumns("cdesc").Visible = True

                ' With both text columns visible, only the description stretches in mode 0, so the
                ' name column keeps its relative width.
                If CalibrationGridModule.ColumnsResizeMode = 0 Then
                    parentnode.NodesColumns("cname").StretchToFill = False
                    parentnode.NodesColumns("cdesc").StretchToFill = True
                Else
                    parentnode.NodesColumns("cname").StretchToFill = False
                    parentnode.NodesColumns("cdesc").StretchToFill = False
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Finds the first column whose DisplayIndex equals SortedColumn and sorts the node by it in
    ''' the global SortMode. It sorts only when the column's direction differs from the wanted one,
    ''' so a repeat call costs nothing. A SortMode other than Ascending or Descending leaves the
    ''' order unchanged.
    ''' </summary>
    Sub OrdinaColonne(ByVal parentnode As Node)
        Dim SortingWay As SortOrder = CalibrationGridModule.SortMode
        For Each myColHeader As DevComponents.AdvTree.ColumnHeader In parentnode.NodesColumns
            If myColHeader.DisplayIndex = CalibrationGridModule.SortedColumn Then
                Select Case SortingWay
                    Case SortOrder.Ascending
                        If myColHeader.SortDirection <> eSortDirection.Ascending Then
                            myColHeader.SortDirection = eSortDirection.Ascending
                            myColHeader.Sort(False)
                        End If
                    Case SortOrder.Descending
                        If myColHeader.SortDirection <> eSortDirection.Descending Then
                            myColHeader.SortDirection = eSortDirection.Descending
                            myColHeader.Sort(True)
                        End If
                End Select
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Keyboard shortcuts apply only when a node is selected and its tag's DrawMode is
    ''' Draw_Normale. A node without a DataKey takes the DrawMode of a freshly created NodeTag.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ElencoGruppiEOggettiTreeDEV.KeyDown
        '01-08-2014
        Dim CalibSlot As Integer = Me.myWindowIndex
        If ApplicationState.CalibrationEditors(CalibSlot).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then Exit Sub
        Dim tree_draw_mode As member_tree_draw
        Dim myTreeTag As Object = ApplicationState.CalibrationEditors(CalibSlot).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey

        If myTreeTag Is Nothing Then
            Dim cTag As New CalibrationTreeView.CalibrationTreeBuilder.NodeTag
            tree_draw_mode = cTag.DrawMode
        Else
            tree_draw_mode = CType(myTreeTag, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).DrawMode
        End If
        'SE SIAMO IN UNO DEI CASI SPECIALI NON EFFETTUO TASTI RAPIDI
        If tree_draw_mode <> member_tree_draw.Draw_Normale Then Exit Sub

        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter opens an edit only for exactly one selected node. It is marked handled
                ' before the pending-request check, so the key is consumed even when no edit
                ' starts.
                If ApplicationState.CalibrationEditors(CalibSlot).ElencoGruppiEOggettiTreeDEV.SelectedNodes.Count <> 1 Then Exit Sub
                e.Handled = True
                If Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso Then Exit Sub

                ' Asks the grid module to act on the current selection; the two True arguments are
                ' the same ones the double-click handler passes, except its last one.
                Call CalibrationGridModule.OnCalibrationTreeSelectionChanged(CalibSlot, True, True)

            ' With Shift and Control both held on Insert, paste runs first and copy second.
            Case Keys.Insert
                If e.Shift Then INCOLLA_oggetto_DEV(CalibSlot)
                If e.Control Then COPIA_oggetto_DEV(CalibSlot)

                '04-08-2014
            Case Keys.C
                '01-07-2014
                If e.Control Then COPIA_oggetto_DEV(CalibSlot)

            ' Ctrl+V pastes like Shift+Insert, and Ctrl+C above copies like Ctrl+Insert.
            Case Keys.V
                If e.Control Then INCOLLA_oggetto_DEV(CalibSlot)


        End Select
    End Sub

    ''' <summary>
    ''' Despite its name, this handles NodeDoubleClick. It is ignored while an edit request or array
    ''' load is pending; otherwise it makes the same selection call as Enter. Its last argument is
    ''' whether Panel2 of the main splitter is collapsed, not a fixed True.
    ''' </summary>
    Private Sub OnTreeNodeMouseDown(ByVal sender As Object, ByVal e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles ElencoGruppiEOggettiTreeDEV.NodeDoubleClick
        '01-08-2014
        Dim CalibSlot As Integer = Me.myWindowIndex
        If Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso Then Exit Sub
        '01-08-2014
        Call CalibrationGridModule.OnCalibrationTreeSelectionChanged(CalibSlot, True, ApplicationState.CalibrationEditors(CalibSlot).MainSplitContainer1.Panel2Collapsed)
    End Sub

#End Region


End Class
End Namespace
