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
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("LIVE"))
        DisplaySession.PickChannel("rpm")
        DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        Dim rpm = DisplayState.ControlCache(w).Values.Single()
        Assert.Equal("rpm", rpm.VarAddressAndSize.VarSource.FactoryName)
        ' the ECU's static table (at 0x10000): entry 0, rpm, 2 bytes at 0x20000; the window reads
        ' the device's addresses again as after a change of the table
        DisplaySession.WriteStaticTableEntry(0, &H20000UL, 2)
        DisplaySession.WriteEcu(&H20000UL, 1234UL, 2)
        DisplayState.DisplayForms(w).ReactivateDevice("ENGINE", False)
        ' the channel has no format: its value shows in hex
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "0x04D2", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
        DisplaySession.WriteEcu(&H20000UL, 4321UL, 2)
        Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(w).GetValueText(rpm) = "0x10E1", 15000), DisplayState.DisplayForms(w).GetValueText(rpm))
    End Sub
End Class
