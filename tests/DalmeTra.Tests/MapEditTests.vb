''' <summary>
''' A map of data/ENGINE.XML (FUEL_MAP: 1-byte cells, 3 rpm by 2 load breakpoints, edit limits 0..200) chosen in the
''' window's tree opens in the grid; a double-click on a cell asks for its value (CalibrationModifier.Grid_key_filter, as
''' the grid calls it) and save as writes the changed cell and the checksum.
''' </summary>
Public Class MapEditTests

    <Fact>
    Public Sub MapCellEditedInTheGridIsSavedWithTheChecksum()
        ' IDLE_SPEED 900, MAX_LOAD 90, the checksum, then FUEL_MAP: rpm 10 20 30, load 40 80, the cells by load row.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 0, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6})
            Dim tree = App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)

            ' The cell at load 80, rpm 20 (5); a value above the edit limit is set to the limit.
            Dim grid = App.State.ApplicationState.CalibrationEditors(0).Grid_New
            App.State.ApplicationState.CalibrationEditors(0).Grid_Filter.SetCurrentCellByBPs(2, 2)
            For Each typed In {"250", "77"}
                DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                       Sub(c)
                                           c.Text = typed
                                           DialogDriver.Press("_comandi_0")
                                       End Sub)
                GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(grid.CurrentCell.ColumnIndex, grid.CurrentCell.RowIndex)})
                If typed = "250" Then Assert.Equal(200, window.Calibration.Calibration_0based_Array(15))
            Next

            Dim file = IO.Path.Combine(window.Data, "MAP.TABX")
            Dim cancelled As Boolean
            CalibrationGrid2.CalibrationGridModule.SaveCalibrationTable(0, file, True, cancelled)
            Dim saved As New DataSet
            saved.ReadXml(file)
            Dim data = Convert.FromBase64String(CStr(saved.Tables("CDFA").Rows(0)("Data")))
            Assert.Equal(New Byte() {10, 20, 30, 40, 80, 1, 2, 3, 4, 77, 6}, data.Skip(6).Take(11).ToArray())
            ' The checksum is the sum of the bytes before it (the map stands after it): 0x84 + 0x03 + 90.
            Assert.Equal(New Byte() {225, 0}, data.Skip(4).Take(2).ToArray())
        End Using
    End Sub
End Class
