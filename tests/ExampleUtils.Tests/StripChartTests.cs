using System.Linq;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using MelveRia;
using Xunit;

namespace ExampleUtils.Tests
{
    /// <summary>042's rolling strip chart as a host fills it: channels added, values updated, the charts refreshed.</summary>
    public class StripChartTests
    {
        [Fact]
        public void UpdatedValuesArePlottedAtTheRefreshTime()
        {
            using (var form = new Form { Width = 800, Height = 500 })
            {
                // the chart first (every other member uses it), then the control in its window
                var strip = new StripChartControlContainer();
                strip.InizializzaControlloChart(false, 1, 10, "Arial", 8f);
                strip.Dock = DockStyle.Fill;
                form.Controls.Add(strip);
                strip.StopTimer();
                strip.AddChannel("rpm", "Engine speed", "rpm", true, true, 0xFF, "0", 0, 100, false, true, false, false, 0);
                strip.AddChannel("off", "No link", "temp", false, true, 0xFF00, "0", 0, 100, false, true, false, false, 0);
                strip.CreateGraphicSeries();
                // the track started
                strip.TrackAttivo = true;

                strip.UpdateValue("rpm", true, 40);
                strip.Aggiorna_grafici(500);
                strip.UpdateValue("rpm", true, 120);
                strip.Aggiorna_grafici(1000);

                var view = strip.Controls.OfType<LightningChart>().Single().ViewXY;
                var rpm = view.LiteLineSeries[0];
                Assert.Equal(new[] { 0.5, 1.0 }, rpm.GetXValues());
                Assert.Equal(new[] { 40.0, 120.0 }, rpm.GetYValues());
                // a channel that cannot communicate gets no point, its title says so
                Assert.Empty(view.LiteLineSeries[1].Points);
                Assert.Equal("No link #", view.LiteLineSeries[1].Title.Text);
                Assert.Equal(2, strip.TotCanaliVisualizzati());
            }
        }
    }
}
