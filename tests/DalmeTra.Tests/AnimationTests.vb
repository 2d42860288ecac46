''' <summary>
''' Live animation of a map from the chart-value server (the main menu's RemotableChartValueGetSet, which the charting tool
''' fills): with the charting tool open, the editor's periodic step (ChartAnimator.UpdateAnimatedCharts) reads the values
''' of the map's axis channels (its reference channels, device Channels rows) and marks the grid's cell they fall in.
''' </summary>
Public Class AnimationTests

    <Fact>
    Public Sub MapFollowsTheChannelValuesOfTheServer()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            window.Calibration.FormLoaded = True
            ' The charting tool is open (the periodic check finds its window) when the map is opened.
            App.State.ApplicationState.IsReadOnly = True
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)

            ' The server with the charting tool's values of the two channels (rpm 21, load 79).
            Dim server As New RemotableChartValueGetSetTypeLib.RemotableChartValueGetSetTypeLibClass
            server.SetChartingToolChannelValue(window.Calibration.Device_selezionato_DeviceKey, window.Calibration.device_selezionato_descrizione_IDSymbol, "ENGINE_RPM", 21)
            server.SetChartingToolChannelValue(window.Calibration.Device_selezionato_DeviceKey, window.Calibration.device_selezionato_descrizione_IDSymbol, "ENGINE_LOAD", 79)
            App.Data.StartupModule.ChartValueGetSet = server
            App.Data.StartupModule.SharedChartChannel = New GallaNor.ECTSharedChartingTooolChannelValueClass()
            Try
                ChartAnimation.ChartAnimator.UpdateAnimatedCharts()
            Finally
                App.State.ApplicationState.IsReadOnly = False
            End Try
            Dim grid = editor.Grid_New
            ' rpm 20 and load 80, the second breakpoints: that cell is marked in the grid.
            Assert.Equal(2, window.Calibration.LastBp1_trovato)
            Assert.Equal(2, window.Calibration.LastBp2_trovato)
            Assert.NotEqual(grid.Rows(1).Cells(0).Style.BackColor, grid.Rows(1).Cells(1).Style.BackColor)
            Assert.Equal(grid.Rows(1).Cells(0).Style.BackColor, grid.Rows(1).Cells(2).Style.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub MarkerStaysOnItsCellWhileTheChannelsHoldTheirValues()
        ' The interval search of a tick (ChartAnimator.InterpolateGridSelection) on FUEL_MAP, whose cell rpm 20 / load 80
        ' (the second breakpoints) an earlier tick found; the channels read rpm 20 and load 80 on two ticks running.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            window.Calibration.FormLoaded = True
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            window.Calibration.LastBp1_trovato = 2
            window.Calibration.LastBp2_trovato = 2
            ChartAnimation.ChartAnimator.InterpolateGridSelection(0, 20, 80)
            Dim marked = {window.Calibration.ChartVar_animated_pre_Bp1_BP, window.Calibration.ChartVar_animated_pre_Bp2_BP}
            ' The next tick, with the same values, keeps the marker there.
            ChartAnimation.ChartAnimator.InterpolateGridSelection(0, 20, 80)
            Assert.Equal(marked, {window.Calibration.ChartVar_animated_pre_Bp1_BP, window.Calibration.ChartVar_animated_pre_Bp2_BP})
        End Using
    End Sub
End Class
