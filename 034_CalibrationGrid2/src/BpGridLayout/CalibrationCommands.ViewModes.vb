' Toolbar commands that switch one calibration editor between strip-chart modes (StripRC 2 and 3),
' a 3D chart and the grid. Each command reads the current object index from
' ApplicationState.Calibrations(Index).indice_oggetto. It then uses Is2dVisible, IsGridVisible and
' Is3dVisualization to decide whether to open or close a view. Next it updates the
' OggettoDescrittoreClass visibility flags, the ToolStripVettore button highlights and BUTTON04
' visibility. Last, it calls UpdateChartLayout, or HideGridFilter when the index is negative.
' ApplicationState.Calibrations and ApplicationState.CalibrationEditors are indexed by the same
' Index and must describe the same editor.
Imports GallaNor
Imports App.State
Imports App.Highlight
Imports App.Data
Imports App.MenuLocalization
Imports CalibrationGrid2
Imports CalibrationViewHelper
Imports Chart3dEditor
Imports Calibration.Conversion
Imports DeviceHelpers
Imports StatusBarUpdates

Namespace BpGridLayout
Partial Module CalibrationCommands

    ''' <summary>
    ''' Opens the strip chart as mode 2, or closes it when mode 2 is already showing alongside the
    ''' grid. Example: with the 2D chart visible, the grid hidden and StripRC = 2, the first block
    ''' re-highlights BUTTON12 and exits, so the only visible view is never closed.
    ''' </summary>
    Public Sub SetStripModeTwo(ByVal Index As Integer)
        Dim IndiceOggetto As Integer = ApplicationState.Calibrations(Index).indice_oggetto
        Dim tsi As ToolStripItem

        ' When a 2D chart is open, a chart in StripRC 3 loses its BUTTON13 highlight and 2D flag
        ' before the rebuild below. Any other StripRC with the grid hidden exits at the Else.
        If CalibrationGridModule.Is2dVisible(Index) Then
            If Not CalibrationGridModule.IsGridVisible(Index) Then
                If CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC = 3 Then
                    tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
                    HighlightHelper.ClearHighlight(tsi)
                    If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False
                Else
                    tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
                    HighlightHelper.SetHighlight(tsi)
                    Exit Sub
                End If
            Else
                If CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC = 3 Then
                    tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
                    HighlightHelper.ClearHighlight(tsi)
                    If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False
                End If
            End If
        Else
            ' With no 2D chart open, a new one is built only when HasValuesChanged returns True.
            ' Otherwise BUTTON12 is cleared and nothing changes.
            If Not StripChartHelper.HasValuesChanged(Index) Then
                tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
                HighlightHelper.ClearHighlight(tsi)
                Exit Sub
            End If
        End If

        ' Every path that gets this far turns off the 3D flag and BUTTON14. This keeps the 2D and
        ' 3D views from both being marked visible by this command.
        tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON14")
        HighlightHelper.ClearHighlight(tsi)
        If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).ThreeDChartIsVisible = False

        ' Rebuilds as mode 2 when no 2D chart is open or a different StripRC is showing. The Else
        ' branch is reached only with the grid visible and StripRC already 2, and it closes the
        ' strip chart.
        If Not CalibrationGridModule.Is2dVisible(Index) Or CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC <> 2 Then
            CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC = 2
            Call StripChartHelper.BuildStripChart(Index)

            ' After the rebuild, BUTTON12 is the only one of BUTTON11, BUTTON12 and BUTTON13 left
            ' highlighted.
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON11")
            HighlightHelper.ClearHighlight(tsi)
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
            HighlightHelper.ClearHighlight(tsi)
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
            HighlightHelper.SetHighlight(tsi)
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = True

            ' BUTTON04 stays hidden while a strip chart is open.
            ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), False)

        Else

            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
            HighlightHelper.ClearHighlight(tsi)
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False

            ' BUTTON04 returns only when BPModificabileNelVettoreCorrente is True, and then only
            ' if the calibration is not read-only. When BPModificabileNelVettoreCorrente is False,
            ' its visibility is left as it was.
            If ApplicationState.Calibrations(Index).BPModificabileNelVettoreCorrente Then
                ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(Index).BasicCalibrationInfo.ReadOnlyFlag)
            End If
        End If

        ' A negative indice_oggetto means there is no current object. The guarded flag writes
        ' above were skipped, and the grid filter is hidden instead of laid out.
        If IndiceOggetto < 0 Then
            CalibrationGridModule.HideGridFilter(Index)
        Else
            CalibrationGridModule.UpdateChartLayout(Index, IndiceOggetto)
        End If

        ' Runs after the layout update, so point selection and the strip-state reset apply to the
        ' chart as finally laid out. They happen only when a 2D chart remains visible.
        If CalibrationGridModule.Is2dVisible(Index) Then
            StripChartHelper.SelectNearestPoint(Index, MouseButtons.Left)
            Call StripChartHelper.ResetStripState(Index)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same decision flow as SetStripModeTwo but targets StripRC 3 and BUTTON13.
    ''' Example: with the grid and a StripRC 2 chart visible, the chart is rebuilt as mode 3. With
    ''' StripRC already 3 and the grid visible, the chart is closed.
    ''' </summary>
    Public Sub SetStripModeThree(ByVal Index As Integer)
        Dim IndiceOggetto As Integer = ApplicationState.Calibrations(Index).indice_oggetto
        Dim tsi As ToolStripItem

        If CalibrationGridModule.Is2dVisible(Index) Then
            If Not CalibrationGridModule.IsGridVisible(Index) Then
                If CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC = 2 Then
                    tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
                    HighlightHelper.ClearHighlight(tsi)
                    If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False
                Else
                    tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
                    HighlightHelper.SetHighlight(tsi)
                    Exit Sub
                End If
            Else
                If CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC = 2 Then
                    tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
                    HighlightHelper.SetHighlight(tsi)
                    If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False
                End If
            End If
        Else
            ' As in mode 2, a chart is opened from a closed state only when HasValuesChanged
            ' returns True.
            If Not StripChartHelper.HasValuesChanged(Index) Then
                tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
                HighlightHelper.ClearHighlight(tsi)
                Exit Sub
            End If
        End If

        tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON14")
        HighlightHelper.ClearHighlight(tsi)
        If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).ThreeDChartIsVisible = False

        ' StripRC is set to 3 before BuildStripChart runs, so the rebuild happens after the mode
        ' value has changed.
        If Not CalibrationGridModule.Is2dVisible(Index) Or CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC <> 3 Then
            CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).StripRC = 3
            Call StripChartHelper.BuildStripChart(Index)

            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON11")
            HighlightHelper.ClearHighlight(tsi)
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON12")
            HighlightHelper.ClearHighlight(tsi)
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
            HighlightHelper.SetHighlight(tsi)
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = True

            ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), False)

        Else

            ' Closing path: clears BUTTON13, drops the 2D flag, and restores BUTTON04 under the
            ' same editable and read-only test used by the other commands.
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON13")
            HighlightHelper.ClearHighlight(tsi)
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False

            If ApplicationState.Calibrations(Index).BPModificabileNelVettoreCorrente Then
                ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(Index).BasicCalibrationInfo.ReadOnlyFlag)
            End If

        End If

        If IndiceOggetto < 0 Then
            CalibrationGridModule.HideGridFilter(Index)
        Else
            CalibrationGridModule.UpdateChartLayout(Index, IndiceOggetto)
        End If

        If CalibrationGridModule.Is2dVisible(Index) Then
            StripChartHelper.SelectNearestPoint(Index, MouseButtons.Left)
            Call StripChartHelper.ResetStripState(Index)
        End If

    End Sub

    ''' <summary>
    ''' Toggles the 3D chart. Closing clears only ThreeDChartIsVisible and may restore BUTTON04.
    ''' Opening requires HasMultipleVisibleCells, turns the 2D flag off and the 3D flag on, reloads
    ''' the surface editor and hides BUTTON04.
    ''' </summary>
    Public Sub ToggleThreeDChart(ByVal Index As Integer)
        Dim IndiceOggetto As Integer = ApplicationState.Calibrations(Index).indice_oggetto

        If CalibrationGridModule.Is3dVisualization(Index) Then
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).ThreeDChartIsVisible = False

            If ApplicationState.Calibrations(Index).BPModificabileNelVettoreCorrente Then
                ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(Index).BasicCalibrationInfo.ReadOnlyFlag)
            End If
        Else
            ' When HasMultipleVisibleCells returns False, the 3D chart is not opened. BUTTON14 is
            ' cleared and the layout is left untouched.
            If Not HasMultipleVisibleCells(Index, IndiceOggetto) Then
                Dim tsi As ToolStripItem = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON14")
                HighlightHelper.ClearHighlight(tsi)
                Exit Sub
            End If

            ' Both flags are written before ReloadSettingsAndRefresh and UpdateChartLayout run, so
            ' both calls see the 3D-only state.
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).TwoDChartIsVisible = False
            If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).ThreeDChartIsVisible = True

            Call Surface3dEditor.ReloadSettingsAndRefresh(Index)
            ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), False)
        End If

        If IndiceOggetto < 0 Then
            CalibrationGridModule.HideGridFilter(Index)
        Else
            CalibrationGridModule.UpdateChartLayout(Index, IndiceOggetto)
        End If

    End Sub

    ''' <summary>
    ''' Toggles the grid, with three cases. If the grid is the only visible view, BUTTON10 stays
    ''' highlighted and nothing else happens, so the editor is never left with no view. If the grid
    ''' is visible next to a 2D or 3D chart, it is hidden. If the grid is hidden, it is shown.
    ''' </summary>
    Public Sub UpdateGridVisibility(ByVal Index As Integer)
        Dim IndiceOggetto As Integer = ApplicationState.Calibrations(Index).indice_oggetto
        Dim tsi As ToolStripItem

        If CalibrationGridModule.IsGridVisible(Index) And Not CalibrationGridModule.Is2dVisible(Index) And Not CalibrationGridModule.Is3dVisualization(Index) Then
            tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON10")
            HighlightHelper.SetHighlight(tsi)
        Else
            If CalibrationGridModule.IsGridVisible(Index) Then
                tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON10")
                HighlightHelper.ClearHighlight(tsi)
                ' HighlightFoundCell runs while LastBp1_trovato and LastBp2_trovato still hold
                ' their previous values. Both are then reset to 0.
                CalibrationGridModule.HighlightFoundCell(Index, IndiceOggetto)
                ApplicationState.Calibrations(Index).LastBp2_trovato = 0
                ApplicationState.Calibrations(Index).LastBp1_trovato = 0
                If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).GridIsVisible = False
                ' BUTTON04 is hidden once the grid is hidden. Export targets are refreshed in both
                ' the hide and show branches.
                ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), False)
                Call CalibrationGridModule.RefreshExportTargets()
            Else
                tsi = ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON10")
                HighlightHelper.SetHighlight(tsi)
                If Not IndiceOggetto < 0 Then CType(ApplicationState.Calibrations(Index).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).GridIsVisible = True
                ' MandatoryGridRefresh is set whenever the grid is shown again.
                ApplicationState.Calibrations(Index).MandatoryGridRefresh = True
                If ApplicationState.Calibrations(Index).BPModificabileNelVettoreCorrente Then
                    ' BUTTON04 appears only when the vector is editable, the calibration is not
                    ' read-only and neither a 2D nor a 3D chart is open. Example: showing the grid
                    ' next to an open strip chart leaves BUTTON04 hidden.
                    ApplicationState.CalibrationEditors(Index).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Index).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(Index).BasicCalibrationInfo.ReadOnlyFlag And Not CalibrationGridModule.Is2dVisible(Index) And Not CalibrationGridModule.Is3dVisualization(Index))
                End If
                Call CalibrationGridModule.RefreshExportTargets()
            End If

            ' The layout update runs for both the hide and show cases, but not in the grid-only
            ' case above.
            If IndiceOggetto < 0 Then
                CalibrationGridModule.HideGridFilter(Index)
            Else
                CalibrationGridModule.UpdateChartLayout(Index, IndiceOggetto)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reloads the current object's data through LoadObjectData with bLoaded and False. Menus and
    ''' the status bar are refreshed afterwards on every call.
    ''' </summary>
    Public Sub SaveEditorSettingsAndRefresh(ByVal Index As Integer)
        Dim bLoaded As Boolean
        LoadObjectData(Index, bLoaded, False)
        Dim bMenuEnabled As Boolean

        ' bLoaded starts False and depends on LoadObjectData to set it. When it stays False, the
        ' descriptor tree is marked not loaded, menus are refreshed with False and export targets
        ' are updated. DIRTROVATA_EDITOR is then saved under the "Editor"/"Path" key of the
        ' settings file.
        If Not bLoaded Then
            ApplicationState.Calibrations(Index).AlberoDescrittoreCaricato = False
            Call ComparisonModule.RefreshCalibrationMenus(False)
            Call CalibrationGridModule.RefreshExportTargets()
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsFilePath, "Editor", "Path", ApplicationState.Calibrations(Index).DIRTROVATA_EDITOR, False, False)
        End If

        bMenuEnabled = My.Forms.MainForm.MainToolStripDev.Enabled
        ' These refreshes run whether or not loading succeeded, so menu and status state always
        ' reflect the result of the load above.
        Call MenuLocalizer.UpdateCalibrationMenus()
        Call MenuLocalizer.UpdateMainMenuState()
        Call StatusBarIpUpdater.UpdateIpStatus()
    End Sub

End Module
End Namespace
