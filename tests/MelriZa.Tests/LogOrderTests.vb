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
End Class
