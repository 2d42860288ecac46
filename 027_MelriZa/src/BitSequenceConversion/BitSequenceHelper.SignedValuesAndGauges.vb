Imports AppState

Namespace BitSequenceConversion
Partial Module BitSequenceHelper
    ''' <summary>Channels of the same device, address and scaling are logged once (option).</summary>
    Public bRemoveDuplicateChannelsFromRecording As Boolean

    ''' <summary>A raw value of sizeInBytes bytes (the variable's CustomSize, as the callers pass it) read as two's complement.</summary>
    Public Function ToSignedValue(ByVal value As ULong, ByVal sizeInBytes As UShort) As Long
        Dim sizeInBits As Integer = sizeInBytes * 8
        If sizeInBits = 0 OrElse sizeInBits >= 64 Then Return BitConverter.ToInt64(BitConverter.GetBytes(value), 0)
        Dim topBit As ULong = 1UL << (sizeInBits - 1)
        Dim mask As ULong = (topBit << 1) - 1UL
        value = value And mask
        If (value And topBit) <> 0 Then Return CLng(value) - CLng(topBit << 1)
        Return CLng(value)
    End Function

    ''' <summary>
    ''' A gauge's scale from the control's limits (scaled, divided by its divider) with ten major
    ''' and fifty minor steps.
    ''' </summary>
    Public Sub ComputeGaugeTicks(ByVal windowIndex As Integer, ByVal ctrl As VallaLin.CtrlWinClass)
        If ctrl.tipo <> MelriZa.CtrlTypeEnum._GAUGE Then Exit Sub
        Dim win As App.Calibration.DisplayWindow = DisplayState.DisplayForms(windowIndex)
        Dim divider As Integer = Math.Max(1, ctrl.GaugeRequestedDivider)
        ' the control's display limits (its channel's MinGraph/MaxGraph, or its own), as the gauge rests at the minimum offline
        Dim low As Double = ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled / divider
        Dim high As Double = ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled / divider
        If high <= low Then high = low + 1
        win.SetGaugeRangeAndTicks(ctrl, low, high, divider, (high - low) / 10, (high - low) / 50, 0)
    End Sub

    ''' <summary>The scales of every gauge of a window.</summary>
    Public Sub RefreshGaugeControls(ByVal windowIndex As Integer)
        If Not DisplayState.ControlCache.ContainsKey(windowIndex) Then Exit Sub
        For Each c As VallaLin.CtrlWinClass In DisplayState.ControlCache(windowIndex).Values
            ComputeGaugeTicks(windowIndex, c)
        Next
    End Sub
End Module
End Namespace
