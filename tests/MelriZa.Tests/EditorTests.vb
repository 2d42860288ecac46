Imports AppState
Imports App.Devices

<Collection("Displays")>
Public Class EditorTests

    <Fact>
    Public Sub ControlAddedMovedAndResizedInTheEditorIsWhereItWasPutWhenTheDisplayOpensAgain()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("EDITED"))
        Dim window = DisplayState.DisplayForms(w)
        Dim titleWidth As Single
        Try
            ' editing needs the interface's manager right (granted by the test)
            DisplaySession.SetInterfaceRights(&HFF)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            Assert.True(DisplayState.FormStates(w).Modifica_Abilitata)
            ' two measure boxes added from the context menu, each through the channel dialog
            DisplaySession.PickChannel("rpm")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MEASURE")
            DisplaySession.PickChannel("coolant")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MEASURE")
            Dim box = Function(name As String) DisplayState.ControlCache(w).Values.Single(Function(c) c.VarAddressAndSize.VarSource.FactoryName = name)
            ' rpm clicked, "Move", and the place clicked
            window.HandleControlClick(box("rpm"))
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MOVE")
            window.PlaceControlsAt(120, 80)
            ' "Resize": the selection's parts as wide as those of the control clicked next (coolant's longer title)
            Dim shownRpm = Function() CType(window.ControlsByKey.Item(box("rpm").MyKeyInCollection), Control)
            Dim before = shownRpm().Width
            window.ExecuteMenuCommand("WINEDITOR_POPUP_REDIM")
            window.HandleControlClick(box("coolant"))
            Assert.Equal(box("coolant").LarghezzaTesto1, box("rpm").LarghezzaTesto1)
            Assert.True(shownRpm().Width > before)
            titleWidth = box("rpm").LarghezzaTesto1
            window.ExecuteMenuCommand("WINEDITOR_POPUP_SAVE")
            CType(window.ChildForm, Form).Close()
            DisplaySession.Pump(500)
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
        ' opened again: rpm where it was put, as large as it was made
        Dim back = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(Path.Combine(DisplaySession.Data, "USER", "EDITED.WDBX"))
        Dim rpm = DisplayState.ControlCache(back).Values.Single(Function(c) c.VarAddressAndSize.VarSource.FactoryName = "rpm")
        Dim shown = CType(DisplayState.DisplayForms(back).ControlsByKey.Item(rpm.MyKeyInCollection), Control)
        Assert.Equal(New Drawing.Point(120, 80), shown.Location)
        ' (its value part is measured again on its saved format)
        Assert.Equal(titleWidth, rpm.LarghezzaTesto1)
    End Sub

    <Fact>
    Public Sub BoxBeingMovedIsPlacedByAClickWhereThePointerRests()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("RESTED"))
        Dim window = DisplayState.DisplayForms(w)
        Dim raise = Sub(target As Control, name As String, e As MouseEventArgs) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
        Try
            DisplaySession.SetInterfaceRights(&HFF)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            DisplaySession.PickChannel("rpm")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MEASURE")
            Dim rpm = DisplayState.ControlCache(w).Values.Single()
            window.HandleControlClick(rpm)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MOVE")
            ' the pointer brought up and left to (160, 96) and left there: each move and the left click go to what lies under it
            Dim send = Sub(name As String, p As Drawing.Point, button As MouseButtons)
                           Dim under As Control = If(window.ContentPanel.GetChildAtPoint(p, GetChildAtPointSkip.Invisible), window.ContentPanel)
                           If under IsNot window.ContentPanel Then p -= CType(under.Location, Drawing.Size)
                           raise(under, name, New MouseEventArgs(button, If(button = MouseButtons.None, 0, 1), p.X, p.Y, 0))
                       End Sub
            send("OnMouseMove", New Drawing.Point(168, 104), MouseButtons.None)
            send("OnMouseMove", New Drawing.Point(160, 96), MouseButtons.None)
            send("OnMouseDown", New Drawing.Point(160, 96), MouseButtons.Left)
            Assert.Equal(New Drawing.Point(160, 96), CType(window.ControlsByKey.Item(rpm.MyKeyInCollection), Control).Location)
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class
