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
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("LIVE"))
        DisplaySession.PickChannel("rpm")
        DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        Dim rpm = DisplayState.ControlCache(w).Values.Single()
        Assert.Equal("rpm", rpm.VarAddressAndSize.VarSource.FactoryName)
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        DisplaySession.WriteEcu(&H10000UL, 1234UL, 2)
        Assert.True(DisplaySession.PumpUntil(Function() ("" & DisplayState.DisplayForms(w).GetValueText(rpm)).Trim().StartsWith("1234"), 15000), "shown: " & DisplayState.DisplayForms(w).GetValueText(rpm))
    End Sub
End Class
