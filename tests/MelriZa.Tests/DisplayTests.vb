Imports AppState
Imports App.Devices
Imports ControlConfiguration

<Collection("Displays")>
Public Class DisplayTests

    <Fact>
    Public Sub DisplayFileOpensAsAWindowOfTheSelectedPage()
        Dim file = DisplaySession.WriteEmptyDisplay("EMPTY")
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(file)
        Assert.True(w >= 0)
        Assert.True(DisplayState.FormStates(w).Loaded)
        Assert.Equal("EMPTY", DisplayState.FormStates(w).DatabaseName)
        Assert.NotNull(DisplayState.DisplayForms(w))
    End Sub
End Class

<Collection("Displays")>
Public Class MonitoringTests

    <Fact>
    Public Sub MeasureBoxShowsTheValueTheEcuHolds()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("LIVE", 1234UL, rpm)
        Assert.Equal("rpm", rpm.VarAddressAndSize.VarSource.FactoryName)
        ' the channel has no format: its value shows in hex
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "0x04D2", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        DisplaySession.WriteEcu(&H20000UL, 4321UL, 2)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "0x10E1", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
    End Sub
End Class

<Collection("Displays")>
Public Class WritingTests

    <Fact>
    Public Sub ValueEditorOpensOnlyWithTheInterfacesWriteRight()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("WRITE", 100UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "0x0064", 15000), window.GetValueText(rpm))
        Try
            ' the simulated interface grants nothing: no value editor opens
            DisplaySession.SetInterfaceRights(0)
            window.EditMeasureValue(rpm)
            Assert.False(window.ValueWriters.ContainsKey(rpm.MyKeyInCollection))
            ' granted by the test: the measure box gets its value editor
            DisplaySession.SetInterfaceRights(&HFF)
            window.EditMeasureValue(rpm)
            Assert.True(window.ValueWriters(rpm.MyKeyInCollection).Enabled)
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class
