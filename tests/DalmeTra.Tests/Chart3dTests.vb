''' <summary>
''' The 3D view of a map (the grid's BUTTON14, CalibrationCommands.ToggleThreeDChart; data/ENGINE.XML's SPARK_MAP, 3 rpm by
''' 3 load breakpoints) opens with its edit and working-point marks.
''' </summary>
Public Class Chart3dTests

    <Fact>
    Public Sub MapOpensInThe3dView()
        ' The single values, FUEL_MAP, IDLE_CURVE, then SPARK_MAP: rpm 10 20 30, load 20 40 60, the cells 1..9 by load row.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9, 10, 20, 30, 20, 40, 60, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("SPARK_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON14")
            Assert.True(CalibrationGrid2.CalibrationGridModule.Is3dVisualization(0))
            Assert.Equal(2, editor.Chart3d.Watermarks.Count)
        End Using
    End Sub

    <Fact>
    Public Sub MapOfTwoLoadRowsOpensInThe3dView()
        ' FUEL_MAP: rpm 10 20 30, load 40 80, both load rows shown.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6})
            Dim tree = App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON14")
            Assert.True(CalibrationGrid2.CalibrationGridModule.Is3dVisualization(0))
        End Using
    End Sub
End Class
