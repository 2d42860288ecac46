''' <summary>
''' A curve of data/ENGINE.XML (IDLE_CURVE: 1-byte cells over 3 rpm breakpoints, edit limits 0..200) chosen in the
''' window's tree opens in the grid; a double-click on a cell asks for its value and the table holds it.
''' </summary>
Public Class CurveEditTests

    <Fact>
    Public Sub CurveCellEditedInTheGridGoesIntoTheTable()
        ' The single values, FUEL_MAP, then IDLE_CURVE: rpm 10 20 30, the cells 7 8 9.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("IDLE_CURVE"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            Dim grid = editor.Grid_New
            ' The cell at rpm 20.
            editor.Grid_Filter.SetCurrentCellByBPs(1, 2)
            DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                   Sub(c)
                                       c.Text = "150"
                                       DialogDriver.Press("_comandi_0")
                                   End Sub)
            GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(grid.CurrentCell.ColumnIndex, grid.CurrentCell.RowIndex)})
            Assert.Equal(New Byte() {10, 20, 30, 7, 150, 9}, window.Calibration.Calibration_0based_Array.Skip(17).Take(6).ToArray())
        End Using
    End Sub

    ''' <summary>IDLE_CURVE as a curve of 2-byte values on FUEL_MAP's axis (type 62): the grid holds each value from its own two bytes.</summary>
    <Fact>
    Public Sub CurveOfTwoByteValuesOnASharedAxisShowsEachValue()
        ' FUEL_MAP's rpm 10 20 30, then at byte 17 the values 1000 2000 3000, low byte first.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, &HE8, &H3, &HD0, &H7, &HB8, &HB})
            With window.Calibration.OGGETTI_ARRAY(window.Calibration.FactoryNameDictionary("IDLE_CURVE"))
                .tipo = 62
                .BytesSingolaVar = 2
                .ArrayConAssiCondivisi = True
                .Bp1SharedAxes_Index = window.Calibration.FactoryNameDictionary("FUEL_MAP")
            End With
            Dim tree = App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("IDLE_CURVE"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            Assert.Equal({1000, 2000, 3000}, Enumerable.Range(1, 3).Select(Function(j) App.Data.StartupModule.ContentArray.Vettore_visualizzato(0, 1, j)).ToArray())
        End Using
    End Sub
End Class
