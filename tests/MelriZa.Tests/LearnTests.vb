Imports App.Devices
Imports AppState
Imports ControlConfiguration

<Collection("Displays")>
Public Class LearnTests

    <Fact>
    Public Sub LearnToggleStepsTheEcusLearnState()
        Dim before = DisplayState.ZoomLevel
        Try
            ' the "Learn" option on (as the options dialog sets it)
            DisplayState.ZoomLevel = 1
            Dim rpm As VallaLin.CtrlWinClass = Nothing
            DisplaySession.OpenRpmDisplay("LEARN", 900UL, rpm)
            ' the ECU's learn state: entry 3, 1 byte at 0x20020, off
            DisplaySession.WriteStaticTableEntry(3, &H20020UL, 1)
            DisplaySession.WriteEcu(&H20020UL, 0, 1)
            ' the window's device can learn: the main window's learn button is shown
            CalibrationWindowLoader.UpdateLearnCheckBox()
            Dim learn = MdiController.MdiForm.CheckLearn
            Assert.True(learn.Visible)
            ' each press steps the state the ECU holds: 0, 1, 2 and back to 0
            For Each expected In {1UL, 2UL, 0UL}
                learn.PerformClick()
                Assert.Equal(expected, DisplaySession.ReadEcu(&H20020UL, 1))
            Next
        Finally
            DisplayState.ZoomLevel = before
        End Try
    End Sub
End Class
