using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ElneTix;
using Xunit;

namespace ElneTix.Tests
{
    /// <summary>Loading data files into sessions and parts, and writing MDF 3, as the charting tool does.</summary>
    public class SessionTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ElneTixTests_" + Guid.NewGuid().ToString("N"));
        private readonly Form owner = new Form();
        private const string Settings = @"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings";
        private readonly object installPath = Microsoft.Win32.Registry.GetValue(Settings, "Path", null);

        public SessionTests()
        {
            Directory.CreateDirectory(dir);
            // An installed copy whose lang folder is the repository's data/lang.
            string data = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(SessionTests).Assembly.Location), "..", "..", "..", "data"));
            Microsoft.Win32.Registry.SetValue(Settings, "Path", data);
            SettingsStaticClass.ApplicationLevelSettingsObj = new LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ElneTix.Tests");
            // The language tables the charting tool loads at its start (its ProjectLibrary).
            LanguageAndUIStaticClass.IndividuaLingua(0);
            LanguageAndUIStaticClass.InizializzaDizionario("ECTChartingTool");
        }

        public void Dispose()
        {
            owner.Dispose();
            Directory.Delete(dir, true);
            // The test run's registry is shared by the test projects after this one.
            if (installPath != null)
                Microsoft.Win32.Registry.SetValue(Settings, "Path", installPath);
            else
                using (var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\PelreRen Srl\ECUCommClient\ECTSettings", true))
                    key?.DeleteValue("Path", false);
        }

        /// <summary>Presses the "ok" button of the time-column list once it shows.</summary>
        private static void PressOkWhenShown()
        {
            Timer t = new Timer { Interval = 150 };
            t.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
                {
                    Button ok = f.Controls.Find("ok", true).OfType<Button>().FirstOrDefault();
                    if (ok != null) { t.Stop(); t.Dispose(); ok.PerformClick(); return; }
                }
            };
            t.Start();
        }

        private List<SessionClass> Load(string file, bool withTimeColumnDialog)
        {
            if (withTimeColumnDialog) PressOkWhenShown();
            List<SessionClass> sessions = new List<SessionClass>();
            Assert.True(SessionAndPartStaticClass.LoadSessionsAndParts(owner, new ProgressBar(), false, 0, true, new List<int>(), ref file, ref sessions, out int code, out string message), "load " + code + " " + message);
            return sessions;
        }

        private static double[] Values(PartClass part, string name)
        {
            int i = part.Channels.Rows.Cast<DataRow>().ToList().FindIndex(r => (string)r["Name"] == name && (bool)r["Managed"]);
            Assert.True(i >= 0, name + " not among the managed channels");
            double[] v = new double[0];
            part.CoordinatePuntiCanale[i].GetValues(ref v);
            return v;
        }

        private string Csv(string name, string text)
        {
            string path = Path.Combine(dir, name);
            File.WriteAllText(path, text);
            return path;
        }

        [Fact]
        public void CsvWithSemicolonsLoadsIntoOneSessionAndPart()
        {
            string file = Csv("engine.csv", "Time;Speed;Temp\n0;1000;20\n0.1;1100;20.5\n0.2;1250.5;21\n");
            List<SessionClass> sessions = Load(file, true);
            Assert.Single(sessions);
            PartClass part = Assert.Single(sessions[0].parti);
            Assert.Equal(new[] { 1000, 1100, 1250.5 }, Values(part, "Speed"));
            Assert.Equal(new[] { 20, 20.5, 21 }, Values(part, "Temp"));
            double[] times = new double[0];
            part.CanaleTempi[1].GetValues(ref times);
            Assert.Equal(new[] { 0, 0.1, 0.2 }, times.Select(t => Math.Round(t, 6)).ToArray());

            // A short log (fewer characters than the 50 rows the separator detector looks at) loads too.
            Assert.Equal(new[] { 1d, 2 }, Values(Load(Csv("short.csv", "Time;A\n0;1\n1;2\n"), true)[0].parti[0], "A"));
        }

        [Fact]
        public void CsvSeparatorDetectorEndsOnAFileWithNoSeparator()
        {
            // A single-column file: no candidate separator is counted, so there is none to give.
            int length = 0;
            var detect = System.Threading.Tasks.Task.Run(() => CsvSeperatorDetector.DetectSeparatorCode(new StringReader("Time\n0\n1\n"), 50, ref length));
            Assert.True(detect.Wait(5000), "the detector did not end");
            Assert.Equal('\0', detect.Result);
        }

        [Fact]
        public void DuplicateChannelOfTheSameConversionIsLeftOut()
        {
            string file = Csv("dup.csv", "Time;Speed;Speed\n0;1000;1000\n0.5;1100;1100\n1;1250.5;1250.5\n");
            PartClass part = Load(file, true)[0].parti[0];
            Assert.Single(part.Channels.Rows.Cast<DataRow>().Where(r => (string)r["Name"] == "Speed" && (bool)r["Managed"]));
        }

        [Fact]
        public void PartWrittenAsMdf3ReadsBackWithTheSameValues()
        {
            string csv = Csv("source.csv", "Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n");
            PartClass part = Load(csv, true)[0].parti[0];
            string mdf = Path.Combine(dir, "copy.mdf");
            Assert.True(MDFUtility.GeneraMDF2(owner, new List<BandClass>(), mdf, part, true));
            PartClass back = Assert.Single(Load(mdf, false)[0].parti);
            Assert.Equal(new[] { 1000, 1100, 1250.5 }, Values(back, "Speed"));
            Assert.Equal(new[] { 20, 20.5, 21 }, Values(back, "Temp"));
        }

        [Fact]
        public void CsvRowsAfterATimeStepBackAreKeptAndTheSamplingRatesAreInOrder()
        {
            // The row at 0.4 s (before the one at 0.5 s) is left out; the rows after it load.
            PartClass part = Load(Csv("back.csv", "Time;Speed\n0;1\n0.5;2\n0.4;3\n0.75;4\n1.25;5\n"), true)[0].parti[0];
            Assert.Equal(new double[] { 1, 2, 4, 5 }, Values(part, "Speed"));
            // Steps of 0.5 s and 0.25 s: 2 Hz at least, 4 Hz at most.
            DataRow speed = part.Channels.Rows.Cast<DataRow>().Single(r => (string)r["Name"] == "Speed");
            Assert.Equal(2, (double)speed["MinimumSamplingRate"], 6);
            Assert.Equal(4, (double)speed["MaximumSamplingRate"], 6);
        }

        [Fact]
        public void ChannelWithAMultiByteNameOfThirtyOneCharactersIsWrittenAsMdf3()
        {
            // 31 characters, 32 bytes in UTF-8: the short-name field of the channel block is 32 bytes.
            string name = "Temperatura acqua del motore \u00b0C";
            PartClass part = Load(Csv("deg.csv", "Time;" + name + "\n0;20\n0.5;20.5\n1;21\n"), true)[0].parti[0];
            string mdf = Path.Combine(dir, "deg.mdf");
            Assert.True(MDFUtility.GeneraMDF2(owner, new List<BandClass>(), mdf, part, true));
            Assert.Equal(new[] { 20, 20.5, 21 }, Values(Assert.Single(Load(mdf, false)[0].parti), name));
        }

        [Fact]
        public void MdfIntegerFieldsOfAnyWidthAreDecoded()
        {
            // A 12-bit field at bit 0 and a 4-bit field at bit 4, unsigned and signed.
            Assert.Equal(0xABCUL, CNBLOCK3.UnsignedBitExtracted(new byte[] { 0xBC, 0x0A }, 12, 0, 0));
            Assert.Equal(-1L, CNBLOCK3.SignedBitExtracted(new byte[] { 0xFF, 0x0F }, 12, 0, 0));
            Assert.Equal(-2L, CNBLOCK3.SignedBitExtracted(new byte[] { 0xE0 }, 4, 0, 4));
        }

        [Fact]
        public void SessionWrittenAsEblReadsBackWithTheSameValues()
        {
            SessionClass session = Load(Csv("source.csv", "Time;Speed;Temp\n0;1000;20\n0.5;1100;20.5\n1;1250.5;21\n"), true)[0];
            // An EBL file as the chart's export writes it: format version 2, the session count, the sessions.
            string ebl = Path.Combine(dir, "copy.EBL");
            using (BinaryWriter writer = new BinaryWriter(File.Create(ebl)))
            {
                writer.Write(2);
                writer.Write(1);
                session.WriteToEBLFile(owner, writer);
            }
            PartClass back = Assert.Single(Assert.Single(Load(ebl, false)).parti);
            Assert.Equal(new[] { 1000, 1100, 1250.5 }, Values(back, "Speed"));
            Assert.Equal(new[] { 20, 20.5, 21 }, Values(back, "Temp"));
        }

        [Fact]
        public void TdmsFileLoadsItsChannelsWithTheirValues()
        {
            // data/engine.tdms: group Engine, Speed (float64, rpm) and Temp (int16, degC), 5 values each,
            // waveform timing of 0.1 s from 2024-03-15 10:00:00.
            string file = Path.Combine(dir, "engine.tdms");
            File.Copy(Path.Combine(Path.GetDirectoryName(typeof(SessionTests).Assembly.Location), "data", "engine.tdms"), file);
            SessionClass session = Assert.Single(Load(file, false));
            PartClass part = Assert.Single(session.parti);
            Assert.Equal(new[] { 800, 1000, 1500, 2000, 2500.5 }, Values(part, "Engine.Speed"));
            Assert.Equal(new double[] { 20, 25, 31, -4, 40 }, Values(part, "Engine.Temp"));
            Assert.Equal("degC", part.Channels.Rows.Cast<DataRow>().Single(r => (string)r["Name"] == "Engine.Temp")["Unit"]);
            double[] times = new double[0];
            part.CanaleTempi[1].GetValues(ref times);
            Assert.Equal(new[] { 0, 0.1, 0.2, 0.3, 0.4 }, times.Select(t => Math.Round(t, 6)).ToArray());
            Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), session.dataInizioSessione);
        }

        /// <summary>The values and times of a TDMS file's one channel Engine.Speed (float64, 3 values a segment, 0.25 s apart).</summary>
        private double[][] TdmsSpeed(string name)
        {
            string file = Path.Combine(dir, name);
            File.Copy(Path.Combine(Path.GetDirectoryName(typeof(SessionTests).Assembly.Location), "data", name), file);
            PartClass part = Assert.Single(Assert.Single(Load(file, false)).parti);
            double[] times = new double[0];
            part.CanaleTempi[0].GetValues(ref times);
            return new[] { Values(part, "Engine.Speed"), times.Select(t => Math.Round(t, 6)).ToArray() };
        }

        [Fact]
        public void TdmsSegmentOfRawDataOnlyKeepsThePreviousSegmentsChannel()
        {
            // data/appended.tdms: the second segment holds raw data only (no metadata), as data appended to a file.
            double[][] speed = TdmsSpeed("appended.tdms");
            Assert.Equal(new[] { 800, 1000, 1500, 2000, 2500.5, 3000 }, speed[0]);
            Assert.Equal(new[] { 0, 0.25, 0.5, 0.75, 1, 1.25 }, speed[1]);
        }

        [Fact]
        public void TdmsWaveformWithoutSampleCountContinuesItsTimesInTheNextSegment()
        {
            // data/nosamples.tdms: two segments with metadata, the channel without the optional wf_samples.
            double[][] speed = TdmsSpeed("nosamples.tdms");
            Assert.Equal(new[] { 800, 1000, 1500, 2000, 2500.5, 3000 }, speed[0]);
            Assert.Equal(new[] { 0, 0.25, 0.5, 0.75, 1, 1.25 }, speed[1]);
        }

        [Fact]
        public void TdmsSegmentWhoseChannelHoldsNoValuesIsPassedOver()
        {
            // data/emptyfirst.tdms: the first segment lists the channel with 0 values, the second holds 3.
            double[][] speed = TdmsSpeed("emptyfirst.tdms");
            Assert.Equal(new double[] { 800, 1000, 1500 }, speed[0]);
        }

        [Fact]
        public void TheChartingToolsMenusTakeTheirTextsFromItsLanguageFile()
        {
            // FrmMDI.TranslateMenus: the export, play and option menus and the export tool tips.
            Assert.Equal("Esporta MDF", LanguageAndUIStaticClass.Tr("ExportMDF"));
            Assert.Equal("Riproduci", LanguageAndUIStaticClass.Tr("Play"));
            Assert.Equal("Applica proprietà dei canali salvati nello storico", LanguageAndUIStaticClass.Tr("ApplySavedChannelProperties"));
            Assert.Equal("I tempi di campionamento sono definiti", LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined"));
            // The chart grid's header of the average between the cursors (ZentaRio ApplyLocalizedTexts).
            Assert.Equal("Media tra i cursori", LanguageAndUIStaticClass.Tr("Average_C1V_C2V"));
        }

        [Fact]
        public void FileThatIsNoDataFileIsRefused()
        {
            string file = Path.Combine(dir, "notes.txt");
            File.WriteAllText(file, "not a log");
            List<SessionClass> sessions = new List<SessionClass>();
            Assert.False(SessionAndPartStaticClass.LoadSessionsAndParts(owner, new ProgressBar(), false, 0, true, new List<int>(), ref file, ref sessions, out int code, out string message));

            // A file named as MDF that holds no MDF, opened as the tool opens a file (with the user):
            // the read error's message from the tool's language file.
            file = Path.Combine(dir, "notes.mdf");
            File.WriteAllText(file, "not a log");
            string shown = null;
            Timer t = new Timer { Interval = 150 };
            t.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
                {
                    var text = f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
                    if (text == null) continue;
                    shown = (string)text.GetValue(f);
                    t.Stop();
                    f.Close();
                }
            };
            t.Start();
            Assert.False(SessionAndPartStaticClass.LoadSessionsAndParts(owner, new ProgressBar(), true, 0, true, new List<int>(), ref file, ref sessions, out code, out message));
            Assert.StartsWith("Il file MDF non può essere letto: ", shown);
        }

        [Fact]
        public void TheLibrarysBoxesTakeTheirTextsFromTheChartingToolsFile()
        {
            // The part loader's memory message (PartClass, message 63) and the chart's prompt for the compared file's
            // offset (ZentaRio OffsetComparedData, input box 0), called as they call them; the duplicate report's heading.
            List<string> shown = new List<string>();
            HashSet<Form> answered = new HashSet<Form>();
            Timer t = new Timer { Interval = 150 };
            t.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(answered.Add).ToArray())
                {
                    var text = f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
                    Control[] prompt = f.Controls.Find("lbl0", true);
                    if (text != null) { shown.Add((string)text.GetValue(f)); f.Close(); }
                    else if (prompt.Length > 0) { shown.Add(prompt[0].Text); ((Button)f.Controls.Find("_comandi_1", true)[0]).PerformClick(); }
                }
            };
            t.Start();
            bool cancelled = false;
            try
            {
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(owner, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 63, new string[0]);
                LanguageAndUIStaticClass.Filtered_Gestione_InputBox(owner, 0, null, "0", "0123456789.-", ref cancelled, false);
            }
            finally
            {
                t.Dispose();
            }
            Assert.Equal(new[] { "Memoria o spazio su disco insufficiente per i valori dei canali.", "Spostamento nel tempo del file di confronto" }, shown);
            Assert.True(cancelled);
            Assert.StartsWith("Canali con lo stesso nome:", LanguageAndUIStaticClass.VoceDiDatabaseMenu("MsgBox", "MSG62", new string[0]));
        }
    }
}
