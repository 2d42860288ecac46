Imports AppState
Imports App.Devices
Imports BitSequenceConversion

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader
    ''' <summary>The learn device (the displayed device with a learn table, UpdateActiveLearnDatabase), "" for none.</summary>
    Public ReadOnly Property DeviceName As String
        Get
            Return If(LearnDbPath, "")
        End Get
    End Property

    ''' <summary>
    ''' Position of the log clock icon in a display's "info" status strip (set when the strip is
    ''' built; the two icons after it are FrameDelay and MinWidth).
    ''' </summary>
    Public ClockItemIndex As Integer

    ''' <summary>
    ''' A window's control by its write order (the order its value is written in the log, the
    ''' store and the charts; a new control takes its ID). On a miss found is False and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetCtrlByOrder(ByVal windowIndex As Short, ByVal order As Integer, ByRef found As Boolean) As VallaLin.CtrlWinClass
        found = False
        If DisplayState.ControlCache.ContainsKey(windowIndex) Then
            For Each c As VallaLin.CtrlWinClass In DisplayState.ControlCache(windowIndex).Values
                If c.OrdineScritturaPerLogStoreEChart = order Then
                    found = True
                    Return c
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>Removes a control from its window's control collection.</summary>
    Public Sub UnregisterControl(ByVal ctrl As VallaLin.CtrlWinClass)
        If ctrl Is Nothing Then Exit Sub
        If DisplayState.ControlCache.ContainsKey(ctrl.windowindex) Then
            Dim coll As Dictionary(Of Integer, VallaLin.CtrlWinClass) = DisplayState.ControlCache(ctrl.windowindex)
            For Each k As Integer In coll.Keys.ToList()
                If coll(k) Is ctrl Then coll.Remove(k)
            Next
        End If
    End Sub

    ''' <summary>The line button and the status bar after a connect or disconnect.</summary>
    Public Sub UpdateConnectionState()
        Dim connected As Boolean = MdiController.ServerNodes IsNot Nothing AndAlso MdiController.ServerNodes.Count > 0 AndAlso MdiController.ServerNodes(0).Connected
        MdiController.UpdateCommunicationStatus(If(connected, 1, 4))
        RefreshStatusBar()
    End Sub

    ''' <summary>The server address and the sampling rate in the status bar.</summary>
    Public Sub RefreshStatusBar()
        MdiController.UpdateServerIpLabel()
        If MdiController.MdiForm Is Nothing Then Exit Sub
        MdiController.MdiForm.SBL_SAMPLINGRATE.Visible = DisplayState.IsTooltipShown
        If DisplayState.IsTooltipShown Then BitSequenceHelper.UpdateSamplingRateLabel()
    End Sub

    ''' <summary>Draws a window's controls again.</summary>
    Public Sub RedrawWindow(ByVal windowIndex As Integer)
        DisplayState.DisplayForms(windowIndex).RefreshVisibleContent(True)
    End Sub
End Module
End Namespace
