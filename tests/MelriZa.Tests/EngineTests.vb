Imports App.Devices
Imports ControlConfiguration

<Collection("Displays")>
Public Class EngineTests

    <Fact>
    Public Sub EngineButtonFollowsTheEcusStatusAndSendsItsCommand()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        DisplaySession.OpenRpmDisplay("ENGINE", 800UL, rpm)
        ' the ECU's engine status (entry 1, 1 byte at 0x20010: off) and command (entry 2, 2 bytes at 0x20012: the ECU echoes in its second byte)
        DisplaySession.WriteStaticTableEntry(1, &H20010UL, 1)
        DisplaySession.WriteStaticTableEntry(2, &H20012UL, 2)
        DisplaySession.WriteEcu(&H20010UL, 0, 1)
        DisplaySession.WriteEcu(&H20012UL, 55, 2)
        ' the window's device has the engine table (found when the channel was added): the main
        ' window's engine button offers "On"
        Assert.NotEqual("", CalibrationWindowLoader.EngineDbPath)
        CalibrationWindowLoader.UpdateEngineButton()
        Dim engine = MdiController.MdiForm.Engine
        Assert.True(engine.Visible)
        Assert.EndsWith(" On", engine.Text)
        ' pressed: the command is written to the ECU, then cleared
        engine.PerformClick()
        Assert.Equal(0UL, DisplaySession.ReadEcu(&H20012UL, 2))
        ' the ECU reports the engine running: the button offers "Off"
        DisplaySession.WriteEcu(&H20010UL, 1, 1)
        CalibrationWindowLoader.UpdateEngineButton()
        Assert.EndsWith(" Off", engine.Text)
        ' a status the ECU cannot hold (neither 0 nor 1): no button
        DisplaySession.WriteEcu(&H20010UL, 9, 1)
        CalibrationWindowLoader.UpdateEngineButton()
        Assert.False(engine.Visible)
    End Sub

    <Fact>
    Public Sub OneByteEngineCommandIsStillCleared()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("ENGINE1B", 800UL, rpm)
        ' the command is 1 byte: its echo read holds no third byte
        DisplaySession.WriteStaticTableEntry(1, &H20010UL, 1)
        DisplaySession.WriteStaticTableEntry(2, &H20012UL, 1)
        AppState.DisplayState.DisplayForms(w).ReactivateDevice("ENGINE", False)
        DisplaySession.WriteEcu(&H20010UL, 0, 1)
        DisplaySession.WriteEcu(&H20012UL, 55, 1)
        CalibrationWindowLoader.UpdateEngineButton()
        Dim engine = MdiController.MdiForm.Engine
        Assert.EndsWith(" On", engine.Text)
        ' pressed: the command is written, then cleared
        engine.PerformClick()
        Assert.Equal(0UL, DisplaySession.ReadEcu(&H20012UL, 1))
    End Sub
End Class
