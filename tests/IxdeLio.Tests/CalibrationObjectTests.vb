' Calibration objects: values of the active descriptor, added after its last object; increments (the
' steps the calibration editors change values by), added under a name not yet used (a used one is
' refused with its message and asked again).
<Collection("Device editor")>
Public Class CalibrationObjectTests

    Private Shared Sub Answer(name As String, Optional thenAfterMessage As String = Nothing)
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = name
                                   DialogDriver.Press("_comandi_0")
                                   If thenAfterMessage Is Nothing Then Return
                                   DialogDriver.WhenShown(Function(b) TypeOf b Is Button AndAlso b.FindForm().GetType().Name = "MessageBoxForm",
                                                          Sub(b)
                                                              Answer(thenAfterMessage)
                                                              CType(b, Button).PerformClick()
                                                          End Sub)
                               End Sub)
    End Sub

    <Fact>
    Public Sub IncrementIsAddedUnderAFreeNameWithTheDefaultSteps()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        Dim increments = DeviceEditorControlRegistry.ControlRegistry.GetIncrements()
        Answer("fine")
        increments.Increments_Navigator_Aggiungi.PerformClick()
        ' a name in use (whatever its case): message 11, then the name is asked again
        Answer("FINE", "coarse")
        increments.Increments_Navigator_Aggiungi.PerformClick()
        Dim table = device.DeviceDataSet.Tables("Increments")
        Dim fine = table.Select("ID = 'FINE'").Single()
        Assert.Equal(0, CInt(fine("Type")))
        Assert.Equal(0.5, CDbl(fine("PercentageSmallIncrement")))
        Assert.Equal(5.0, CDbl(fine("PercentageLargeIncrement")))
        Assert.Single(table.Select("ID = 'COARSE'"))
        Assert.True(device.LogicallyDeclaredChangeFlag)
        FullDevice.CloseEditor(editor)
    End Sub

    <Fact>
    Public Sub ValuesAreAddedAfterTheLastObjectOfTheDescriptor()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        Dim proposed As New List(Of String)
        For i = 1 To 2
            ' the offset the input box proposes is taken
            DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                   Sub(c)
                                       proposed.Add(c.Text)
                                       DialogDriver.Press("_comandi_0")
                                   End Sub)
            DeviceCalibration.CalibrationImporter.AddCalibrationItem("CalibrationValues")
        Next
        Dim values = device.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = 'MAIN'")
        ' the descriptor's first value is a float, the next ones bytes, each placed after the last object
        Assert.Equal({32, 1}, values.Select(Function(r) CInt(r("NByte"))).ToArray())
        Assert.Equal({"0", "32"}, proposed.ToArray())
        Assert.Equal({0, 32}, values.Select(Function(r) CInt(r("OffsetByte"))).ToArray())
        FullDevice.CloseEditor(editor)
    End Sub
End Class
