' Calibration objects: values, curves, maps and cuboids of the active descriptor (and, on an ELF device,
' its shared axes and formulas), each added after its last object (an object the descriptor cannot lay out, such as one without its scaling, refuses the
' next with message 35); increments (the steps the calibration editors change values by), added under
' a name not yet used (a used one is refused with its message and asked again).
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

    ''' <summary>Adds an object of the table to the active descriptor at the offset the input box
    ''' proposes (returned); a message shown instead is answered and its text returned in message.</summary>
    Private Shared Function AddAtProposedOffset(table As String, Optional ByRef message As String = Nothing) As String
        Dim proposed As String = Nothing, shown As String = Nothing
        DialogDriver.WhenShown(Function(c) (TypeOf c Is TextBox AndAlso c.Name = "Testo") OrElse (TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm"),
                               Sub(c)
                                   Dim box = c.FindForm()
                                   If TypeOf c Is TextBox Then
                                       proposed = c.Text
                                       DialogDriver.Press("_comandi_0")
                                   Else
                                       shown = DialogDriver.MessageText(box)
                                       CType(c, Button).PerformClick()
                                   End If
                               End Sub)
        DeviceCalibration.CalibrationImporter.AddCalibrationItem(table)
        message = shown
        Return proposed
    End Function

    <Fact>
    Public Sub CurvesMapsAndCuboidsAreAddedAfterTheLastObjectWithTheirScaling()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        ' a scaling (Scalings tab: the scaling editor's OK, then its name)
        DialogDriver.Press("_cmd_0")
        EditorForm.AnswerInputBoxes("linear")
        DeviceEditorControlRegistry.ControlRegistry.GetScalings().Scalings_Navigator_Aggiungi.PerformClick()
        Dim proposed As New List(Of String)
        For Each table In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
            proposed.Add(AddAtProposedOffset(table))
            ' the new object's values and axes given the scaling, as its grid sets them
            Dim added = device.DeviceDataSet.Tables(table).Select("CalibrationTypeID = 'MAIN'").Single()
            For Each c In added.Table.Columns.Cast(Of DataColumn).Where(Function(x) x.ColumnName.EndsWith("_ScalingID"))
                added(c) = "LINEAR"
            Next
        Next
        ' a word curve (2 bytes), a word map (3), a cuboid (4), each after the one before
        Assert.Equal({"0", "2", "5"}, proposed.ToArray())
        Assert.Equal(5, CInt(device.DeviceDataSet.Tables("CalibrationCuboids").Rows(0)("OffsetByte")))
        Assert.Equal("9", AddAtProposedOffset("CalibrationCurves"))
        Assert.True(device.LogicallyDeclaredChangeFlag)
        FullDevice.CloseEditor(editor)
    End Sub

    <Fact>
    Public Sub AnObjectWithoutItsScalingRefusesTheNextAndIsNamed()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        AddAtProposedOffset("CalibrationCurves")
        device.DeviceDataSet.Tables("CalibrationCurves").Rows(0)("FactoryName") = "IDLE_CURVE"
        Dim message As String = Nothing
        Assert.Null(AddAtProposedOffset("CalibrationMaps", message))
        Assert.Contains("IDLE_CURVE", message)
        Assert.Empty(device.DeviceDataSet.Tables("CalibrationMaps").Rows)
        FullDevice.CloseEditor(editor)
    End Sub

    <Fact>
    Public Sub SharedAxesAndFormulasOfAnElfDeviceLayOutTheDescriptor()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ElfBindingTests.BindElf(form)
            Dim device = DeviceContext.ActiveDevice.CurrentDevice
            FullDevice.NewDescriptor(device, "MAIN")
            ' an ELF device's descriptor stands at a symbol of its ELF; chosen, the calibration tabs are loaded
            device.DeviceDataSet.Tables("CalibrationTypes").Select("ID = 'MAIN'").Single()("Address") = "table"
            DeviceCalibration.CalibrationImporter.InitializeDeviceEditor()
            ' a formula of the descriptor (Formulas tab: its ID asked)
            EditorForm.AnswerInputBoxes("ftwice")
            DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator_Aggiungi.PerformClick()
            Assert.Equal("MAIN", device.DeviceDataSet.Tables("CalibrationFormulas").Select("ID = 'FTWICE'").Single()("CalibrationTypeID"))
            ' a shared axis (a word axis, 2 bytes) computed by the formula, then a curve after it
            Assert.Equal("0", AddAtProposedOffset("CalibrationSharedAxes"))
            Dim axis = device.DeviceDataSet.Tables("CalibrationSharedAxes").Rows.Cast(Of DataRow).Single()
            Assert.Equal(61, CInt(axis("Type")))
            axis("BreakPoint1_FormulaID") = "FTWICE"
            Assert.Equal("2", AddAtProposedOffset("CalibrationCurves"))
        End Using
    End Sub
End Class
