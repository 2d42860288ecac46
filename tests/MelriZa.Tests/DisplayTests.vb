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
        ' on screen where and as large as the file places it
        Dim form = CType(DisplayState.DisplayForms(w).ChildForm, Form)
        DisplaySession.Pump(500)
        Assert.True(form.Visible)
        Assert.Equal(New Drawing.Rectangle(20, 10, 400, 300), form.Bounds)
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
        ' the window with its channel stays on screen
        Assert.True(CType(DisplayState.DisplayForms(w).ChildForm, Form).Visible)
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

<Collection("Displays")>
Public Class ValueWriteTests

    <Fact>
    Public Sub ValueTypedIntoTheEditorReachesTheEcu()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("TYPED", 100UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "0x0064", 15000), window.GetValueText(rpm))
        Try
            DisplaySession.SetInterfaceRights(&HFF)
            window.EditMeasureValue(rpm)
            Dim editor = window.ValueWriters(rpm.MyKeyInCollection).EditFreedomTextBox
            ' typed as a decimal number and confirmed with Return: written to the ECU
            editor.Text = "777"
            window.KeyAction_FormulaEditor(CStr(editor.Tag), 13, False)
            Assert.Equal(777UL, DisplaySession.ReadEcu(&H20000UL, 2))
            ' the measure box reads the written value back
            Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "0x0309", 15000), window.GetValueText(rpm))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class
