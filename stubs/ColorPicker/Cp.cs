// Stand-in for ECTColorPicker's Cp, the colour picker dialog of the displays program (027 MelriZa): the colour of the
// selected controls is picked with red, green and blue sliders; each change is announced by ColorPickerChanged while the
// dialog is open (the window applies it at once), OK keeps it, Cancel lets the caller restore the old one. The texts of
// the buttons come from the language table the caller hands in (table "frmColorPicker", rows by ID OK and CANCEL), else English.
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace ECTColorPicker
{
    public delegate void ColorPickerChangedEventHandler(Color newColor, Color oldColor);

    public class Cp : Form
    {
        private readonly TrackBar[] bars = new TrackBar[3];
        private readonly Panel preview = new Panel();
        private readonly Label header = new Label();
        private readonly Label label = new Label();
        private bool loading;
        private Color rgb = Color.Black;

        /// <summary>Raised with the new and the previous colour on every change made in the dialog.</summary>
        public event ColorPickerChangedEventHandler ColorPickerChanged;

        /// <param name="language">The caller's language table (may be null).</param>
        /// <param name="languageCode">The language column, such as "L1".</param>
        /// <param name="size">Height of the colour area in pixels.</param>
        public Cp(DataSet language, string languageCode, int size)
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(320, size + 150);
            header.SetBounds(10, 8, 300, 18);
            label.SetBounds(10, 28, 300, 18);
            preview.SetBounds(10, 50, 300, size - 60 > 20 ? size - 60 : 20);
            preview.BorderStyle = BorderStyle.FixedSingle;
            Controls.AddRange(new Control[] { header, label, preview });
            string[] names = { "R", "G", "B" };
            for (int i = 0; i < 3; i++)
            {
                var name = new Label { Text = names[i] };
                name.SetBounds(10, preview.Bottom + 10 + i * 40, 20, 20);
                var bar = new TrackBar { Minimum = 0, Maximum = 255, TickFrequency = 16 };
                bar.SetBounds(30, preview.Bottom + 5 + i * 40, 280, 30);
                bar.ValueChanged += OnBarChanged;
                bars[i] = bar;
                Controls.Add(name);
                Controls.Add(bar);
            }
            var ok = new Button { Text = LookUp(language, languageCode, "OK", "OK"), DialogResult = DialogResult.OK };
            var cancel = new Button { Text = LookUp(language, languageCode, "CANCEL", "Cancel"), DialogResult = DialogResult.Cancel };
            ok.SetBounds(150, ClientSize.Height - 32, 75, 24);
            cancel.SetBounds(235, ClientSize.Height - 32, 75, 24);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(320, cancel.Bottom + 8);
            ShowColor();
        }

        /// <summary>The text shown above the colour.</summary>
        public string HeaderText { get => header.Text; set { header.Text = value; Text = value; } }

        /// <summary>A second line of text above the colour.</summary>
        public string DialogLabel { get => label.Text; set => label.Text = value; }

        /// <summary>The colour in the dialog.</summary>
        public Color RGB
        {
            get => rgb;
            set { rgb = Color.FromArgb(value.R, value.G, value.B); ShowColor(); }
        }

        private void ShowColor()
        {
            loading = true;
            bars[0].Value = rgb.R;
            bars[1].Value = rgb.G;
            bars[2].Value = rgb.B;
            preview.BackColor = rgb;
            loading = false;
        }

        private void OnBarChanged(object sender, EventArgs e)
        {
            if (loading) return;
            Color old = rgb;
            rgb = Color.FromArgb(bars[0].Value, bars[1].Value, bars[2].Value);
            preview.BackColor = rgb;
            ColorPickerChanged?.Invoke(rgb, old);
        }

        private static string LookUp(DataSet language, string code, string key, string fallback)
        {
            try
            {
                DataTable table = language?.Tables["frmColorPicker"];
                if (table == null || !table.Columns.Contains(code) || !table.Columns.Contains("ID")) return fallback;
                foreach (DataRow row in table.Select("ID = '" + key + "'"))
                    return Convert.ToString(row[code]);
            }
            catch (ArgumentException) { }
            return fallback;
        }
    }
}
