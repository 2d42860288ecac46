' The device's database schema written as Schema.txt next to the device file.
<Collection("Device editor")>
Public Class SchemaExportTests

    <Fact>
    Public Sub SchemaListsEveryTableWithItsColumnsSortedByName()
        Dim device = EditorSession.OpenEngine()
        DeviceCalibration.CalibrationImporter.ExportSchemaToFile()
        Dim lines = File.ReadAllLines(Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "Schema.txt"))
        ' Channels is found as a whole line after CalibrationTypes, then a blank line, then its
        ' columns sorted by name as name ; type, Address first.
        Dim channels = Array.IndexOf(lines, "Channels")
        Assert.True(channels > Array.IndexOf(lines, "CalibrationTypes"))
        Assert.Equal("", lines(channels + 1))
        Assert.Equal("Address ; String", lines(channels + 2))
        ' The search stops at the TabCan line, so NByte must come before it.
        Assert.Contains("NByte ; Int32", lines.Skip(channels).TakeWhile(Function(l) l <> "TabCan"))
    End Sub
End Class
