// Stand-in for ECTRTFEditor.exe, the suite's text viewer/editor, as its callers start it and wait for it:
// ECTRTFEditor.exe [/SLAVEMODE] [/HIDDENNAME] [/ENCODING_UTF8] "<file>". One window with a RichTextBox showing the
// file (as RTF when it holds RTF, else as plain text; read and written as UTF-8 with /ENCODING_UTF8, else in the
// system's encoding, no byte order mark written); when the window is closed a changed text is written back to the
// file in the form it was read.
// /SLAVEMODE and /HIDDENNAME are accepted and change nothing.
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace ECTRTFEditor
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string file = null;
            Encoding encoding = Encoding.Default;
            foreach (string a in args)
            {
                if (a.Equals("/ENCODING_UTF8", StringComparison.OrdinalIgnoreCase)) encoding = new UTF8Encoding(false);
                else if (!a.Equals("/SLAVEMODE", StringComparison.OrdinalIgnoreCase) && !a.Equals("/HIDDENNAME", StringComparison.OrdinalIgnoreCase)) file = a;
            }
            Application.EnableVisualStyles();
            Application.Run(new EditorForm(file, encoding));
        }
    }

    class EditorForm : Form
    {
        readonly RichTextBox box = new RichTextBox { Dock = DockStyle.Fill, AcceptsTab = true };
        readonly string file;
        readonly Encoding encoding;
        readonly bool rtf;

        public EditorForm(string file, Encoding encoding)
        {
            this.file = file;
            this.encoding = encoding;
            Text = "ECTRTFEditor";
            ClientSize = new System.Drawing.Size(640, 480);
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(box);
            if (file != null && File.Exists(file))
            {
                string content = File.ReadAllText(file, encoding);
                rtf = content.TrimStart().StartsWith(@"{\rtf", StringComparison.Ordinal);
                if (rtf) box.Rtf = content; else box.Text = content;
                Text = Path.GetFileName(file) + " - ECTRTFEditor";
            }
            // Mono's box leaves its caret past the text after an RTF load (what is typed then goes nowhere)
            box.Select(0, 0);
            box.Modified = false;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            if (file != null && box.Modified) File.WriteAllBytes(file, encoding.GetBytes(rtf ? box.Rtf : box.Text));
            base.OnFormClosed(e);
        }
    }
}
