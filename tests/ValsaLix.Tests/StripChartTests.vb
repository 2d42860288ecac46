' A strip chart control is docked in a shown form, set up with two channels in the same call order
' the displays program uses, fed sixteen one-second samples, and then checked through the Nevron
' chart it holds: the line series' points, the legend texts, and how pausing and zooming change
' the view.
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports ValsaLix

''' <summary>The strip chart set up and fed the way the displays program does it; what it drew is read from the chart it holds.</summary>
Public Class StripChartTests

    Private Shared Sub AddChannel(strip As StripChartControlContainer, key As String, title As String)
        ' The title is passed for both text arguments; the value range is 0 to 100, and the "0.0"
        ' format is what makes the legend show "RPM=30.0".
        strip.AddChannel(key, title, title, True, True, &HFF, "0.0", 0, 100, True, True, False, False, 0)
    End Sub

    <Fact>
    Public Sub ChartKeepsTheFedValuesOfItsTimeWindowAndZoomsWhenPaused()
        Using f As New Form With {.Size = New Size(600, 400)}
            Dim strip As New StripChartControlContainer With {.Dock = DockStyle.Fill}
            f.Controls.Add(strip)
            f.Show()
            strip.InizializzaControlloChart(False, 1, 10, "Arial", 8)
            AddChannel(strip, "k1", "RPM")
            AddChannel(strip, "k2", "OIL")
            strip.RemoveLegendFromContainer()
            strip.CreateGraphicSeries()
            strip.AddLegendToContainer()
            strip.SetLegendAttributes(strip.PanelDockMode_Top())
            strip.Attiva_singolo_track(False, 1)
            strip.VerificaVisibilityAssi()
            strip.TrackAttivo = True

            ' Samples run at times 0 to 15000 ms, so RPM goes 0, 2, … 30; OIL's flag is False only
            ' on the last pass, which is why its legend entry ends as "#".
            For s = 0 To 15
                strip.UpdateValue("k1", True, s * 2)
                strip.UpdateValue("k2", s < 15, 50)
                strip.Aggiorna_grafici(s * 1000)
            Next
            ' This processes the form's pending messages before the chart's series and legend are
            ' read.
            Application.DoEvents()

            Dim chart = strip.Controls.OfType(Of NChartControl).Single().Charts(0)
            Dim rpm = CType(chart.Series(0), NLineSeries)
            ' The 10 s window (plus half a second) keeps seconds 5 to 15.
            Assert.Equal(Enumerable.Range(5, 11).Select(Function(s) CDbl(s)), rpm.XValues)
            Assert.Equal(30.0, rpm.Values.Last())
            Assert.Equal(2, strip.TotCanaliVisualizzati())
            Dim legend = strip.Controls.OfType(Of NChartControl).Single().Panels.SelectMany(Function(p) p.ChildPanels).OfType(Of NLegend).Single()
            Assert.Equal({"RPM=30.0", "OIL=#"}, legend.Data.Items.Select(Function(i) i.Text))

            ' While paused, a sample at 16000 ms adds no point, so the last X stays at 15.
            strip.InPauseMode = True
            strip.Aggiorna_grafici(16000)
            Assert.Equal(15.0, rpm.XValues.Last())
            strip.AbilitaCursore()
            strip.Zoom_Wider_View()
            Dim view = chart.Axis(StandardAxis.PrimaryX).ViewRange
            ' The view is compared to 5 s to three decimal places.
            Assert.Equal(5.0, view.End - view.Begin, 3)
        End Using
    End Sub
End Class
