Imports App.Devices
Imports AppState
Imports MelriZa

''' <summary>
''' The calibration map FUEL_MAP (3 rpm by 2 load breakpoints, 1-byte cells, edit limits 0..200) in a display window:
''' its cells edited through the table's own boxes and keys reach the simulated ECU's memory; its 2D and 3D charts show the cells.
''' </summary>
<Collection("Displays")>
Public Class CalibrationEditTests

    ''' <summary>The map's first cell in the ECU: calibration T from 4000, FUEL_MAP from its byte 6, axes 5 bytes.</summary>
    Private Const FirstCell As ULong = 4011UL

    Private Shared Function OpenMap(name As String, ByRef grid As DataGridView, Optional ByRef window As Integer = 0) As Controllo_tipo_CalibrationArray
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        ' ENGINE's addresses are known once a window shows one of its channels
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        DisplaySession.OpenRpmDisplay(name & "RPM", 0UL, rpm)
        Dim bytes As Byte() = {10, 20, 30, 40, 50, 1, 2, 3, 4, 5, 6}
        For i = 0 To bytes.Length - 1
            DisplaySession.WriteEcu(4006UL + CULng(i), bytes(i), 1)
        Next
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay(name))
        DisplaySession.PickChannel("FUEL_MAP")
        DisplayState.DisplayForms(w).BuildChannelControls(CtrlTypeEnum._CALIBMAP)
        Dim map = DisplayState.ControlCache(w).Values.Single()
        Dim table = CType(DisplayState.DisplayForms(w).ControlsByKey.Item(map.MyKeyInCollection), Controllo_tipo_CalibrationArray)
        Dim g = DialogDriver.AllControls(table).OfType(Of DataGridView).Single(Function(x) x.Name = "Grid_New")
        Assert.True(DisplaySession.PumpUntil(Function() Cells(g) = "1,2,3 | 4,5,6", 15000), Cells(g))
        grid = g
        window = w
        Return table
    End Function

    Private Shared Function Cells(grid As DataGridView) As String
        Return String.Join(" | ", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))))
    End Function

    ''' <summary>Types text into one of the table's tool bar boxes and presses Return in it.</summary>
    Private Shared Sub TypeAndReturn(box As ToolStripTextBox, text As String)
        box.Text = text
        GetType(ToolStripControlHost).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyPressEventArgs(ChrW(13))})
    End Sub

    ''' <summary>Answers the next value box the table asks with text (the input box's Testo and its OK button).</summary>
    Private Shared Sub AnswerValueBox(text As String)
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo" AndAlso c.Visible,
                               Sub(c)
                                   c.Text = text
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
    End Sub

    ''' <summary>A click on a tool bar button, as the tool bar reports it (Mono's PerformClick raises no ItemClicked).</summary>
    Private Shared Sub Click(bar As ToolStrip, name As String)
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, {New ToolStripItemClickedEventArgs(bar.Items(name))})
    End Sub

    <Fact>
    Public Sub CellEditsOfEveryKindReachTheEcu()
        Dim grid As DataGridView = Nothing
        Dim table = OpenMap("MAPEDIT", grid)
        ' the cell at load 50, rpm 20 (5), its byte the 5th of the cells
        grid.CurrentCell = grid.Rows(1).Cells(1)
        Dim ecu = Function() DisplaySession.ReadEcu(FirstCell + 4UL, 1)
        ' the value box of the tool bar: the value itself
        TypeAndReturn(table.Valore_input_diretto, "77")
        Assert.Equal(77UL, ecu())
        ' the "+-" box: added to the cell
        TypeAndReturn(table.correzione_assoluta_valore, "3")
        Assert.Equal(80UL, ecu())
        ' the "%" box: the cell changed by that percentage
        TypeAndReturn(table.correzione_percentuale_valore, "50")
        Assert.Equal(120UL, ecu())
        ' "+" and "-": one step (the table's smallest, 1) up and down
        table.Form_Editor_KeyDown(New KeyEventArgs(Keys.Add), Keys.Add, 0)
        Assert.Equal(121UL, ecu())
        table.Form_Editor_KeyDown(New KeyEventArgs(Keys.Subtract), Keys.Subtract, 0)
        table.Form_Editor_KeyDown(New KeyEventArgs(Keys.Subtract), Keys.Subtract, 0)
        Assert.Equal(119UL, ecu())
        ' Return in the grid asks for the value
        AnswerValueBox("42")
        table.Grid_KeyPress_codice(Keys.Return)
        Assert.Equal(42UL, ecu())
        Assert.True(DisplaySession.PumpUntil(Function() Cells(grid) = "1,2,3 | 4,42,6", 5000), Cells(grid))
        ' the other cells stay as they were
        Assert.Equal(4UL, DisplaySession.ReadEcu(FirstCell + 3UL, 1))
        Assert.Equal(6UL, DisplaySession.ReadEcu(FirstCell + 5UL, 1))
        ' "L": the cells selected between the first and the last interpolated (row load 40: 1, 2, 9 gives 1, 5, 9)
        grid.CurrentCell = grid.Rows(0).Cells(2)
        TypeAndReturn(table.Valore_input_diretto, "9")
        grid.CurrentCell = grid.Rows(0).Cells(0)
        For Each c In grid.Rows(0).Cells.Cast(Of DataGridViewCell)
            c.Selected = True
        Next
        table.Form_Editor_KeyDown(New KeyEventArgs(Keys.L), Keys.L, 0)
        Assert.Equal(5UL, DisplaySession.ReadEcu(FirstCell + 1UL, 1))
    End Sub

    <Fact>
    Public Sub ValuePastTheEditLimitIsSetToTheLimit()
        Dim grid As DataGridView = Nothing
        Dim table = OpenMap("MAPLIMIT", grid)
        grid.CurrentCell = grid.Rows(0).Cells(0)
        ' FUEL_MAP's cells go from 0 to 200
        AnswerValueBox("250")
        table.Grid_KeyPress_codice(Keys.Return)
        Assert.Equal(200UL, DisplaySession.ReadEcu(FirstCell, 1))
        TypeAndReturn(table.correzione_assoluta_valore, "-300")
        Assert.Equal(0UL, DisplaySession.ReadEcu(FirstCell, 1))
    End Sub

    <Fact>
    Public Sub WithConfirmationOnEditsWaitForF8AndF11UndoesThem()
        Dim grid As DataGridView = Nothing
        Dim table = OpenMap("MAPCONFIRM", grid)
        ' the option "confirm calibration changes with F8"
        DisplayState.MinWidth = 1
        Try
            grid.CurrentCell = grid.Rows(0).Cells(1)
            TypeAndReturn(table.Valore_input_diretto, "55")
            Assert.Equal("1,55,3 | 4,5,6", Cells(grid))
            Assert.Equal(2UL, DisplaySession.ReadEcu(FirstCell + 1UL, 1))
            ' F11 puts the table back as the ECU holds it
            table.Form_Editor_KeyDown(New KeyEventArgs(Keys.F11), Keys.F11, 0)
            Assert.True(DisplaySession.PumpUntil(Function() Cells(grid) = "1,2,3 | 4,5,6", 5000), Cells(grid))
            ' F8 writes the changes
            TypeAndReturn(table.Valore_input_diretto, "66")
            Assert.Equal(2UL, DisplaySession.ReadEcu(FirstCell + 1UL, 1))
            table.Form_Editor_KeyDown(New KeyEventArgs(Keys.F8), Keys.F8, 0)
            Assert.Equal(66UL, DisplaySession.ReadEcu(FirstCell + 1UL, 1))
        Finally
            DisplayState.MinWidth = 0
        End Try
    End Sub

    <Fact>
    Public Sub ChartsShowTheTablesCells()
        Dim grid As DataGridView = Nothing
        Dim table = OpenMap("MAPCHART", grid)
        Dim bar = DialogDriver.AllControls(table).OfType(Of ToolStrip).Single(Function(t) t.Name = "ToolStripVettore")
        Dim charts = DialogDriver.AllControls(table).OfType(Of Nevron.Chart.WinForm.NChartControl).ToList()
        Dim strip = charts.Single(Function(c) c.Name = "StripGrafico")
        Dim chart3d = charts.Single(Function(c) c.Name = "Chart3d")
        grid.CurrentCell = grid.Rows(1).Cells(0)
        ' the 2D chart: the current row's curve over the rpm breakpoints, its values as the ECU holds them, the other row
        Click(bar, "BUTTON12")
        Dim curve = Function(k As Integer)
                        Dim l = CType(strip.Charts(0).Series(k), Nevron.Chart.NLineSeries)
                        Return String.Join(",", Enumerable.Range(0, l.GetDataPointCount()).Select(Function(n) $"{l.XValues(n)}:{l.Values(n)}"))
                    End Function
        Assert.Equal("10:4,20:5,30:6", curve(0))
        Assert.Equal("10:4,20:5,30:6", curve(1))
        Assert.Equal("10:1,20:2,30:3", curve(2))
        ' the 3D chart: the surface of the cells over rpm (X) and load (Z)
        Click(bar, "BUTTON14")
        Assert.True(chart3d.Visible)
        Dim surface = CType(chart3d.Charts(0).Series(0), Nevron.Chart.NGridSurfaceSeries)
        Assert.Equal({10.0, 20.0, 30.0}, surface.XValues.ToArray())
        Assert.Equal({40.0, 50.0}, surface.ZValues.ToArray())
        Assert.Equal(5.0, surface.Data.GetValue(1, 1))
        ' an edited cell shows in the surface
        grid.CurrentCell = grid.Rows(0).Cells(2)
        TypeAndReturn(table.Valore_input_diretto, "9")
        Assert.Equal(9.0, surface.Data.GetValue(2, 0))
    End Sub

    <Fact>
    Public Sub TwoDChartKeepsItsButtonsWhenTheTableIsReadAgain()
        Dim grid As DataGridView = Nothing
        Dim table = OpenMap("MAPSTRIP", grid)
        Dim bar = DialogDriver.AllControls(table).OfType(Of ToolStrip).Single(Function(t) t.Name = "ToolStripVettore")
        Dim strip = DialogDriver.AllControls(table).OfType(Of MenuStrip).Single(Function(t) t.Name = "MenuStrip2d")
        Click(bar, "BUTTON12")
        ' the displays' poll reads the table again while the 2D chart is shown
        table.Ricaricami()
        For Each b In {"BUTTON15", "BUTTON16", "BUTTON17", "BUTTON18", "BUTTON19", "BUTTON32"}
            Assert.True(strip.Items(b).Available, b)
        Next
    End Sub

    <Fact>
    Public Sub TwoDChartColoursButtonOpensTheChartProperties()
        Dim grid As DataGridView = Nothing
        Dim table = OpenMap("MAPCOLOURS", grid)
        Dim bar = DialogDriver.AllControls(table).OfType(Of ToolStrip).Single(Function(t) t.Name = "ToolStripVettore")
        Dim strip = DialogDriver.AllControls(table).OfType(Of MenuStrip).Single(Function(t) t.Name = "MenuStrip2d")
        Click(bar, "BUTTON12")
        Dim shown = False
        DialogDriver.WhenShown(Function(c) c.Name = "_Command1_1" AndAlso c.FindForm().GetType().Name = "GraphPropertiesForm",
                               Sub(c)
                                   shown = True
                                   CType(c, Button).PerformClick()
                               End Sub)
        Click(strip, "BUTTON32")
        DialogDriver.Disarm()
        Assert.True(shown)
    End Sub

    ''' <summary>
    ''' A calibration window (USER\WPMAP.CWD\WPMAP.WDBX) holding FUEL_MAP: its working point (animation on from the table's load) follows the
    ''' axes' reference channels map_rpm and map_load as the ECU holds them.
    ''' </summary>
    <Fact>
    Public Sub WorkingPointFollowsTheAxesChannels()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        DisplaySession.OpenRpmDisplay("WPRPM", 0UL, rpm)
        Dim bytes As Byte() = {10, 20, 30, 40, 50, 1, 2, 3, 4, 5, 6}
        For i = 0 To bytes.Length - 1
            DisplaySession.WriteEcu(4006UL + CULng(i), bytes(i), 1)
        Next
        ' the axes' channels (rpm 20, load 50)
        DisplaySession.WriteEcu(&H20030UL, 20, 1)
        DisplaySession.WriteEcu(&H20031UL, 50, 1)
        Dim folder = Path.Combine(DisplaySession.Data, "USER", "WPMAP.CWD")
        Directory.CreateDirectory(folder)
        Dim ds As New DataSet("DataWindow")
        With ds.Tables.Add("Main")
            For Each c In {"Top", "Left", "Width", "Height", "SmoothingLevel"}
                .Columns.Add(c, GetType(Integer))
            Next
            .Columns.Add("Loggable", GetType(Boolean))
            .Rows.Add(10, 20, 400, 300, 0, False)
        End With
        For Each t In {"CalibrationValue", "CalibrationCurve", "CalibrationMap"}
            With ds.Tables.Add(t)
                For Each c In {"Order", "LocationX", "LocationY", "MemorySize", "SourceVarType", "EFIID", "SamplingType", "CalibrationNumber", "Category", "OffsetFromCalibrationStartAddress", "TwoDChartType"}
                    .Columns.Add(c, GetType(Integer))
                Next
                For Each c In {"DeviceName", "FactoryName", "Address", "Descriptor"}
                    .Columns.Add(c)
                Next
                For Each c In {"MinimumSamplingInterval", "ThreeDChartRotation", "ThreeDChartElevation"}
                    .Columns.Add(c, GetType(Double))
                Next
                For Each c In {"GridIsVisible", "TwoDChartSingleCurve", "ThreeDChartIsVisible"}
                    .Columns.Add(c, GetType(Boolean))
                Next
            End With
        Next
        ' FUEL_MAP from byte 6 of calibration T, read again every second
        ds.Tables("CalibrationMap").Rows.Add(1, 0, 0, 11, 0, 0, 0, 0, 1, 6, 0, "ENGINE", "FUEL_MAP", "0", "T", 1.0, 0.0, 0.0, True, False, False)
        ds.WriteXml(Path.Combine(folder, "WPMAP.WDBX"), XmlWriteMode.WriteSchema)
        ' by its full path, as a workspace names it (the loader upper-cases it below the data folder)
        Dim w = ControlConfiguration.CalibrationWindowLoader.OpenCalibrationWindow(Path.Combine(folder, "WPMAP.CDB"), True, DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS, ZenmeRix.MainModule.PageTabStrip.SelectedTab.Name)
        Assert.True(w >= 0)
        ' closed again
        Try
            Dim map = DisplayState.ControlCache(w).Values.Single()
            Dim table = CType(DisplayState.DisplayForms(w).ControlsByKey.Item(map.MyKeyInCollection), Controllo_tipo_CalibrationArray)
            Dim g = DialogDriver.AllControls(table).OfType(Of DataGridView).Single(Function(x) x.Name = "Grid_New")
            Assert.True(DisplaySession.PumpUntil(Function() Cells(g) = "1,2,3 | 4,5,6", 15000), Cells(g))
            ' the working point (animation is on from the window's load): row of load 50, column of rpm 20
            Dim point = Function() $"{DisplayState.FormStates(w).Lastr_trovato},{DisplayState.FormStates(w).Lastc_trovato}"
            Assert.True(DisplaySession.PumpUntil(Function() point() = "2,2", 5000), point())
            DisplaySession.WriteEcu(&H20030UL, 30, 1)
            DisplaySession.WriteEcu(&H20031UL, 40, 1)
            Assert.True(DisplaySession.PumpUntil(Function() point() = "1,3", 5000), point())
        Finally
            CType(DisplayState.DisplayForms(w).ChildForm, Form).Close()
        End Try
    End Sub

    ''' <summary>A table whose cells are 8 bytes wide (type 1, NbyteSingleValue 8): a cell's value comes from its first four bytes, in either byte order.</summary>
    <Fact>
    Public Sub AnEightByteCellIsReadFromItsFirstFourBytes()
        Dim value As ULong
        Dim cell As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}
        Assert.True(BitSequenceConversion.BitSequenceHelper.TryComputeValueFromBytes(True, 8, 0, value, cell))
        Assert.Equal(&H4030201UL, value)
        Assert.True(BitSequenceConversion.BitSequenceHelper.TryComputeValueFromBytes(False, 8, 0, value, cell))
        Assert.Equal(&H1020304UL, value)
    End Sub
End Class
