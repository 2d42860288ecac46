Namespace StripChartDisplays
Partial Module StripChartHost

    Partial Public Class StripChartPresenter

        ''' <summary>
        ''' The chart shows its channels on one track each (multiple) or all on one track, as the
        ''' multiple/single button switches them; redraw lays the chart out again.
        ''' </summary>
        Public Sub SetTrackLayout(ByVal redraw As Boolean, ByVal multiple As Boolean)
            If multiple Then
                AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count = CountTrackableChannels()
                Me.MyStripChartControlContainerObject.Attiva_multiplo_track(True, AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count)
            Else
                AppState.DisplayState.FormStates(Me.WindowID).Multiple_Track_Count = 1
                Me.MyStripChartControlContainerObject.Attiva_singolo_track(False, 1)
            End If
            If redraw Then Me.LayoutChart()
        End Sub

        ''' <summary>The tracks are built again from the window's channels after a change of them.</summary>
        Public Sub ReloadTracks(ByVal redraw As Boolean, ByVal multiple As Boolean)
            Me.ReinitializeChannels()
            Me.MyStripChartControlContainerObject.RemoveLegendFromContainer()
            Me.MyStripChartControlContainerObject.AddLegendToContainer()
            SetTrackLayout(redraw, multiple)
        End Sub

        ''' <summary>
        ''' The window's "send to chart" menu item: a display window turns into its strip chart (messages
        ''' shown when it cannot), a strip chart back into the display (the toggle CloseChart).
        ''' </summary>
        Public Sub SendSelectionToChart(ByVal SafetyExit As Boolean, ByVal multiple As Boolean)
            CloseChart(SafetyExit, multiple)
        End Sub

        ''' <summary>The chart is paused: it shows the recorded (historized) values, not the live ones.</summary>
        Public Function IsPaused() As Boolean
            Return Me.MyStripChartControlContainerObject.InPauseMode
        End Function

    End Class

End Module
End Namespace
