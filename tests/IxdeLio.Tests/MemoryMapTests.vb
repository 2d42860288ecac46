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
End Class
