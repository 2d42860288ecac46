Imports AppState
Imports ControlConfiguration

<Collection("Displays")>
Public Class LogOrderTests

    ''' <summary>
    ''' The exports and logs find each row's control by the write order the log index gives: after
    ''' a sort (coolant put before rpm), coolant's row comes first.
    ''' </summary>
    <Fact>
    Public Sub LogIndexGivesEachRowsControlInItsSortedOrder()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SORTED", 1234UL, rpm)
        DisplaySession.PickChannel("coolant")
        DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        Dim coolant = DisplayState.ControlCache(w).Values.Single(Function(c) c IsNot rpm)
        ' as the sort dialog numbers them
        coolant.OrdineScritturaPerLogStoreEChart = 1 : rpm.OrdineScritturaPerLogStoreEChart = 2
        Dim entries As Integer(,) = Nothing
        Assert.Equal(3, DisplayLogging.LogManager.BuildLogEntryIndex(entries, True, w, w, MelriZa.LogModeEnum.ONE, False, True))
        Dim found As Boolean
        Assert.Same(coolant, CalibrationWindowLoader.GetCtrlByOrder(CShort(entries(1, 2)), entries(1, 1), found))
        Assert.Same(rpm, CalibrationWindowLoader.GetCtrlByOrder(CShort(entries(2, 2)), entries(2, 1), found))
    End Sub

    ''' <summary>
    ''' Sorting by description leaves a window that counts objects but has no entry in the control
    ''' cache as it is, with no missing-key error.
    ''' </summary>
    <Fact>
    Public Sub SortByDescriptionLeavesAWindowWithoutCachedControlsAsItIs()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("UNCACHED", 1234UL, rpm)
        Dim controls = DisplayState.ControlCache(w)
        DisplayState.ControlCache.Remove(w)
        Try
            GetType(CalibrationWindowLoader).GetMethod("SortControlsByDescription", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {CShort(w)})
            Assert.False(DisplayState.ControlCache.ContainsKey(w))
        Finally
            DisplayState.ControlCache(w) = controls
        End Try
    End Sub
End Class

<Collection("Displays")>
Public Class EditorLinkTests

    ''' <summary>
    ''' With the knob box's link on (TCP/IP), the properties editor pauses it while open; clicking
    ''' another box with the editor open and then closing the editor leaves the link on again.
    ''' </summary>
    <Fact>
    Public Sub KnobLinkPausedByTheEditorIsOnAgainWhenTheEditorClosesAfterASecondBox()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("LINKED", 800UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        DisplaySession.PickChannel("coolant")
        window.BuildChannelControls(MelriZa.CtrlTypeEnum._NUMERIC)
        Dim coolant = DisplayState.ControlCache(w).Values.Single(Function(c) c IsNot rpm)
        Try
            DisplaySession.SetInterfaceRights(&HFF)
            ' the knob box over TCP/IP (on any free port: each opening of the link takes a new one)
            DeviceLink.DeviceLinkModule.InterfaceActive = True : DeviceLink.DeviceLinkModule.ConnectionMode = 1 : DeviceLink.DeviceLinkModule.TcpPort = 0
            BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
            Assert.True(DeviceLink.DeviceLinkModule.LinkEnabled)
            window.HandleControlClick(rpm)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            Assert.True(DisplayState.IsFormSuspended)
            Assert.False(DeviceLink.DeviceLinkModule.LinkEnabled)
            window.HandleControlClick(coolant)
            DisplayControl.DisplayWindowManager.HideDisplay(True)
            Assert.True(DeviceLink.DeviceLinkModule.LinkEnabled)
        Finally
            If DeviceLink.DeviceLinkModule.LinkEnabled Then BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
            DeviceLink.DeviceLinkModule.InterfaceActive = False : DeviceLink.DeviceLinkModule.ConnectionMode = 0
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class
