' Memory map (Memory map tab): memory areas added and deleted, the areas numbered (Counter) in
' order after each change.
<Collection("Device editor")>
Public Class MemoryMapTests

    <Fact>
    Public Sub AreasAreAddedAndDeletedAndNumberedInOrder()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        Dim memory = DeviceEditorControlRegistry.ControlRegistry.GetMemory()
        Dim map = device.DeviceDataSet.Tables("MemoryMap")
        Dim before = map.Rows.Count
        memory.AddMemoryArea.PerformClick()
        memory.AddMemoryArea.PerformClick()
        Assert.Equal(before + 2, map.Rows.Count)
        Assert.Equal(before + 2, CInt(map.Rows(before + 1)("Counter")))
        ' the first area picked in the grid is deleted, the others numbered again from 1
        Dim second = map.Rows(1)
        memory.MemoryMapDataGrid.Rows(0).Selected = True
        memory.DeleteMemoryArea.PerformClick()
        Assert.Equal(before + 1, map.Rows.Count)
        Assert.Same(second, map.Rows(0))
        Assert.Equal(Enumerable.Range(1, before + 1).ToArray(), map.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Counter"))).ToArray())
        Assert.True(device.LogicallyDeclaredChangeFlag)
        FullDevice.CloseEditor(editor)
    End Sub

    ' the area added is the one shown: what is typed goes into it, and it stays the one picked in the grid when
    ' the box is left (which binds the grid again)
    <Fact>
    Public Sub TheAreaAddedIsEdited()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = ImportExportTests.LoadEditor(device)
        editor.Show()
        editor.MainTabs.SelectedTab = editor.TabPageMemoryMap
        editor.ExpertMode.PerformClick()
        Dim memory = DeviceEditorControlRegistry.ControlRegistry.GetMemory()
        Dim type = Sub(text As String)
                       memory.MemoryItemDescription.Text = text
                       GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(memory.MemoryItemDescription, {EventArgs.Empty})
                   End Sub
        memory.AddMemoryArea.PerformClick()
        type("first")
        memory.AddMemoryArea.PerformClick()
        Dim shown = memory.MemoryItemDescription.Text
        type("second")
        Dim column = CStr(memory.MemoryItemDescription.Tag)
        Dim descriptions = device.DeviceDataSet.Tables("MemoryMap").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(column))).ToArray()
        Dim picked = memory.MemoryMapDataGrid.SelectedRows.Cast(Of DataGridViewRow).Single().Index
        FullDevice.CloseEditor(editor)
        Assert.Equal("", shown)
        Assert.Equal({"first", "second"}, descriptions)
        Assert.Equal(1, picked)
    End Sub

    ' the grid's columns fit their cells (AllCells) once the areas are bound: the areas' texts read whole
    <Fact>
    Public Sub ColumnsFitTheAreasTexts()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = ImportExportTests.LoadEditor(device)
        editor.Show()
        editor.MainTabs.SelectedTab = editor.TabPageMemoryMap
        editor.ExpertMode.PerformClick()
        Dim memory = DeviceEditorControlRegistry.ControlRegistry.GetMemory()
        memory.AddMemoryArea.PerformClick()
        memory.MemoryItemDescription.Text = "Servizi dell'applicazione"
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(memory.MemoryItemDescription, {EventArgs.Empty})
        memory.AddMemoryArea.PerformClick()
        Dim grid = memory.MemoryMapDataGrid
        Dim cut = (From c In grid.Columns.Cast(Of DataGridViewColumn) Where c.Visible
                   From r In grid.Rows.Cast(Of DataGridViewRow) Where c.Width < r.Cells(c.Index).PreferredSize.Width
                   Select c.Name & " " & CStr(r.Cells(c.Index).FormattedValue)).ToArray()
        FullDevice.CloseEditor(editor)
        Assert.Empty(cut)
    End Sub

    ' the tab's labels read their texts by their tags when it is made, and the grid's headings copy them
    <Fact>
    Public Sub LabelsAndGridHeadingsReadTheirTexts()
        Using form = EditorForm.Open()
            Dim memory = DeviceEditorControlRegistry.ControlRegistry.GetMemory()
            Assert.Equal({"Area", "Start", "Page size", "Pause (ms)"}, {memory.MainTab_Main_GroupBox.Text, memory.Label6.Text, memory.Label10.Text, memory.Label_calibrationpause.Text})
            Assert.Equal({"ID", "Mode"}, {memory.MemoryMapDataGrid.Columns("ID").HeaderText, memory.MemoryMapDataGrid.Columns("MemoryAreaType").HeaderText})
        End Using
    End Sub

    ' a download row saved before is deleted (it stays in the table until the next save): the fields edit the
    ' row shown
    <Fact>
    Public Sub DownloadFieldsEditTheRowShownAfterADeletedOne()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        Dim download = CType(editor.MemoryDownloadTab.Controls(0), IxdeLio.MemoryDownloadControl)
        Dim table = device.DeviceDataSet.Tables("TabDownloadAddresses")
        For Each name In {"first", "second"}
            Dim row = table.NewRow()
            row("ID") = table.Rows.Count : row("Description") = name : row("Type") = "" : row("Size") = 16
            row("Comparison") = 0 : row("ASCII") = 0 : row("MaxDownloadBuffer") = 16 : row("XA_StartAddress") = "0x1000"
            table.Rows.Add(row)
        Next
        table.AcceptChanges()
        download.LeggiValoriRecordMemoryDownload()
        GetType(IxdeLio.MemoryDownloadControl).GetMethod("ButtonDelete_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(download, {Nothing, EventArgs.Empty})
        download.Value_Description.Text = "edited"
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(download.Value_Description, {EventArgs.Empty})
        FullDevice.CloseEditor(editor)
        Assert.Equal("edited", table.Rows(1)("Description"))
    End Sub
End Class
