' The lists the channel editor offers, read from the installed language file.
<Collection("Device editor")>
Public Class ChannelListsTests

    <Fact>
    Public Sub RepresentationsAreReadInOrderAndFoundByTheirText()
        Dim options = DeviceCalibration.CalibrationImporter.LoadLanguageOptions()
        Assert.Equal({0, 1, 2, 3, 4, 5}, options.Select(Function(o) o.Item2).ToArray())
        Assert.Equal("Hexadecimal", options(2).Item1)
        Assert.Equal(LandaVik.LorneNex.REPRESENTATION_TYPE_INDEXLIST.TEXT, DeviceCalibration.CalibrationImporter.FindRepresentationType(options, "Text"))
        ' a text no entry has gives the first representation
        Assert.Equal(LandaVik.LorneNex.REPRESENTATION_TYPE_INDEXLIST.UNSIGNED_INT_TO_DECIMAL, DeviceCalibration.CalibrationImporter.FindRepresentationType(options, "?"))
    End Sub

    <Theory>
    <InlineData(0, 5)>
    <InlineData(3, 40)>
    <InlineData(7, 640)>
    Public Sub LoggerPeriodCodeGivesMilliseconds(code As Short, ms As Short)
        Assert.Equal(ms, DeviceCalibration.CalibrationImporter.FromRangeCode(code))
    End Sub
End Class
