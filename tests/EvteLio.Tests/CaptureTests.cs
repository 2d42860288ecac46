/*
 * These are UI-level tests of the oscilloscope window, run against a simulated ECU whose memory
 * each test writes and polls through Bench. Each test opens the window with Open, drives it by
 * invoking private handlers through Call and reading private fields through Field, and plays the
 * ECU's part by writing a capture and status bytes into memory. Until pumps the WinForms message
 * loop while it waits, so timers and background hand-offs can reach the window. Pressing answers
 * modal dialogs from a timer while a handler is blocked showing them. Close is needed in every
 * finally block. The Collection attribute makes xUnit run these tests one at a time, never in
 * parallel, with the other tests of the "ECU" collection.
 */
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
        /// <summary>
        /// Only fields the runtime type itself declares are found, because private fields of base
        /// classes are not returned by GetField. An unknown name makes GetField return null, so the
        /// lookup ends in a NullReferenceException rather than an assertion.
        /// </summary>
        private static object Field(object o, string name) =>
            o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);

        /// <summary>
        /// Only non-public instance methods are searched, so a public handler would not be found.
        /// An overloaded name throws AmbiguousMatchException. Any exception the handler throws
        /// arrives wrapped in a TargetInvocationException.
        /// </summary>
        private static object Call(object o, string name, params object[] args) =>
            o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);

        /// <summary>
        /// Walks the control tree depth-first, yielding each child before its own descendants, so
        /// dialogs built from nested panels can still be searched by type or name.
        /// </summary>
        private static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        /// <summary>
        /// Polls for up to 20 seconds. DoEvents on every pass lets WinForms timers and posted
        /// updates run on this thread, which is the same thread that owns the window. The closing
        /// Assert turns a timeout into a test failure instead of letting the test continue.
        /// </summary>
        private static void Until(Func<bool> done)
        {
            var watch = Stopwatch.StartNew();
            while (!done() && watch.ElapsedMilliseconds < 20000) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
            Assert.True(done());
        }

        // Four records of rpm (2 bytes, 0.25 rpm a count, in a 4-byte slot) and coolant (1 byte signed),
        // the trigger at record 1.
        private static void PlaceCapture(int rpm0 = 400)
        {
            var data = new List<byte>();
            // Each record is 8 bytes: the rpm count as a little-endian ushort padded to 4 bytes,
            // the coolant as one signed byte, then 3 zero bytes. With the default rpm0 = 400 the
            // counts are 400, 800, 1200 and 1600, which is 100, 200, 300 and 400 rpm at 0.25 rpm a
            // count.
            foreach (var r in new[] { (rpm0, -10), (rpm0 + 400, 20), (rpm0 + 800, 30), (rpm0 + 1200, 40) })
                data.AddRange(BitConverter.GetBytes((ushort)r.Item1).Concat(new byte[] { 0, 0, (byte)(sbyte)r.Item2, 0, 0, 0 }));
            Bench.Memory(Bench.DataAddress, data.ToArray());
            // Both the count and the trigger index are written as 2-byte little-endian values.
            Bench.Memory(0x3050, new byte[] { 4, 0 });   // record count
            Bench.Memory(0x304C, new byte[] { 1, 0 });   // trigger record
        }

        /// <summary>The window as the program starts it (rights granted, base period 100 us), both channels enabled.</summary>
        private static FrmMDI Open()
        {
            Bench.Grant(0x05);
            Bench.Memory(0x3014, BitConverter.GetBytes(100000u));
            // The constructor reports through its out parameter whether startup succeeded.
            // Asserting it stops a test early instead of letting it drive a half-built window.
            var form = new FrmMDI(out bool ok);
            Assert.True(ok);
            form.Bounds = Screen.PrimaryScreen.Bounds;   // as the program shows it
            form.Show();
            // Channels are enabled only after Show, by setting each row's EnabledChannel cell.
            foreach (GridRow row in ((SuperGridControl)Field(form, "channelEnablingGrid")).PrimaryGrid.Rows) row.Cells["EnabledChannel"].Value = true;
            return form;
        }

        private static void Close(FrmMDI form)
        {
            // Some tests close or dispose the window themselves, for example through the close
            // message, so Close is skipped when the form is already gone.
            if (!form.IsDisposed) form.Close();
            // The chart's value worker hands its last update to the window before it stops.
            for (int i = 0; i < 50; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
            form.Dispose();
        }

        /// <summary>Runs act while the button of that text in any modal window is pressed (the user's answer), with the
        /// file name typed first in a file dialog.</summary>
        private static void Pressing(string text, Action act, string fileName = null, Action<Form> seen = null)
        {
            // This is a WinForms timer, so its Tick runs on the UI thread. It keeps firing while
            // act is blocked inside a dialog's modal message loop, which is what lets it press
            // buttons in that dialog. Disposing the timer when act returns stops further clicks.
            using (var driver = new Timer { Interval = 200 })
            {
                driver.Tick += (s, e) =>
                {
                    // The modal forms are copied into an array first, because a click can close a
                    // form and change Application.OpenForms while the loop runs.
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray())
                    {
                        // The '&' mnemonic marks are removed and the button text is lower-cased
                        // before comparing, so text must be passed in lower case, for example "ok"
                        // or "save".
                        var button = All(f).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "").ToLower() == text);
                        // In a file dialog the file-name box is taken to be the first ComboBox
                        // with the editable DropDown style. The name is typed into it on each
                        // tick, before the button is pressed.
                        var name = All(f).OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
                        if (fileName != null && name != null) name.Text = fileName;
                        // seen gets the dialog before the click closes it, so callers can still
                        // read its title and labels.
                        if (button != null) seen?.Invoke(f);
                        button?.PerformClick();
                    }
                };
                driver.Start();
                act();
            }
        }

        /// <summary>A single run whose capture (from 100 rpm) is in the history.</summary>
        private static void RunOnce(FrmMDI form)
        {
            Call(form, "SingleRunButton_Click", null, EventArgs.Empty);
            // The first status byte reads 1 once the run has told the ECU to record. After that
            // the test can place the capture.
            Until(() => Bench.Memory(0x3000, 1)[0] == 1);
            PlaceCapture();
            // Writing 4 to the recording status is the ECU's signal that recording is done. The
            // window then reads the capture.
            Bench.Memory(0x3048, new byte[] { 4 });   // recording done
            // The run is over when one capture is in the history and the refresh timer has
            // stopped.
            Until(() => History(form).Count == 1 && !((Timer)Field(form, "refreshTimer")).Enabled);
        }

        /// <summary>Auto-restart until two captures are in the history (the second one from 500 rpm), then stop.</summary>
        private static void RunTwice(FrmMDI form)
        {
            Call(form, "OnStartAcquisitionClicked", null, EventArgs.Empty);
            Until(() => Bench.Memory(0x3000, 1)[0] == 1);
            PlaceCapture();
            Bench.Memory(0x3048, new byte[] { 4 });
            // The first capture, from 400 counts, decodes to 200, 300, 400 and 100 rpm once it is
            // reordered from the trigger record.
            Until(() => History(form).Count == 1);
            // The next run clears the recording status as it starts the ECU again.
            Until(() => Bench.Memory(0x3048, 1)[0] == 0);
            // The second capture starts at 2000 counts (500 rpm). Placed after the restart has
            // cleared the status, it decodes to 600, 700, 800 and 500 rpm.
            PlaceCapture(2000);
            Bench.Memory(0x3048, new byte[] { 4 });
            Until(() => History(form).Count == 2);
            // Waiting for the status to clear again means the third run is already waiting for its
            // capture when Stop is pressed.
            Until(() => Bench.Memory(0x3048, 1)[0] == 0);
            // Stop: the run waiting for its capture is cancelled, the ECU reset.
            Call(form, "OnStartAcquisitionClicked", null, EventArgs.Empty);
            Until(() => !((Timer)Field(form, "refreshTimer")).Enabled);
        }

        /// <summary>The engine speed of an exported file as ElneTix reads it back.</summary>
        private static double[] Rpm(FrmMDI form, string file)
        {
            var sessions = new List<SessionClass>();
            // ElneTix asks which CSV column is the time: its first one (selected) is.
            Pressing("ok", () => Assert.True(SessionAndPartStaticClass.LoadSessionsAndParts(form, new ProgressBar(), false, 0, true, new List<int>(), ref file, ref sessions, out int code, out string message), file + " " + code + " " + message));
            // The exported file is expected to load as one session holding one part.
            PartClass part = sessions[0].parti[0];
            // The engine-speed channel is the first row whose Name contains "20" or whose
            // DisplayName contains "Engine". A file without such a row fails the assertion and
            // names the file.
            var rpm = part.Channels.Rows.Cast<System.Data.DataRow>().ToList().FindIndex(r => ((string)r["Name"]).Contains("20") || ((string)r["DisplayName"]).Contains("Engine"));
            Assert.True(rpm >= 0, file);
            double[] values = new double[0];
            part.CoordinatePuntiCanale[rpm].GetValues(ref values);
            return values;
        }

        /// <summary>
        /// The capture history, read as a plain IList because its element type is not public.
        /// </summary>
        private static IList History(FrmMDI form) => (IList)Field(form, "captureHistory");

        /// <summary>The Y values the chart's series of a channel shows.</summary>
        private static double[] Shown(FrmMDI form, string channel)
        {
            var chart = Field(form, "chart");
            var guids = ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary;
            var view = ((LightningChartLib.WinForms.Charting.LightningChart)Field(chart, "mainChart")).ViewXY;
            // The series is found by its Tag, the channel's GUID. Distinct keeps repeated Y values
            // only once, in first-seen order, so a drawn capture compares to its four decoded
            // values.
            return view.PointLineSeries.Single(s => Equals(s.Tag, guids[channel])).Points.Select(p => p.Y).Distinct().ToArray();
        }

        [Fact]
        public void ASingleRunDecodesTheCaptureAndExportsItAsCsvAndMdf()
        {
            using (var bench = new Bench())
            {
                var form = Open();
                try
                {
                    // The window's texts come from the language file (English, as the bench sets it).
                    Assert.Equal("Single run", ((DevComponents.DotNetBar.ButtonItem)Field(form, "SingleRunButton")).Text);
                    var grid = (SuperGridControl)Field(form, "channelEnablingGrid");
                    Assert.Equal(new[] { "*20", "*21" }, grid.PrimaryGrid.Rows.Cast<GridRow>().Select(r => (string)r.Cells["ChannelName"].Value).ToArray());
                    Assert.Equal(new[] { "*20", "*21" }, ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList);

                    RunOnce(form);
                    // The run told the ECU to record with the channel list in its memory, and reset it at the end.
                    Assert.Equal(new byte[] { 0x00, 0x21, 0, 0, 0x04, 0x21, 0, 0 }, Bench.Memory(Bench.ChannelListAddress, 8));
                    // After the run the first status byte reads 2.
                    Assert.Equal(2, Bench.Memory(0x3000, 1)[0]);
                    var history = History(form);

                    var buffers = (Array)Field(history[0], "Buffers");
                    // The field named Values holds the sample times in seconds: record k is at k ×
                    // 1e-4 s, from the 100 µs base period. Tolerance absorbs the floating-point
                    // error of these products.
                    Assert.Equal(new[] { 0, 1e-4, 2e-4, 3e-4 }, (double[])Field(buffers.GetValue(0), "Values"), new Tolerance());
                    // The field named Times holds the decoded readings. The trigger record (1)
                    // comes first and the records before it wrap to the end, so 100, 200, 300, 400
                    // rpm becomes 200, 300, 400, 100.
                    Assert.Equal(new[] { 200d, 300, 400, 100 }, (double[])Field(buffers.GetValue(0), "Times"));
                    // The coolant readings are rotated the same way: -10, 20, 30, 40 become 20,
                    // 30, 40, -10.
                    Assert.Equal(new[] { 20d, 30, 40, -10 }, (double[])Field(buffers.GetValue(1), "Times"));

                    string dir = Path.Combine(bench.Data, "export");
                    Directory.CreateDirectory(dir);
                    // Each export call writes one file per capture, and there is only one capture,
                    // so Single() finds exactly one CSV and one MDF file in the folder.
                    Call(form, "ExportAllRows", "CSV", dir);
                    Call(form, "ExportAllRows", "MDF", dir);
                    foreach (string ext in new[] { "*.CSV", "*.MDF" })
                        Assert.Equal(new[] { 200d, 300, 400, 100 }, Rpm(form, Directory.GetFiles(dir, ext).Single()));
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void StartRecordsAgainAfterEachCaptureUntilStopped()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    RunTwice(form);
                    Assert.Equal(2, Bench.Memory(0x3000, 1)[0]);
                    Assert.Equal(2, History(form).Count);
                    // The chart shows the latest capture, so after two runs it draws the second
                    // one (600, 700, 800, 500).
                    Assert.Equal(new[] { 600d, 700, 800, 500 }, (double[])Field(((Array)Field(History(form)[1], "Buffers")).GetValue(0), "Times"));
                    Assert.Equal(new[] { 600d, 700, 800, 500 }, Shown(form, "*20"));

                    // The history lists both captures; choosing the first one in the grid shows it.
                    var grid = (SuperGridControl)Field(form, "history");
                    // Captures are numbered from 1 in the order they were taken, as ulong values.
                    Assert.Equal(new object[] { 1UL, 2UL }, grid.PrimaryGrid.Rows.Cast<GridRow>().Select(r => r.Cells["Index"].Value).ToArray());
                    var view = (DataGridView)Field(grid, "View");
                    // The selection is made on the grid's inner DataGridView. Setting CurrentCell
                    // there is what makes the window redraw the chart with that capture.
                    view.CurrentCell = view.Rows[0].Cells[0];
                    Assert.Equal(new[] { 200d, 300, 400, 100 }, Shown(form, "*20"));
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void ReloadDataReadsTheCaptureAgainAndDrawsIt()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    RunOnce(form);
                    PlaceCapture(2000);
                    // Reload is checked right after the call, with no polling, so it reads and
                    // draws the capture before the handler returns. It adds the capture to the
                    // history as a new entry.
                    Call(form, "ReloadDataButton_Click", null, EventArgs.Empty);
                    Assert.Equal(2, History(form).Count);
                    Assert.Equal(new[] { 600d, 700, 800, 500 }, Shown(form, "*20"));
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void ReloadDataIsOffWhileStartRecordsAgain()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    var reload = (DevComponents.DotNetBar.ButtonItem)Field(form, "ReloadDataButton");
                    Call(form, "OnStartAcquisitionClicked", null, EventArgs.Empty);
                    Until(() => Bench.Memory(0x3000, 1)[0] == 1);
                    PlaceCapture();
                    Bench.Memory(0x3048, new byte[] { 4 });
                    Until(() => History(form).Count == 1);
                    // The next run started the ECU again after drawing the capture.
                    Until(() => Bench.Memory(0x3048, 1)[0] == 0);
                    // While auto-restart is running, Reload stays disabled. After the checks, Stop
                    // is pressed and the test waits for the refresh timer to end the run.
                    Assert.False(reload.Enabled);
                    Call(form, "OnStartAcquisitionClicked", null, EventArgs.Empty);
                    Until(() => !((Timer)Field(form, "refreshTimer")).Enabled);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void EveryCaptureIsExportedUnderTheFilePrefixToTheChosenFolder()
        {
            using (var bench = new Bench())
            {
                var form = Open();
                try
                {
                    RunTwice(form);
                    // A prefix typed with a character no file name can hold loses it.
                    ((DevComponents.DotNetBar.TextBoxItem)Field(form, "PrefixBox")).Text = "bench/A_";
                    string dir = Path.Combine(bench.Data, "mdf");
                    Directory.CreateDirectory(dir);
                    // Presetting the MDF folder setting means that pressing OK in the folder
                    // dialog chooses this folder. The export then writes every capture in the
                    // history into it.
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MDFDirectory", new LandaVik.AppLevelECTSetting(dir));
                    Pressing("ok", () => Call(form, "OnBrowseMdfClick", null, EventArgs.Empty));
                    // The names carry a fixed-width date and time down to milliseconds, so sorting
                    // them by name puts the captures in the order they were taken.
                    string[] files = Directory.GetFiles(dir).OrderBy(f => f).ToArray();
                    Assert.Equal(2, files.Length);
                    Assert.All(files, f => Assert.Matches(@"^benchA_\d{4}_\d\d_\d\d \d\d_\d\d_\d\d_\d{3}\.MDF$", Path.GetFileName(f)));
                    Assert.Equal(new[] { 200d, 300, 400, 100 }, Rpm(form, files[0]));
                    Assert.Equal(new[] { 600d, 700, 800, 500 }, Rpm(form, files[1]));
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void TheCaptureShownIsSavedAsAnImageAndPrintedToAFile()
        {
            using (var bench = new Bench())
            {
                var form = Open();
                try
                {
                    RunOnce(form);
                    string image = Path.Combine(bench.Data, "capture.png"), page = Path.Combine(bench.Data, "page.png");
                    Pressing("save", () => Call(form, "OnExportImageClick", null, EventArgs.Empty), image);
                    var chart = (Control)Field(Field(form, "chart"), "mainChart");
                    // The saved image has the chart control's client size.
                    using (var bmp = new System.Drawing.Bitmap(image)) Assert.Equal(chart.ClientSize, bmp.Size);
                    // No printer is installed here: printing writes the A4 page to the file named.
                    Pressing("save", () => Call(form, "OnPrintMenuClick", null, EventArgs.Empty), page);
                    // 827 × 1169 matches A4 measured in hundredths of an inch.
                    using (var bmp = new System.Drawing.Bitmap(page)) Assert.Equal(new System.Drawing.Size(827, 1169), bmp.Size);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void ADoubleClickedCaptureIsHandedToTheChartingTool()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    RunOnce(form);
                    var grid = (SuperGridControl)Field(form, "history");
                    var view = (DataGridView)Field(grid, "View");
                    view.CurrentCell = view.Rows[0].Cells[0];
                    // The expected file name is the capture's DateAndTime text with '/', '.' and
                    // ':' replaced by '_', in the temp folder, with an .MDF extension.
                    string file = Path.Combine(Path.GetTempPath(), ((string)((GridRow)grid.PrimaryGrid.Rows[0]).Cells["DateAndTime"].Value).Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".MDF");
                    Call(form, "OnHistoryDoubleClick", null, null);
                    Assert.True(File.Exists(file));
                    // The tool is started from its program folder as written here (where Mono looks for its libraries).
                    string program = Path.Combine(Bench.Install(), "Bin", "ECTChartingTool.exe");
                    Process tool = null;
                    // The tool's process is recognised by a command line that holds the program
                    // path, a NUL separator, and then the exported file. It is killed so it does
                    // not outlive the test.
                    Until(() => (tool = Process.GetProcesses().FirstOrDefault(p => Bench.CommandLine(p.Id).Contains(program + "\0" + file))) != null);
                    tool.Kill();
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void AnAutoScaledChannelFitsItsCaptureTheOthersKeepTheirRange()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    ((GridRow)((SuperGridControl)Field(form, "channelEnablingGrid")).PrimaryGrid.Rows[0]).Cells["AutoScale"].Value = true;
                    RunOnce(form);
                    var chart = (ZentaRio.ELVENOChart)Field(form, "chart");
                    var guids = ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary;
                    // Auto-scale is set on row 0 (*20) before the run. Its range then becomes the
                    // capture's own minimum and maximum, 100 and 400 rpm.
                    Assert.Equal(new[] { 100d, 400 }, new[] { chart.SeriesData.GetMinimum(guids["*20"]), chart.SeriesData.GetMaximum(guids["*20"]) });
                    // *21 is not auto-scaled, so it keeps its configured range rather than the
                    // capture's -10 to 40.
                    Assert.Equal(new[] { -40d, 127 }, new[] { chart.SeriesData.GetMinimum(guids["*21"]), chart.SeriesData.GetMaximum(guids["*21"]) });
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void MoreChannelsThanTheDeviceRecordsKeepTheRunsOff()
        {
            // This bench is built with 1 as its argument, and the window reports at most one
            // channel for it. Two channels enabled in Open are then too many.
            using (new Bench(1))
            {
                var form = Open();
                try
                {
                    var label = (DevComponents.DotNetBar.LabelItem)Field(form, "InfoMessage");
                    var start = (DevComponents.DotNetBar.ButtonItem)Field(form, "StartStopButton");
                    var single = (DevComponents.DotNetBar.ButtonItem)Field(form, "SingleRunButton");
                    Assert.False(start.Enabled || single.Enabled);
                    Assert.True(label.Visible);
                    Assert.Equal("2 channels selected: at most 1.", label.Text);
                    ((GridRow)((SuperGridControl)Field(form, "channelEnablingGrid")).PrimaryGrid.Rows[1]).Cells["EnabledChannel"].Value = false;
                    // Unchecking one channel re-enables both run buttons and hides the message at
                    // once, with no polling.
                    Assert.True(start.Enabled && single.Enabled);
                    Assert.False(label.Visible);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void ChartOptionsChosenInTheMenusAreAppliedAndKeptForTheNextStart()
        {
            using (new Bench())
            {
                Func<FrmMDI, ToolStripMenuItem> dark = f => (ToolStripMenuItem)Field(f, "BlackBackgroundMenu"), white = f => (ToolStripMenuItem)Field(f, "WhiteBackgroundMenu"), xGrid = f => (ToolStripMenuItem)Field(f, "showXAxisGridLinesMenu");
                Func<FrmMDI, ZentaRio.ELVENOChart> chart = f => (ZentaRio.ELVENOChart)Field(f, "chart");
                Func<FrmMDI, System.Drawing.Color> background = f => ((LightningChartLib.WinForms.Charting.LightningChart)Field(chart(f), "mainChart")).Background.Color;
                Func<FrmMDI, ToolStripMenuItem> interpolated = f => (ToolStripMenuItem)Field(f, "YValuesAreInterpolated");
                Func<FrmMDI, DevComponents.DotNetBar.ComboBoxItem> multiplier = f => (DevComponents.DotNetBar.ComboBoxItem)Field(f, "BasePeriodMultiplier");
                var form = Open();
                try
                {
                    dark(form).PerformClick();
                    xGrid(form).PerformClick();
                    interpolated(form).PerformClick();
                    // Index 2 of the multiplier list is shown as "3" after the restart.
                    multiplier(form).SelectedIndex = 2;
                    Assert.NotEqual(System.Drawing.Color.White, background(form));
                    Assert.False(chart(form).ShowXAxisGridLines);
                    Assert.False(interpolated(form).Checked);
                }
                finally
                {
                    // Closing the window is what stores the options. The second Open reads them
                    // back.
                    Close(form);
                }
                form = Open();
                try
                {
                    // The dark and white background items are exclusive. Each click on the
                    // grid-line and interpolation items toggles them, so one click each turns both
                    // off.
                    Assert.True(dark(form).Checked && !white(form).Checked && !xGrid(form).Checked && !interpolated(form).Checked);
                    Assert.Equal("3", multiplier(form).Text);
                    Assert.NotEqual(System.Drawing.Color.White, background(form));
                    Assert.False(chart(form).ShowXAxisGridLines);
                    // Each option is clicked back and the multiplier reset, which checks that the
                    // stored choices can also be changed again.
                    white(form).PerformClick();
                    xGrid(form).PerformClick();
                    interpolated(form).PerformClick();
                    multiplier(form).SelectedIndex = 0;
                    Assert.True(interpolated(form).Checked);
                    Assert.Equal(System.Drawing.Color.White, background(form));
                    Assert.True(chart(form).ShowXAxisGridLines);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void TheAboutBoxNamesTheProgramAndItsVersion()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    string[] shown = null;
                    // The dialog's title and its LabelVersion text are captured through seen
                    // before OK closes it.
                    Pressing("ok", () => Call(form, "OnAboutClick", null, EventArgs.Empty), seen: f => shown = new[] { f.Text, All(f).Single(c => c.Name == "LabelVersion").Text });
                    // The expected version is read from the window's assembly, so the check does
                    // not depend on a fixed version number.
                    Assert.Equal(new[] { "About ECT Oscilloscope", "Version " + typeof(FrmMDI).Assembly.GetName().Version }, shown);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void ClearingTheChannelHistoryAsksInTheOscilloscopesWords()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    // The menu item as a click runs it: the chart library reads its question from EvteLio's file.
                    string shown = null;
                    // Answering "no" leaves the history intact. The message text is read from the
                    // dialog's msgbox_text field.
                    Pressing("no", () => Call(form, "OnClearHistoryClicked", null, EventArgs.Empty), seen: f => shown = (string)Field(f, "msgbox_text"));
                    Assert.Equal("Delete the channel history?", shown);
                    // The part list's title and the EBL export dialog's, from the same file.
                    Assert.Equal("Part selection", LanguageAndUIStaticClass.Tr("PartSelector_Title"));
                    Assert.Equal("Export EBL", LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_EBL_TITLE", ""));
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void TheMainMenusMessagesReloadTheDeviceAndCloseTheWindow()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    // Calls the protected WndProc directly with a message built from the given id,
                    // the same way the main program's notifications would arrive.
                    Action<uint> send = id => form.GetType().GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { Message.Create(form.Handle, (int)id, IntPtr.Zero, IntPtr.Zero) });
                    var before = ProjectLibrary.MyOscilloscope;
                    send(StaticWindowsMessageClass.WM_ECTDN_RELOAD_DEVICE());
                    // Reloading replaces the MyOscilloscope instance, so the test waits both for a
                    // new object and for the pending-reload flag to clear.
                    Until(() => ProjectLibrary.MyOscilloscope != before && !ProjectLibrary.extern_Pending_reload_DEVICE);
                    Assert.Equal(new[] { "*20", "*21" }, ProjectLibrary.MyOscilloscope.OscilloscopeChannels.Select(c => c.name).ToArray());
                    send(StaticWindowsMessageClass.WM_ECTDN_CLOSE());
                    Until(() => form.IsDisposed);
                }
                finally
                {
                    // The quit flag is static state shared with the tests that run after this one.
                    // It is cleared before the window is closed.
                    ProjectLibrary.extern_pending_quit = false;
                    Close(form);
                }
            }
        }

        [Fact]
        public void ACaptureWhoseTriggerRecordIsPastItsRecordsIsDropped()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    Call(form, "SingleRunButton_Click", null, EventArgs.Empty);
                    Until(() => Bench.Memory(0x3000, 1)[0] == 1);
                    PlaceCapture();
                    // With 4 records, only indices 0 to 3 exist. Trigger record 4 is outside them,
                    // so the capture is discarded while the run still ends and the ECU is reset.
                    Bench.Memory(0x304C, new byte[] { 4, 0 });   // trigger record 4 of 4 records
                    Bench.Memory(0x3048, new byte[] { 4 });
                    Until(() => !((Timer)Field(form, "refreshTimer")).Enabled);
                    Assert.Empty(History(form));
                    Assert.Equal(2, Bench.Memory(0x3000, 1)[0]);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        [Fact]
        public void TheWindowDoesNotCloseWhileRecording()
        {
            using (new Bench())
            {
                var form = Open();
                try
                {
                    Call(form, "OnStartAcquisitionClicked", null, EventArgs.Empty);
                    Until(() => Bench.Memory(0x3000, 1)[0] == 1);
                    // During an auto-restart run, Close is refused and the form stays alive. Once
                    // Stop has ended the run, the same Close disposes it.
                    form.Close();
                    Assert.False(form.IsDisposed);
                    Call(form, "OnStartAcquisitionClicked", null, EventArgs.Empty);
                    Until(() => !((Timer)Field(form, "refreshTimer")).Enabled);
                    form.Close();
                    Assert.True(form.IsDisposed);
                }
                finally
                {
                    Close(form);
                }
            }
        }

        /// <summary>
        /// Compares doubles with an absolute tolerance of 1e-9. GetHashCode returns 0 for every
        /// value, so values within the tolerance never hash apart.
        /// </summary>
        private class Tolerance : IEqualityComparer<double>
        {
            public bool Equals(double a, double b) => Math.Abs(a - b) < 1e-9;
            public int GetHashCode(double d) => 0;
        }
    }
}
