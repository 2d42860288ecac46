''' <summary>
''' Breakpoint editing of a map: the grid's BP button (BUTTON04) puts the axes in edit; a double-click on an axis header
''' asks for its value (CalibrationModifier.Grid_key_filter, as the grid calls it), a value above the edit limit (255) is
''' set to the limit, and the table holds the new axis, kept in order with its cells; a breakpoint added in place of a hidden
''' duplicate (BUTTON05) and its interpolated cells reach the table on the confirmation (BUTTON08, F8); right after the add
''' the grid draws every shown column, the duplicate shown again among them.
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
                ' The axis is kept in order, the cells move with their breakpoint: rpm 10 30 255.
                If typed = "300" Then Assert.Equal(255, window.Calibration.Calibration_0based_Array(8))
            Next
            Assert.Equal(New Byte() {10, 25, 255, 40, 80, 1, 3, 2, 4, 6, 5}, window.Calibration.Calibration_0based_Array.Skip(6).Take(11).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub BreakpointAddedToTheAxisIsKeptOnConfirm()
        ' FUEL_MAP: rpm 10 10 20 (the first a hidden duplicate), load 40 80, cells 100 100 120 / 10 10 30.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 10, 20, 40, 80, 100, 100, 120, 10, 10, 30})
            ' Array edits of a file's table wait for the confirmation (F8), as the editor's start sets it by default.
            CalibrationGrid2.CalibrationGridModule.ItemFlags(0) = True
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON04")
            ' The first shown rpm header (10) picked, "Add a breakpoint" with 12, then confirm.
            AddBreakpointAtFirstHeader(editor.Grid_New, "12")
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON08")
            CalibrationGrid2.CalibrationGridModule.ItemFlags(0) = False
            Assert.Equal(New Byte() {10, 12, 20, 40, 80, 100, 104, 120, 10, 14, 30}, window.Calibration.Calibration_0based_Array.Skip(6).Take(11).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ColumnShownAgainByTheAddIsDrawn()
        ' FUEL_MAP: rpm 10 10 20 (the first a hidden duplicate); the editor fills a narrow window, as the program's panel
        ' holds it, so the grid is narrow while the map chosen in the tree loads and wider once it is laid out.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 10, 20, 40, 80, 100, 100, 120, 10, 10, 30}), host As New Form With {.Width = 700, .Height = 600}
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            editor.Dock = DockStyle.Fill
            host.Controls.Add(editor)
            host.Show()
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("FUEL_MAP"))
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON04")
            ' The rpm header 10 picked, "Add a breakpoint" with 12: rpm 10 12 20, the first 10 shown again.
            AddBreakpointAtFirstHeader(editor.Grid_New, "12")
            ' The columns the grid draws.
            editor.Grid_New.Refresh()
            Assert.Equal({"10", "12", "20"}, editor.Grid_New.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Displayed).Select(Function(c) CStr(c.HeaderCell.Value)))
        End Using
    End Sub

    ''' <summary>Picks the first shown axis header (column 1) and adds a breakpoint with the value typed (BUTTON05).</summary>
    Private Shared Sub AddBreakpointAtFirstHeader(grid As DataGridView, typed As String)
        Dim header = New DataGridViewCellMouseEventArgs(1, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {header})
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = typed
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
        BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON05")
    End Sub
End Class
