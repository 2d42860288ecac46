/*
 * Drives the strip chart container the way a live view would: the chart is set up, a channel added
 * and tracks switched on, then values are fed in and the plotted points are read back from the
 * charting library's control inside it. Each test hosts the container in a shown form, which its
 * using block disposes, so the control gets window handles and a real size.
 */
using System.Linq;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using MelveRia;
using Xunit;

namespace ExampleUtils.Tests
{
    /// <summary>The rolling strip chart: values fed to a channel become the points of its series.</summary>
    public class StripChartTests
    {
        /// <summary>
        /// Flattens the control tree depth first, each control before its own children, so the
        /// chart is found at whatever depth it sits inside the container.
        /// </summary>
        private static Control[] All(Control parent) => parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c))).ToArray();

        [Fact]
        public void ValuesFedToAChannelAreThePointsOfItsSeries()
        {
            using (Form form = new Form { Width = 800, Height = 500 })
            {
                StripChartControlContainer strip = new StripChartControlContainer { Dock = DockStyle.Fill };
                form.Controls.Add(strip);
                form.Show();
                strip.InizializzaControlloChart(false, 1, 10, "Arial", 8f);
                strip.AddChannel("rpm", "Rpm", "engine", true, true, 0xFF, "0.0", 0, 5000, false, true, false, false, 0);
                strip.CreateGraphicSeries();
                strip.Attiva_singolo_track(false, 1);
                strip.TrackAttivo = true;
                // Each sample is first given to the channel by name, then the charts are redrawn
                // at the sample's time in milliseconds.
                foreach (var sample in new[] { (ms: 0d, value: 1000d), (ms: 500d, value: 1500d), (ms: 1000d, value: 2000d) })
                {
                    strip.UpdateValue("rpm", true, sample.value);
                    strip.Aggiorna_grafici(sample.ms);
                }
                LightningChart chart = All(strip).OfType<LightningChart>().Single();
                SeriesPoint[] points = chart.ViewXY.LiteLineSeries.Single().Points;
                // Times go in as milliseconds and are expected back on X as seconds: 500 ms should
                // appear at 0.5.
                Assert.Equal(new[] { 0, 0.5, 1 }, points.Select(p => p.X).ToArray());
                Assert.Equal(new[] { 1000d, 1500, 2000 }, points.Select(p => p.Y).ToArray());
            }
        }

        [Fact]
        public void PausedChartSwitchesFromSeveralTracksToOne()
        {
            using (Form form = new Form { Width = 800, Height = 500 })
            {
                StripChartControlContainer strip = new StripChartControlContainer { Dock = DockStyle.Fill };
                form.Controls.Add(strip);
                form.Show();
                strip.InizializzaControlloChart(true, 2, 10, "Arial", 8f);
                strip.AddChannel("rpm", "Rpm", "engine", true, true, 0xFF, "0.0", 0, 5000, true, true, false, false, 0);
                strip.Attiva_multiplo_track(true, 2);
                strip.InPauseMode = true;
                strip.Attiva_singolo_track(false, 1);
                // The channel built for several tracks is kept, with its plotted series.
                Assert.Equal(1, strip.TotCanaliVisualizzati());
            }
        }
    }
}
