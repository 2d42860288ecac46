''' <summary>
''' The map grid's corrections besides a typed value: a percentage typed in the window's percent box and confirmed with
''' Enter (CalibC's key handler, CalibrationModifier mode 3), and + / Shift + + on the grid (the window's key handling,
''' the step buttons), each on the current cell within the edit limits.
''' </summary>
Public Class GridCorrectionTests

    Private Shared Sub Key(editor As DalmeTra.CalibC, handler As String, sender As Object, data As Keys)
        GetType(DalmeTra.CalibC).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {sender, New KeyEventArgs(data)})
    End Sub

    <Fact>
    Public Sub PercentAndStepsChangeTheCurrentCell()
        ' FUEL_MAP: rpm 10 20 30, load 40 80, the cells by load row (edit limits 0..200).
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 50, 6})
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            editor.Grid_Filter.SetCurrentCellByBPs(2, 2)
            Dim cell = Function() window.Calibration.Calibration_0based_Array(15)

            ' +20 % of 50.
            editor.correzione_percentuale_valore.Text = "20"
            Key(editor, "HandleValueKeyDown", editor.correzione_percentuale_valore, Keys.Enter)
            Assert.Equal(60, cell())
            ' A percentage past the edit limit stops at it.
            editor.correzione_percentuale_valore.Text = "300"
            Key(editor, "HandleValueKeyDown", editor.correzione_percentuale_valore, Keys.Enter)
            Assert.Equal(200, cell())

            ' - and Shift + - on the grid (the percent box keeps the focus after its edit, and a sign typed there is no
            ' step): the device gives no increments, so - takes a 255th of the edit range (1), Shift a hundredth (2).
            editor.Grid_New.Focus()
            Key(editor, "HandleGridKeyDown", editor.Grid_New, Keys.Subtract)
            Assert.Equal(199, cell())
            Key(editor, "HandleGridKeyDown", editor.Grid_New, Keys.Subtract Or Keys.Shift)
            Assert.Equal(197, cell())
        End Using
    End Sub
End Class
