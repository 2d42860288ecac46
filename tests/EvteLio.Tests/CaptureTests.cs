using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using Xunit;

namespace EvteLio.Tests
{
    /// <summary>The oscilloscope's window as the program starts it, with device OSC selected and the ECU answering from memory.</summary>
    [Collection("ECU")]
    public class CaptureTests
    {
        private static object Field(object o, string name) =>
            o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);

        private static object Call(object o, string name, params object[] args) =>
            o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);

        private static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        private static void Until(Func<bool> done)
        {
            var watch = Stopwatch.StartNew();
            while (!done() && watch.ElapsedMilliseconds < 20000) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
            Assert.True(done());
        }

        // Four records of rpm (2 bytes, 0.25 rpm a count, in a 4-byte slot) and coolant (1 byte signed),
        // the trigger at record 1.
        private static void PlaceCapture()
        {
            var data = new List<byte>();
            foreach (var r in new[] { (400, -10), (800, 20), (1200, 30), (1600, 40) })
                data.AddRange(BitConverter.GetBytes((ushort)r.Item1).Concat(new byte[] { 0, 0, (byte)(sbyte)r.Item2, 0, 0, 0 }));
            Bench.Memory(Bench.DataAddress, data.ToArray());
            Bench.Memory(0x3050, new byte[] { 4, 0 });   // record count
            Bench.Memory(0x304C, new byte[] { 1, 0 });   // trigger record
        }

        [Fact]
        public void ASingleRunDecodesTheCaptureAndExportsItAsCsvAndMdf()
        {
            using (var bench = new Bench())
            {
                Bench.Grant(0x05);
                Bench.Memory(0x3014, BitConverter.GetBytes(100000u));   // base period 100 us
                var form = new FrmMDI(out bool ok);
                Assert.True(ok);
                try
                {
                    form.Show();
                    // The window's texts come from the language file (English, as the bench sets it).
                    Assert.Equal("Single run", ((DevComponents.DotNetBar.ButtonItem)Field(form, "connectButton")).Text);
                    var grid = (SuperGridControl)Field(form, "channelGrid");
                    Assert.Equal(new[] { "*20", "*21" }, grid.PrimaryGrid.Rows.Cast<GridRow>().Select(r => (string)r.Cells["ChannelName"].Value).ToArray());
                    foreach (GridRow row in grid.PrimaryGrid.Rows) row.Cells["EnabledChannel"].Value = true;
                    Assert.Equal(new[] { "*20", "*21" }, ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList);

                    Call(form, "SingleRunButton_Click", null, EventArgs.Empty);
                    // The run started: the ECU was told to record, the channel list is in its memory.
                    Until(() => Bench.Memory(0x3000, 1)[0] == 1);
                    Assert.Equal(new byte[] { 0x00, 0x21, 0, 0, 0x04, 0x21, 0, 0 }, Bench.Memory(Bench.ChannelListAddress, 8));
                    PlaceCapture();
                    Bench.Memory(0x3048, new byte[] { 4 });   // recording done
                    var history = (IList)Field(form, "captureHistory");
                    Until(() => history.Count == 1 && !((Timer)Field(form, "refreshTimer")).Enabled);
                    Assert.Equal(2, Bench.Memory(0x3000, 1)[0]);   // reset sent at the end of the single run

                    var buffers = (Array)Field(history[0], "Buffers");
                    Assert.Equal(new[] { 0, 1e-4, 2e-4, 3e-4 }, (double[])Field(buffers.GetValue(0), "Values"), new Tolerance());
                    Assert.Equal(new[] { 200d, 300, 400, 100 }, (double[])Field(buffers.GetValue(0), "Times"));
                    Assert.Equal(new[] { 20d, 30, 40, -10 }, (double[])Field(buffers.GetValue(1), "Times"));

                    string dir = Path.Combine(bench.Data, "export");
                    Directory.CreateDirectory(dir);
                    Call(form, "ExportAllRows", "CSV", dir);
                    Call(form, "ExportAllRows", "MDF", dir);
                    foreach (string ext in new[] { "*.CSV", "*.MDF" })
                    {
                        string file = Directory.GetFiles(dir, ext).Single();
                        var sessions = new List<SessionClass>();
                        // ElneTix asks which CSV column is the time: its first one (selected) is.
                        using (var driver = new Timer { Interval = 200 })
                        {
                            driver.Tick += (s, e) =>
                            {
                                foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
                                    if (f.Modal) All(f).OfType<Button>().FirstOrDefault(b => b.Text.ToLower() == "ok")?.PerformClick();
                            };
                            driver.Start();
                            Assert.True(SessionAndPartStaticClass.LoadSessionsAndParts(form, new ProgressBar(), false, 0, true, new List<int>(), ref file, ref sessions, out int code, out string message), ext + " " + code + " " + message);
                        }
                        PartClass part = sessions[0].parti[0];
                        var rpm = part.Channels.Rows.Cast<System.Data.DataRow>().ToList().FindIndex(r => ((string)r["Name"]).Contains("20") || ((string)r["DisplayName"]).Contains("Engine"));
                        Assert.True(rpm >= 0, ext);
                        double[] values = new double[0];
                        part.CoordinatePuntiCanale[rpm].GetValues(ref values);
                        Assert.Equal(new[] { 200d, 300, 400, 100 }, values);
                    }
                }
                finally
                {
                    form.Close();
                    // The chart's value worker hands its last update to the window before it stops.
                    for (int i = 0; i < 50; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
                    form.Dispose();
                }
            }
        }

        private class Tolerance : IEqualityComparer<double>
        {
            public bool Equals(double a, double b) => Math.Abs(a - b) < 1e-9;
            public int GetHashCode(double d) => 0;
        }
    }
}
