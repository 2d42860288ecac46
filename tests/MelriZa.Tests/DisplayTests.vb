Imports AppState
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
    End Sub
End Class
