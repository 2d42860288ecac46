' Handles the chart toolbar, chart refresh and current-cell tracking for one calibration editor,
' chosen by the index i into ApplicationState.Calibrations and
' ApplicationState.CalibrationEditors. Toolbar buttons either toggle a setting on the selected
' object's descriptor in OGGETTI_ARRAY or move the grid's current cell one breakpoint along an
' axis, and then rebuild the strip chart and, for moves, the 3D surface. An object index of 0 in
' indice_oggetto makes the toolbar handler and UpdateCurrentCellIndexes exit early, and
' RefreshChartView sets it to 0 after closing the array view.
' CalibrationGridModule.ShowHiddenItems and IsSyncing are set for the length of a call so that a
' nested call returns at once.
Imports System.Data.SqlClient
Imports LandaVik
Imports DevComponents.AdvTree
Imports TalvaLor
Imports GallaNor
Imports App.State
Imports App.Data
Imports App.Highlight
Imports CalibrationGrid
Imports CalibrationGrid2
Imports CalibrationViewHelper
Imports Chart3dEditor
Imports DeviceHelpers
Imports Calibration.Conversion
Imports CalibrationTreeView
Imports FocusHelpers

Namespace BpGridLayout
Partial Module CalibrationCommands

    ''' <summary>
    ''' Applies one toolbar command, named by tipo_freccia, to editor i. Names that match no Case do
    ''' nothing beyond the flag handling.
    ''' </summary>
    Public Sub HandleToolbarButton2(ByVal i As Integer, ByVal tipo_freccia As String)


        ' ShowHiddenItems acts as a guard here: it is checked first, set for the body, and cleared
        ' at the end, so a call made while this one runs returns without acting.
        If CalibrationGridModule.ShowHiddenItems Then Exit Sub

        Dim oggetto_corrente As Integer

        oggetto_corrente = ApplicationState.Calibrations(i).indice_oggetto

        'il grafico non e' selezionato
        If oggetto_corrente = 0 Then Exit Sub

        CalibrationGridModule.ShowHiddenItems = True

        Dim current_cell_bp2_index As Integer
        Dim current_cell_bp1_index As Integer

        ' Fills the two locals with the current cell's indexes, bp2 first and then bp1. They are
        ' read once before the Select, so every navigation case below works from the position
        ' before the move.
        ApplicationState.CalibrationEditors(i).Grid_Filter.GetCurrentCellBPsIndexes(current_cell_bp2_index, current_cell_bp1_index)

        Select Case tipo_freccia

            Case "BUTTON15" 'One Curve

                ' Toggles OneCurve on the selected object's descriptor and makes the button
                ' highlight match the new value: highlighted when True, cleared when False.
                If DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).OneCurve Then
                    'disattiviamo onecurve
                    DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).OneCurve = False
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(i).MenuStrip2d.Items("BUTTON15"))
                Else
                    DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).OneCurve = True
                    HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(i).MenuStrip2d.Items("BUTTON15"))
                End If

                ' The strip chart is rebuilt after the flag changes so it is drawn with the new
                ' OneCurve value.
                StripChartHelper.BuildStripChart(i)


            Case "BUTTON32"

                ' Clears the button's highlight and reapplies the 2D chart colours.
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(i).MenuStrip2d.Items("BUTTON32")) 'disabilita zoom picture
                ApplicationState.CalibrationEditors(i).ColoriGrafico2d()

            Case "BALH" 'allineamento orizzontale delle BP2 rispetto alle BP1

                ' Stores the alignment in memory and saves it to the device settings as "0". BALV
                ' below is the mirror case: it saves "1", clears BALH's highlight and sets the
                ' split to Vertical.
                StartupModule.Chart2dVerticalAlignment = False
                StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceKey, "Editor_2DChart_Alignment", "Vertical", "0")
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(i).MenuStrip2d.Items("BALV"))
                ApplicationState.CalibrationEditors(i).SplitGridE2D.Orientation = Orientation.Horizontal
                StripChartHelper.BuildStripChart(i)

            Case "BALV"

                StartupModule.Chart2dVerticalAlignment = True
                StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceKey, "Editor_2DChart_Alignment", "Vertical", "1")
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(i).MenuStrip2d.Items("BALH"))
                ApplicationState.CalibrationEditors(i).SplitGridE2D.Orientation = Orientation.Vertical
                StripChartHelper.BuildStripChart(i)

            Case "BUTTON18"

                ' BUTTON18 and BUTTON19 step along bp1 when StripRC is 1 or 2, and along bp2 for
                ' any other value. BUTTON16 and BUTTON17 step along bp2 only when StripRC is 2,
                ' and along bp1 otherwise.
                If DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).StripRC = 2 Or DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).StripRC = 1 Then
                    ' The index > 1 test keeps the lowest index at 1. At index 1 the cell does not
                    ' move, but the charts below are still rebuilt.
                    If current_cell_bp1_index > 1 Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index, current_cell_bp1_index - 1)

                        ' If the checked bp1 column is not displayed, the grid is scrolled with
                        ' SetFirstDisplayedBp1.
                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp1IsDisplayed(current_cell_bp1_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp1()

                    End If
                Else
                    If current_cell_bp2_index > 1 Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index - 1, current_cell_bp1_index)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp2IsDisplayed(current_cell_bp2_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp2()

                    End If
                End If

                ' Both charts are redrawn whether or not the cell moved.
                StripChartHelper.BuildStripChart(i)
                Surface3dEditor.RefreshChart(i)

            Case "BUTTON19"

                If DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).StripRC = 2 Or DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).StripRC = 1 Then
                    ' The < Bp1Count test stops the index at the count. With Bp1Count = 8 and the
                    ' cell at 8, nothing moves. At 7 it moves to 8.
                    If current_cell_bp1_index < DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).Bp1Count Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index, current_cell_bp1_index + 1)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp1IsDisplayed(current_cell_bp1_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp1()

                    End If

                Else
                    If current_cell_bp2_index < DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).Bp2Count Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index + 1, current_cell_bp1_index)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp2IsDisplayed(current_cell_bp2_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp2()

                    End If
                End If

                StripChartHelper.BuildStripChart(i)
                Surface3dEditor.RefreshChart(i)

            Case "BUTTON16"

                ' StripRC = 2 sends this button along bp2. Every other value sends it along bp1,
                ' the opposite split from BUTTON18 and BUTTON19.
                If DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).StripRC = 2 Then
                    If current_cell_bp2_index > 1 Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index - 1, current_cell_bp1_index)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp2IsDisplayed(current_cell_bp2_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp2()

                    End If
                Else
                    If current_cell_bp1_index > 1 Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index, current_cell_bp1_index - 1)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp1IsDisplayed(current_cell_bp1_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp1()

                    End If
                End If

                StripChartHelper.BuildStripChart(i)
                Surface3dEditor.RefreshChart(i)
            Case "BUTTON17"

                If DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).StripRC = 2 Then
                    ' Same upper bound as BUTTON19, tested against Bp2Count on this branch and
                    ' Bp1Count on the other.
                    If current_cell_bp2_index < DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).Bp2Count Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index + 1, current_cell_bp1_index)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp2IsDisplayed(current_cell_bp2_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp2()

                    End If
                Else
                    If current_cell_bp1_index < DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto_corrente), GallaNor.OggettoDescrittoreClass).Bp1Count Then
                        ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(oggetto_corrente, current_cell_bp2_index, current_cell_bp1_index + 1)

                        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp1IsDisplayed(current_cell_bp1_index) Then ApplicationState.CalibrationEditors(i).Grid_Filter.SetFirstDisplayedBp1()

                    End If
                End If

                StripChartHelper.BuildStripChart(i)
                Surface3dEditor.RefreshChart(i)

        End Select

        ' Cleared after every case, so the next toolbar call is accepted.
        CalibrationGridModule.ShowHiddenItems = False

    End Sub


    ''' <summary>
    ''' True only when both axes have more than one visible breakpoint. With a count of 0 or 1 the
    ''' result is False.
    ''' </summary>
    Public Function HasMultipleVisibleCells(ByVal i As Integer, ByVal oggetto As Integer) As Boolean

        Dim k As Integer
        Dim visibili_bp1 As Short = 0
        Dim visibili_bp2 As Short

        ' The loop runs up to Count, so the last breakpoint is counted too. With Bp1Count = 4,
        ' indexes 1 to 4 are tested.
        For k = 1 To DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto), GallaNor.OggettoDescrittoreClass).Bp1Count
            If ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp1IsVisible(k) Then visibili_bp1 += 1
        Next

        visibili_bp2 = 0
        ' A count of 0 skips the loop body, so that axis stays at 0 visible and the result is
        ' False.
        For k = 1 To DirectCast(ApplicationState.Calibrations(i).OGGETTI_ARRAY(oggetto), GallaNor.OggettoDescrittoreClass).Bp2Count
            If ApplicationState.CalibrationEditors(i).Grid_Filter.GetBp2IsVisible(k) Then visibili_bp2 += 1
        Next

        ' And evaluates both sides. With 3 visible bp1 and 1 visible bp2 the result is False.
        If visibili_bp1 > 1 And visibili_bp2 > 1 Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Closes the array view of the selected object and returns the editor to its tree view.
    ''' IsSyncing stops nested calls from running while one is in progress.
    ''' </summary>
    Public Sub RefreshChartView(ByVal i As Integer)

        If IsSyncing Then Exit Sub
        IsSyncing = True

        Dim oggetto_corrente As Integer
        Dim finestra_confronto As Integer
        Dim colorato As Boolean

        ' When an explicit load was requested, only the search visibility is checked and the
        ' editor is redrawn.
        If ApplicationState.Calibrations(i).richiesta_esplicita_di_caricamento Then
            ApplicationState.CalibrationEditors(i).VerificaVisiblityRicerca()
            ApplicationState.CalibrationEditors(i).Refresh()
            IsSyncing = False
        Else
            ' The close sequence below runs only when the vector flag is set for i and Panel1 of
            ' the main split is collapsed. Otherwise the call only clears IsSyncing.
            If CalibrationGridModule.IsVectorFlagSet(i) Then
                If ApplicationState.CalibrationEditors(i).MainSplitContainer1.Panel1Collapsed Then
                    ' The object index is captured here, before indice_oggetto is set to 0 further
                    ' down, so HighlightFoundCell and ConfirmArrayEdit still receive the object
                    ' that was open.
                    oggetto_corrente = ApplicationState.Calibrations(i).indice_oggetto
                    If CalibrationGridModule.AreBpsInEditPhase(i) Then CalibrationGridModule.UpdateToolbarForDevice(i)
                    ApplicationState.CalibrationEditors(i).modificamenu_separator.Visible = False
                    ApplicationState.CalibrationEditors(i).modificamenu.Visible = False
                    CalibrationGridModule.HideGridFilter(i)
                    If ApplicationState.Calibrations(i).FormLoaded Then
                        ' The found cell is highlighted only after the form has loaded and while
                        ' BUTTON20 on the online toolbar is visible.
                        If ApplicationState.CalibrationEditors(i).GetToolbarItemVisibility(ApplicationState.CalibrationEditors(i).ToolStripOnLine.Items("BUTTON20")) Then CalibrationGridModule.HighlightFoundCell(i, oggetto_corrente)
                    End If
                    CalibrationGridModule.ConfirmArrayEdit(My.Forms.MainForm, i, oggetto_corrente)
                    CalibrationGridModule.SetFilterEnabled(i, True)
                    CalibrationGridModule.HideGridFilter(i)
                    CalibrationGridModule.SetArrayCalibrationView(i, False)
                    ApplicationState.CalibrationEditors(i).Grid_Filter.ClearAll()
                    ApplicationState.CalibrationEditors(i).VerificaVisiblityRicerca()
                    finestra_confronto = ApplicationState.Calibrations(i).finestra_confronto
                    ' A negative finestra_confronto skips the comparison window. A window index of
                    ' 0 or more is recoloured only if its own vector flag is set.
                    If Not finestra_confronto < 0 Then
                        If CalibrationGridModule.IsVectorFlagSet(finestra_confronto) Then CalibrationGridModule.ColorizeComparison(finestra_confronto, True, colorato, False)
                    End If
                    ' With indice_oggetto at 0, HandleToolbarButton2 and UpdateCurrentCellIndexes
                    ' exit early until another object is selected.
                    ApplicationState.Calibrations(i).indice_oggetto = 0
                    GridCalibration.ReorderObjectsAndReport(i, True, False)
                    ApplicationState.CalibrationEditors(i).Refresh()
                    ' Focus returns to the groups-and-objects tree, and its selection-changed code
                    ' runs so the editor matches the selected node.
                    FocusUtilities.TryFocusAdvTree(ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV)
                    ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
                End If
            End If
            IsSyncing = False
        End If

    End Sub


    ''' <summary>
    ''' Returns False at once when an explicit load was requested. Otherwise it refreshes the
    ''' comparison data for i, and for its comparison window when that index is not -1, then
    ''' recalculates and updates the tree values.
    ''' </summary>
    Public Function LoadChartWindow(ByVal i As Integer) As Boolean

        If Not ApplicationState.Calibrations(i).richiesta_esplicita_di_caricamento Then

            ' carica campi confronto
            ComparisonModule.RefreshComparisonDisplay(i, True, False)
            If ApplicationState.Calibrations(i).finestra_confronto <> -1 Then
                ComparisonModule.RefreshComparisonDisplay(ApplicationState.Calibrations(i).finestra_confronto, True, False)
            End If

            ComparisonModule.RecalculateWithReference(i, True)

            ' Node 0 is read only when the tree has nodes, so an empty tree skips the value
            ' update.
            If ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                Call CalibrationTreeBuilder.UpdateNodeValues(i, ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
            End If

            'se dobbiamo confrontare i macro-campioni...
            If CalibrationGridModule.IsVectorFlagSet(i) Then

                ' With the vector flag set, the result of TryCommitCalibration is returned.
                ' Without it, the function falls through to True.
                LoadChartWindow = TryCommitCalibration(i)
                Exit Function
            End If

        Else
            LoadChartWindow = False
            Exit Function
        End If

        LoadChartWindow = True

    End Function

    ''' <summary>
    ''' Copies the grid's current cell into the 3D chart's marker positions and then updates the
    ''' correction display.
    ''' </summary>
    Public Sub UpdateCurrentCellIndexes(ByVal i As Integer)

        Dim oggetto_corrente As Integer

        oggetto_corrente = ApplicationState.Calibrations(i).indice_oggetto

        'il grafico non e' selezionato
        If oggetto_corrente = 0 Then Exit Sub

        ' The method exits while Dentro_Grid_EnterCell is set and also before the form has loaded.
        If ApplicationState.Calibrations(i).Dentro_Grid_EnterCell Then Exit Sub

        If Not ApplicationState.Calibrations(i).FormLoaded Then Exit Sub

        Call CalibrationGridModule.RefreshSelectedCell(i)

        Dim current_cell_bp2_index As Integer
        Dim current_cell_bp1_index As Integer

        ApplicationState.CalibrationEditors(i).Grid_Filter.GetCurrentCellBPsIndexes(current_cell_bp2_index, current_cell_bp1_index)

        ' When both indexes are 0, nothing below runs and the chart markers keep their previous
        ' positions.
        If current_cell_bp2_index = 0 And current_cell_bp1_index = 0 Then Exit Sub

        'imposta l'oggetto corrente e Aggiorna posizione barre
        ApplicationState.CalibrationEditors(i).extern_current_x_index = (current_cell_bp1_index - (CalibrationGridModule.GetFirstVisibleBp1Index(i, oggetto_corrente)))
        ' The markers use offsets from the first visible breakpoint, not absolute indexes. With a
        ' bp1 index of 5 and a first visible bp1 of 3, extern_current_x_index becomes 2. The bp2
        ' index gives the z offset the same way.
        ApplicationState.CalibrationEditors(i).extern_current_z_index = (current_cell_bp2_index - (CalibrationGridModule.GetFirstVisibleBp2Index(i, oggetto_corrente)))
        ApplicationState.CalibrationEditors(i).Chart3d.Refresh()

        ' The correction display is updated only when the filter reports exactly one selected
        ' cell. Multi-cell selections stop after the chart refresh.
        If Not ApplicationState.CalibrationEditors(i).Grid_Filter.GetOnlyOneSelected Then Exit Sub

        CalibrationGridModule.UpdateCorrectionDisplay(i)

    End Sub


End Module
End Namespace
