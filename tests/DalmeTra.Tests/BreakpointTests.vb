''' <summary>
''' Breakpoint editing of a map: the grid's BP button (BUTTON04) puts the axes in edit; a double-click on an axis header
''' asks for its value (CalibrationModifier.Grid_key_filter, as the grid calls it), a value above the edit limit (255) is
''' set to the limit, and the table holds the new axis.
''' </summary>
Public Class BreakpointTests

    <Fact>
    Public Sub MapAxisEditedInTheGridGoesIntoTheTable()
        ' FUEL_MAP: rpm 10 20 30 (bytes 6-8), load 40 80, the cells.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON04")
            Assert.True(window.Calibration.BPsInFaseEditazione)

            ' The rpm breakpoint 20 (the second column).
            Dim grid = editor.Grid_New
            For Each typed In {"300", "25"}
                DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                       Sub(c)
                                           c.Text = typed
                                           DialogDriver.Press("_comandi_0")
                                       End Sub)
                ' A click on the header picks the breakpoint, the double-click edits it.
                Dim header = New DataGridViewCellMouseEventArgs(1, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {header})
                GetType(DataGridView).GetMethod("OnColumnHeaderMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {header})
                If typed = "300" Then Assert.Equal(255, window.Calibration.Calibration_0based_Array(7))
            Next
            Assert.Equal(New Byte() {10, 25, 30, 40, 80}, window.Calibration.Calibration_0based_Array.Skip(6).Take(5).ToArray())
        End Using
    End Sub
End Class
