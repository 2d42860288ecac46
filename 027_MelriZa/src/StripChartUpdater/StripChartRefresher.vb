' Refreshes strip charts on loaded display forms that have window objects and are in strip-chart
' mode, stamping each with the seconds elapsed on the shared FrameTimer. RestartSingleChartTimer
' counts such forms and, when exactly one exists, restarts the timer and refreshes at once, so
' that chart's time axis starts near zero.
Namespace StripChartUpdater
Friend Module StripChartRefresher
    Public ActiveChartCount As Int16
    Public ChartRefreshInterval As Int16

    Public Sub UpdateStripCharts()
        Dim Indice As Int16
        Dim TempoTrascorso As Double
        Dim TempoTrascorso_s As Double

        ' Milliseconds become seconds, for example 2500 ms gives 2.5, and the same value goes to
        ' every chart in this pass.
        TempoTrascorso = AppState.DisplayState.FrameTimer.ElapsedMilliseconds
        TempoTrascorso_s = TempoTrascorso / 1000.0
        ' Walks every slot up to the upper bound of FormStates and uses the same index into
        ' DisplayForms.
        For Indice = 0 To CShort(AppState.DisplayState.FormStates.GetUpperBound(0))
            If AppState.DisplayState.FormStates(Indice).Loaded Then
                If AppState.DisplayState.FormStates(Indice).QuantitaOggettiFinestra > 0 Then
                    If AppState.DisplayState.FormStates(Indice).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                        AppState.DisplayState.DisplayForms(Indice).GetStripChart().UpdateChartValues()
                        AppState.DisplayState.DisplayForms(Indice).GetStripChart().SetLastX(TempoTrascorso_s)
                    End If
                End If
            End If
        Next Indice
    End Sub
    Public Sub RestartSingleChartTimer()
        Dim Indice As Int16
        Dim PresenzaStripChart As Int16

        PresenzaStripChart = 0
        For Indice = 0 To CShort(AppState.DisplayState.FormStates.GetUpperBound(0))
            If AppState.DisplayState.FormStates(Indice).Loaded Then
                If AppState.DisplayState.FormStates(Indice).QuantitaOggettiFinestra > 0 Then
                    If AppState.DisplayState.FormStates(Indice).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then PresenzaStripChart = PresenzaStripChart + 1
                End If
            End If
        Next Indice
        ' With zero or several strip charts the timer is left running and nothing is refreshed
        ' here.
        If PresenzaStripChart = 1 Then
            AppState.DisplayState.FrameTimer.Restart()
            UpdateStripCharts()
        End If
    End Sub

End Module
End Namespace
