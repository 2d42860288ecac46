/*
 * Tests the charting control as the tool drives it: a CSV or MDF file goes through the session
 * loader, one part of it is loaded into the chart on the main or compared side, and cursors,
 * segments, exports, the date axis and saved channel properties are checked. The checks go through
 * the chart's series store and its charting-library controls. xUnit builds a new instance for
 * every test, so each test gets its own temp data folder, settings and chart in a shown form.
 * Dispose stops the chart's current-values worker before the form and folder go. Dialogs raised
 * while loading are answered by a timer that clicks their ok button.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ElneTix;
using Xunit;
using ZentaRio;

namespace ZentaRio.Tests
{
    /// <summary>The chart control as the charting tool creates and loads it (FrmMDI.CreateChart, OpenMainFile).</summary>
    public class ChartTests : IDisposable
    {
        /// <summary>
        /// A fresh folder for each test instance; format N gives 32 hex digits with no dashes.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ZentaRioTests_" + Guid.NewGuid().ToString("N"));
        private readonly Form owner = new Form { Width = 1000, Height = 700 };
        private readonly ELVENOChart chart;

        /// <summary>
        /// Every test starts from this state: data folder, settings, language and dictionary set,
        /// then a file-mode chart with no value server docked in a shown form.
        /// </summary>
        public ChartTests()
        {
            Directory.CreateDirectory(dir);
            // An installed copy: its folder in the registry, the data folder here.
            Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", dir);
            LandaVik.Folders.SET_Directory_Data_ECT(dir);
            SettingsStaticClass.ApplicationLevelSettingsObj = new LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ZentaRio.Tests");
            LanguageAndUIStaticClass.IndividuaLingua(0);
            LanguageAndUIStaticClass.InizializzaDizionario("ECTChartingTool");
            chart = new ELVENOChart(Process.GetCurrentProcess().Id, ELVENOChart.ChartMode.FILEMODE, owner, null, new GallaNor.ECTSharedChartingTooolChannelValueClass(), new ProgressBar()) { Dock = DockStyle.Fill };
            // The background refresh of the current values (a thread that reports them to the main
            // menu's chart-value store) stays off here: it would outlive the test's form.
            chart.itIsForbiddenToStartNewUpdateCurrentValuesWorkerBecauseTheApplicationIsClosing = true;
            // The chart is added to the form before Show, so it is docked at the form's size by
            // the time a test loads data.
            owner.Controls.Add(chart);
            owner.Show();
        }

        public void Dispose()
        {
            // The chart's worker is stopped first, while the form can still serve its calls. The
            // folder is deleted last, recursively, once everything that might write to it is gone.
            Close(chart);
            owner.Dispose();
            Directory.Delete(dir, true);
        }

        /// <summary>As the tool's FormClosing: no new current-values worker, then the running one stops;
        /// its last calls into the form are served before the form goes.</summary>
        private static void Close(ELVENOChart c)
        {
            c.itIsForbiddenToStartNewUpdateCurrentValuesWorkerBecauseTheApplicationIsClosing = true;
            c.StopUpdateCurrentValuesWorker2();
            Stopwatch wait = Stopwatch.StartNew();
            // The loop waits for status 0 while pumping messages; after 5 s it gives up silently
            // and disposal goes on.
            while (c.UpdateCurrentValuesWorkerStatus != 0 && wait.ElapsedMilliseconds < 5000)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }

        /// <summary>A CSV file loaded into a session as the tool's open does (the time column list answered "ok").</summary>
        private SessionClass LoadCsv(string text)
        {
            string file = Path.Combine(dir, "log.csv");
            File.WriteAllText(file, text);
            return LoadFile(file);
        }

        private SessionClass LoadFile(string file)
        {
            // The timer is started before the blocking load call and ticks every 150 ms while the
            // load runs. It clicks the first button named ok in any open form, stopping and
            // disposing itself first so that it clicks only once.
            Timer t = new Timer { Interval = 150 };
            t.Tick += (s, e) =>
            {
                // A snapshot of the open forms is walked, because clicking ok can close a form and
                // change the collection mid-loop.
                foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
                {
                    Button ok = f.Controls.Find("ok", true).OfType<Button>().FirstOrDefault();
                    if (ok != null) { t.Stop(); t.Dispose(); ok.PerformClick(); return; }
                }
            };
            t.Start();
            List<SessionClass> sessions = new List<SessionClass>();
            // Only the true result is checked, not the returned code or message; the first session
            // in the list is the one loaded.
            Assert.True(SessionAndPartStaticClass.LoadSessionsAndParts(owner, new ProgressBar(), false, 0, true, new List<int>(), ref file, ref sessions, out int code, out string message));
            return sessions[0];
        }

        private string SeriesKey(string name)
        {
            // Series are keyed by GUID. This finds the one key whose channel has the given name
            // and throws if none or several match.
            return chart.SeriesData.GetACopyOfPrivateDictionary().Single(e => e.Value.ChannelFactoryName == name).Key;
        }

        [Fact]
        public void PartLoadedShowsItsChannelsAndTheCursorsGiveTheStatisticsBetweenThem()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n1.5;900;21.5\n2;1000;22\n");
            // LoadPartData puts part 0 of the session on the main side. In these tests
            // SetSideCount follows each load before the series are counted or drawn.
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            // Speed and Temp make the two series; the time column is the X axis and makes no
            // series.
            Assert.Equal(2, chart.GetSeriesCount());
            // ResetFullView fits the X axis to the data, here the first and last times, 0 and 2.
            chart.ResetFullView(false);
            double xmin = 0, xmax = 0;
            chart.GetMainChartXAxisLimits(ref xmin, ref xmax);
            Assert.Equal(new[] { 0d, 2d }, new[] { xmin, xmax });

            // Two cursors, the channel details expanded (the statistics columns shown).
            chart.EspandiDettagli();
            // The cursors are set to exact sample times, so each reads a sample without choosing
            // between neighbours.
            chart.SetCursorsCount(2);
            chart.AdjustCursorPositionOnActuallyUsedX(0, 0.5, false);
            chart.AdjustCursorPositionOnActuallyUsedX(1, 1.5, false);
            string speed = SeriesKey("Speed");
            // Samples 0.5 .. 1.5 of Speed: 1100, 1250.5, 900.
            Assert.Equal(1083.5, chart.SeriesData.GetAverageBetweenCursors(speed), 6);
            Assert.Equal(900, chart.SeriesData.GetMinimumBetweenCursors(speed));
            Assert.Equal(1250.5, chart.SeriesData.GetMaximumBetweenCursors(speed));
            Assert.Equal(-200, chart.SeriesData.GetDifferenceBetweenCursors(speed), 6);
        }

        [Fact]
        public void ExpandingTheDetailsShowsTheStatisticsBetweenTheCursorsAlreadyPlaced()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n1.5;900;21.5\n2;1000;22\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.ResetFullView(false);
            // Cursors placed while the details are compacted (the statistics columns hidden), then the
            // tool's "Expand details".
            chart.CompattaDettagli();
            chart.SetCursorsCount(2);
            chart.AdjustCursorPositionOnActuallyUsedX(0, 0.5, false);
            chart.AdjustCursorPositionOnActuallyUsedX(1, 1.5, false);
            chart.EspandiDettagli();
            string speed = SeriesKey("Speed");
            Assert.Equal(1083.5, chart.SeriesData.GetAverageBetweenCursors(speed), 6);
            Assert.Equal(900, chart.SeriesData.GetMinimumBetweenCursors(speed));
            // The statistics column, hidden while the details were compacted, must be shown again
            // by the expand, with values for the cursors placed in the meantime.
            Assert.True(((DataGridView)chart.Controls.Find("SeriesDataGrid", true).Single()).Columns["AverageBetweenCursorsC"].Visible);
        }

        [Fact]
        public void CursorsOnNegativeSamplesGiveTheirValuesAndTheStatistics()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;-12\n0.5;1100;-8\n1.25;1250.5;-3\n2;1000;5\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.ResetFullView(false);
            chart.EspandiDettagli();
            chart.SetCursorsCount(2);
            chart.AdjustCursorPositionOnActuallyUsedX(0, 0, false);
            chart.AdjustCursorPositionOnActuallyUsedX(1, 1.25, false);
            string temp = SeriesKey("Temp");
            // Cursor values are read at the samples under the cursors: 0 s gives −12 and 1.25 s
            // gives −3.
            Assert.Equal(new[] { -12d, -3 }, new[] { chart.SeriesData.GetCurrentValues1(temp), chart.SeriesData.GetCurrentValues2(temp) });
            // Samples at 0, 0.5 and 1.25 s: (−12 − 8 − 3) / 3 = −23/3; the difference is −3 −
            // (−12) = 9.
            Assert.Equal(-23 / 3d, chart.SeriesData.GetAverageBetweenCursors(temp), 6);
            Assert.Equal(new[] { -12d, -3, 9 }, new[] { chart.SeriesData.GetMinimumBetweenCursors(temp), chart.SeriesData.GetMaximumBetweenCursors(temp), chart.SeriesData.GetDifferenceBetweenCursors(temp) });
        }

        [Fact]
        public void CursorOneRightOfCursorTwoGivesTheSamplesOfTheMinimumAndMaximum()
        {
            SessionClass session = LoadCsv("Time;Speed\n0;1000\n0.5;1100\n1;1250.5\n1.5;900\n2;1000\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.ResetFullView(false);
            chart.EspandiDettagli();
            chart.SetCursorsCount(2);
            // Cursor 1 is placed to the right of cursor 2. The statistics still cover the samples
            // between the two, 0.5 to 1.5 s, and indices count from the series' first sample, not
            // from the left cursor.
            chart.AdjustCursorPositionOnActuallyUsedX(0, 1.5, false);
            chart.AdjustCursorPositionOnActuallyUsedX(1, 0.5, false);
            string speed = SeriesKey("Speed");
            // Minimum 900 is sample 3 (1.5 s), maximum 1250.5 sample 2 (1 s).
            Assert.Equal(new[] { 3, 2 }, new[] { chart.SeriesData.GetMinimumBetweenCursorsIndex(speed), chart.SeriesData.GetMaximumBetweenCursorsIndex(speed) });
        }

        [Fact]
        public void AChannelMovedToASecondSegmentGetsOneDivider()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            // Temp goes to segment 1 while Speed stays in segment 0. SetSeriesSegment applies the
            // assignment, and two segments call for exactly one dividing constant line in the main
            // chart.
            chart.SeriesData.SetSegment(SeriesKey("Temp"), 1);
            chart.SetSeriesSegment();
            Assert.Single(Descendants(chart).OfType<LightningChartLib.WinForms.Charting.LightningChart>().Single(c => c.Name == "Main").ViewXY.ConstantLines);
        }

        [Fact]
        public void OnANarrowChartCursorTwoReadsTheSampleNearestInTime()
        {
            SessionClass session = LoadCsv("Time;Temp\n0;5\n0.4;-4\n1;3\n1.5;8\n1.6;-10\n2.5;26\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.ResetFullView(false);
            chart.EspandiDettagli();
            // The channel list widened: the chart is left narrow.
            chart.Controls.Find("lefttoppanel", true).Single().Width = owner.ClientSize.Width - 100;
            chart.SetCursorsCount(2);
            var cursors = Descendants(chart).OfType<LightningChartLib.WinForms.Charting.LightningChart>().Single(c => c.Name == "Main").ViewXY.LineSeriesCursors;
            // Cursors here are moved on the library's cursor objects directly, as a drag moves
            // them, not through the chart's own positioning method.
            cursors[0].ValueAtXAxis = 1;
            // Nearest sample 1.6 s; the line there passes -4, the 0.4 s sample's value.
            cursors[1].ValueAtXAxis = 1.75;
            string temp = SeriesKey("Temp");
            Assert.Equal(new[] { 3d, -10 }, new[] { chart.SeriesData.GetCurrentValues1(temp), chart.SeriesData.GetCurrentValues2(temp) });
            // 1.6 s is nearest to 1.75: it is 0.15 away, against 0.75 for 2.5 s. Between 1 and 1.6
            // s the samples are 3, 8 and −10: average 1/3, minimum −10, maximum 8, difference −10
            // − 3 = −13.
            Assert.Equal(new[] { 1 / 3d, -10, 8, -13 }, new[] { chart.SeriesData.GetAverageBetweenCursors(temp), chart.SeriesData.GetMinimumBetweenCursors(temp), chart.SeriesData.GetMaximumBetweenCursors(temp), chart.SeriesData.GetDifferenceBetweenCursors(temp) });
        }

        [Fact]
        public void ACursorMidwayBetweenTwoSamplesReadsTheSameTimeInEveryChannel()
        {
            SessionClass session = LoadCsv("Time;Flow;Level\n0;2;0.3\n3.5;1.1;0.1\n4.5;2.7;0.7\n6;3;0.2\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.ResetFullView(false);
            chart.EspandiDettagli();
            chart.SetCursorsCount(2);
            var cursors = Descendants(chart).OfType<LightningChartLib.WinForms.Charting.LightningChart>().Single(c => c.Name == "Main").ViewXY.LineSeriesCursors;
            cursors[0].ValueAtXAxis = 0;
            // 4 is exactly midway between the 3.5 s and 4.5 s samples, and both channels are
            // expected to read the earlier one, 3.5 s.
            cursors[1].ValueAtXAxis = 4;
            string flow = SeriesKey("Flow"), level = SeriesKey("Level");
            Assert.Equal(new[] { 1.1, 0.1 }, new[] { chart.SeriesData.GetCurrentValues2(flow), chart.SeriesData.GetCurrentValues2(level) });
            // Level between 0 and 3.5 s: (0.3 + 0.1) / 2 = 0.2, maximum 0.3.
            Assert.Equal(new[] { 0.2, 0.3 }, new[] { chart.SeriesData.GetAverageBetweenCursors(level), chart.SeriesData.GetMaximumBetweenCursors(level) });
        }

        [Fact]
        public void DetailsExpandedFirstThenTwoCursorsShowTheStatisticsAtOnce()
        {
            SessionClass session = LoadCsv("Time;Speed\n0;1000\n1;1000\n2;1000\n3;1100\n4;900\n5;1000\n6;1000\n7;1000\n8;1000\n9;1000\n10;1000\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.ResetFullView(false);
            // Cursor 1 is placed at 3 s while there is no second cursor yet; with a 0 to 10 s
            // view, the second cursor lands at 4 s.
            chart.AdjustCursorPositionOnActuallyUsedX(0, 3, false);
            // As the tool's "Expand details", then two cursors: the second one a tenth of the view (1 s) past the first.
            chart.EspandiDettagli();
            chart.SetCursorsCount(2);
            string speed = SeriesKey("Speed");
            // Samples at 3 and 4 s are 1100 and 900: average 1000, difference 900 − 1100 = −200.
            Assert.Equal(new[] { 1000d, 900, 1100, -200 }, new[] { chart.SeriesData.GetAverageBetweenCursors(speed), chart.SeriesData.GetMinimumBetweenCursors(speed), chart.SeriesData.GetMaximumBetweenCursors(speed), chart.SeriesData.GetDifferenceBetweenCursors(speed) });
        }

        [Fact]
        public void TheOverviewsSecondCursorFollowsCursorTwoAndBack()
        {
            SessionClass session = LoadCsv("Time;Speed\n0;1000\n0.5;1100\n1;1250.5\n1.5;900\n2;1000\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            // The main chart and the overview each hold two cursors; the overview is the only
            // library chart not named Main.
            chart.SetCursorsCount(2);
            var charts = Descendants(chart).OfType<LightningChartLib.WinForms.Charting.LightningChart>().ToList();
            var main = charts.Single(c => c.Name == "Main").ViewXY.LineSeriesCursors;
            var overview = charts.Single(c => c.Name != "Main").ViewXY.LineSeriesCursors;
            // Cursor 2 dragged in the main chart: the overview's cursor B follows.
            main[1].ValueAtXAxis = 1.5;
            // Setting the cursor's X is enough for the other chart to follow, with no message pump
            // in between.
            Assert.Equal(1.5, overview[1].ValueAtXAxis);
            // The overview's cursor B dragged: cursor 2 follows.
            overview[1].ValueAtXAxis = 0.5;
            Assert.Equal(0.5, main[1].ValueAtXAxis);
        }

        private static IEnumerable<Control> Descendants(Control c)
        {
            // Lazy and depth first, each control before its children; it walks the tree again on
            // every enumeration.
            return c.Controls.Cast<Control>().SelectMany(d => new[] { d }.Concat(Descendants(d)));
        }

        [Fact]
        public void ChannelsExportedAsCsvLoadBackWithTheirValues()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            string export = Path.Combine(dir, "export.csv");
            // The result must be true; the file is then read back with the same loader as the
            // source.
            Assert.True(chart.ExportToCSVFile(false, export, true));
            PartClass back = LoadFile(export).parti[0];
            foreach (string name in new[] { "Speed", "Temp" })
            {
                // Channels are matched by name prefix, and the row's index is used to index the
                // point arrays, so both lists are expected in the same order.
                int i = back.Channels.Rows.Cast<System.Data.DataRow>().ToList().FindIndex(r => ((string)r["Name"]).StartsWith(name));
                Assert.True(i >= 0, name);
                double[] v = new double[0];
                // GetValues fills v through ref with the channel's values.
                back.CoordinatePuntiCanale[i].GetValues(ref v);
                Assert.Equal(name == "Speed" ? new[] { 1000, 1100, 1250.5 } : new[] { 20, 20.5, 21 }, v);
            }
        }

        [Fact]
        public void ChannelsExportedAsMdfLoadBackWithTheirValues()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            string export = Path.Combine(dir, "export.mdf");
            // The path given is what comes back; here a file is written as well.
            Assert.Equal(export, chart.ExportToMDFFile(export, true));
            PartClass back = LoadFile(export).parti[0];
            foreach (string name in new[] { "Speed", "Temp" })
            {
                int i = back.Channels.Rows.Cast<System.Data.DataRow>().ToList().FindIndex(r => ((string)r["Name"]).StartsWith(name));
                Assert.True(i >= 0, name);
                double[] v = new double[0];
                back.CoordinatePuntiCanale[i].GetValues(ref v);
                Assert.Equal(name == "Speed" ? new[] { 1000, 1100, 1250.5 } : new[] { 20, 20.5, 21 }, v);
            }
        }

        [Fact]
        public void AViewBetweenTwoSamplesExportsNoMdfFile()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            // Zoomed in between the 0.5 s and 1 s samples: no sample in view, nothing to export.
            chart.PerformProgrammaticMainChartXRange(0.6, 0.9);
            string export = Path.Combine(dir, "export.mdf");
            Assert.Equal(export, chart.ExportToMDFFile(export, true));
            Assert.False(File.Exists(export));
        }

        [Fact]
        public void DateAxisShiftsTheMainFileToItsStartDateAndBack()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            // As the tool's "Date axis" menu does with one file loaded.
            chart.OffsetTimeFromSecondsToDateForAllParts();
            double xmin = 0, xmax = 0;
            chart.GetMainChartXAxisLimits(ref xmin, ref xmax);
            // After the shift the axis holds large date values, above 1e9, while the span stays
            // the 1 s of the data.
            Assert.True(xmin > 1e9, "the X axis starts at the part's date: " + xmin);
            Assert.Equal(1, xmax - xmin, 6);
            chart.AdjustCursorPositionOnActuallyUsedX(0, xmin + 0.5, false);
            // A cursor half a second past the new start still reads 1100, the 0.5 s sample, so
            // every sample moved by the same offset.
            Assert.Equal(1100, chart.SeriesData.GetCurrentValues1(SeriesKey("Speed")));
            chart.OffsetTimeFromDateToSecondsForAllParts();
            chart.GetMainChartXAxisLimits(ref xmin, ref xmax);
            // Shifting back restores the original 0 to 1 s exactly.
            Assert.Equal(new[] { 0d, 1 }, new[] { xmin, xmax });
        }

        [Fact]
        public void SecondFileComparedAddsItsChannelsOnTheComparedSide()
        {
            SessionClass main = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            Assert.True(chart.LoadPartData(owner, main, 0, main.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            SessionClass compared = LoadCsv("Time;Speed\n0;900.25\n0.5;950.25\n1;990.5\n1.5;1000.75\n2;1010.5\n");
            // The compared file comes from a separate session, loaded on the COMPARED side, and
            // the side count is then raised to 2.
            Assert.True(chart.LoadPartData(owner, compared, 0, compared.parti[0], 0, CommonEnums.SIDE.COMPARED, false));
            chart.SetSideCount(2);
            var series = chart.SeriesData.GetACopyOfPrivateDictionary().Values.ToList();
            Assert.Equal(3, chart.GetSeriesCount());
            Assert.Equal(new[] { "Speed", "Temp" }, series.Where(v => v.Side == CommonEnums.SIDE.MAIN).Select(v => v.ChannelFactoryName).OrderBy(n => n));
            // Two main series plus one compared make 3. The compared series' last X is 2, the last
            // time of its own file, not of the main one.
            Assert.Equal(2, Assert.Single(series, v => v.Side == CommonEnums.SIDE.COMPARED).xValues_Last);
        }

        [Fact]
        public void TheFileColumnNamesTheMainAndTheComparedFile()
        {
            SessionClass main = LoadCsv("Time;Speed\n0;1000\n1;1100\n");
            Assert.True(chart.LoadPartData(owner, main, 0, main.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            SessionClass compared = LoadCsv("Time;Temp\n0;20\n1;21\n");
            Assert.True(chart.LoadPartData(owner, compared, 0, compared.parti[0], 0, CommonEnums.SIDE.COMPARED, false));
            chart.SetSideCount(2);
            DataGridView grid = (DataGridView)chart.Controls.Find("SeriesDataGrid", true).Single();
            // Each row is found from its series GUID; the SideC cell shows which file the channel
            // comes from.
            Assert.Equal("MAIN", grid.Rows[chart.GetDataGridRowIndexFromGUID(SeriesKey("Speed"))].Cells["SideC"].Value);
            Assert.Equal("COMPARED", grid.Rows[chart.GetDataGridRowIndexFromGUID(SeriesKey("Temp"))].Cells["SideC"].Value);
        }

        [Fact]
        public void ChannelPropertiesSavedAsTheToolClosesAreAppliedAtTheNextLoad()
        {
            // As the tool opens a main file: the part loaded, then its layouts, then the default list shown.
            string file = Path.Combine(dir, "log.csv");
            File.WriteAllText(file, "Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            SessionClass session = LoadFile(file);
            chart.SetApplySavedChannelProperties(true);
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.StartLayouts(true);
            chart.ClickDefaultChannelButton();
            // No saved properties yet: every channel is shown.
            Assert.True(chart.SeriesData.GetSeriesVisible(SeriesKey("Speed")));
            Assert.True(chart.SeriesData.GetSeriesVisible(SeriesKey("Temp")));

            // Temp hidden and Speed recoloured, then the tool closes.
            chart.SeriesData.SetSeriesVisible(SeriesKey("Temp"), false);
            chart.SeriesData.SetColor(SeriesKey("Speed"), System.Drawing.Color.Blue);
            chart.SaveAllLayoutIfChanged();
            // The properties file is written to the Common subfolder of this test's data folder.
            Assert.True(File.Exists(Path.Combine(dir, "Common", "DefaultChannelProperties.CTTX")));

            // A second chart in the same form plays the tool's next run. It is closed in the
            // finally block, since the fixture's Dispose closes only its own chart.
            ELVENOChart next = new ELVENOChart(Process.GetCurrentProcess().Id, ELVENOChart.ChartMode.FILEMODE, owner, null, new GallaNor.ECTSharedChartingTooolChannelValueClass(), new ProgressBar()) { Dock = DockStyle.Fill };
            owner.Controls.Add(next);
            try
            {
                next.SetApplySavedChannelProperties(true);
                session = LoadFile(file);
                Assert.True(next.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
                next.SetSideCount(1);
                next.StartLayouts(true);
                next.ClickDefaultChannelButton();
                var series = next.SeriesData.GetACopyOfPrivateDictionary();
                string speed = series.Single(e => e.Value.ChannelFactoryName == "Speed").Key;
                string temp = series.Single(e => e.Value.ChannelFactoryName == "Temp").Key;
                Assert.True(next.SeriesData.GetSeriesVisible(speed));
                Assert.False(next.SeriesData.GetSeriesVisible(temp));
                // Colours are compared as ARGB because Color equality also weighs whether a colour
                // is named, so a named Blue and the same value read back can differ.
                Assert.Equal(System.Drawing.Color.Blue.ToArgb(), next.SeriesData.GetColor(speed).ToArgb());
            }
            finally
            {
                Close(next);
            }
        }

        [Fact]
        public void WithoutSavedChannelPropertiesNothingIsSavedAndEveryChannelShows()
        {
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            chart.SetApplySavedChannelProperties(false);
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.StartLayouts(true);
            chart.ClickDefaultChannelButton();
            Assert.True(chart.SeriesData.GetSeriesVisible(SeriesKey("Speed")));
            Assert.True(chart.SeriesData.GetSeriesVisible(SeriesKey("Temp")));
            chart.SaveAllLayoutIfChanged();
            // With the switch off, SaveAllLayoutIfChanged writes no properties file, even after
            // the layouts were started.
            Assert.False(File.Exists(Path.Combine(dir, "Common", "DefaultChannelProperties.CTTX")));
        }

        [Fact]
        public void SavedChannelPropertiesThatFailPartwayLeaveTheChartsLive()
        {
            // Saved properties whose Speed row has no Enabled value: applying them throws partway.
            var layout = new System.Data.DataSet("CTLayoutTemplate");
            var rows = layout.Tables.Add("Channel");
            // Enabled is a bool column left null for Speed. WriteSchema stores the column types
            // with the data, so the file reads back with the same typed columns.
            rows.Columns.Add("Name"); rows.Columns.Add("DisplayName"); rows.Columns.Add("Enabled", typeof(bool));
            rows.Columns.Add("Minimum", typeof(double)); rows.Columns.Add("Maximum", typeof(double)); rows.Columns.Add("Color", typeof(int));
            rows.Rows.Add("Speed", "Speed", null, 0d, 2000d, 0);
            Directory.CreateDirectory(Path.Combine(dir, "Common"));
            layout.WriteXml(Path.Combine(dir, "Common", "DefaultChannelProperties.CTTX"), System.Data.XmlWriteMode.WriteSchema);
            SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            chart.SetApplySavedChannelProperties(true);
            Assert.True(chart.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
            chart.SetSideCount(1);
            chart.StartLayouts(true);
            chart.SetCursorsCount(2);
            var charts = Descendants(chart).OfType<LightningChartLib.WinForms.Charting.LightningChart>().ToList();
            // After the throw, no chart may be left with IsUpdating set, and the cursor link
            // between the charts must still work.
            Assert.All(charts, c => Assert.False(c.IsUpdating));
            // Cursor 2 dragged in the main chart: the overview's cursor B still follows.
            charts.Single(c => c.Name == "Main").ViewXY.LineSeriesCursors[1].ValueAtXAxis = 0.5;
            Assert.Equal(0.5, charts.Single(c => c.Name != "Main").ViewXY.LineSeriesCursors[1].ValueAtXAxis);
        }

        [Fact]
        public void CursorValuesReachTheMainMenusChartValueStore()
        {
            // The main menu's chart-value server (018), as the tool's remoting start hands it to the chart.
            var server = new RemotableChartValueGetSetTypeLib.RemotableChartValueGetSetTypeLibClass();
            // This chart gets the value server as its fourth argument. Unlike the fixture's chart,
            // it leaves the worker flag unset, so its current-values worker may run.
            ELVENOChart served = new ELVENOChart(Process.GetCurrentProcess().Id, ELVENOChart.ChartMode.FILEMODE, owner, server, new GallaNor.ECTSharedChartingTooolChannelValueClass(), new ProgressBar()) { Dock = DockStyle.Fill };
            owner.Controls.Add(served);
            try
            {
                SessionClass session = LoadCsv("Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
                Assert.True(served.LoadPartData(owner, session, 0, session.parti[0], 0, CommonEnums.SIDE.MAIN, false));
                served.SetSideCount(1);
                served.AdjustCursorPositionOnActuallyUsedX(0, 0.5, false);
                double value = double.NaN;
                Stopwatch wait = Stopwatch.StartNew();
                // The value arrives asynchronously, so the server is polled with messages pumped
                // until it reports Speed at 1100, the 0.5 s sample under cursor 1, or 5 s pass.
                while (!(server.GetChartingToolChannelValue("", "", "Speed", ref value) && value == 1100) && wait.ElapsedMilliseconds < 5000)
                {
                    Application.DoEvents();
                    System.Threading.Thread.Sleep(20);
                }
                Assert.Equal(1100, value);
            }
            finally
            {
                // Closed even when an assert fails, so its worker does not outlive the test.
                Close(served);
            }
        }
    }
}
