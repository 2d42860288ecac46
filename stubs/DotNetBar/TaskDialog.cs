// Stand-in for DevComponents DotNetBar's TaskDialog: a modal WinForms dialog showing the given
// title, header, text and buttons, returning the button pressed.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eTaskDialogIcon { Help = 0, Exclamation = 7, Information = 11, Stop = 18 }

    [Flags]
    public enum eTaskDialogButton { None = 0, Ok = 1, Yes = 2, No = 4, Cancel = 8 }

    public enum eTaskDialogResult { None, Ok, Yes, No, Cancel, Custom }

    public enum eTaskDialogBackgroundColor { Default, Red }

    /// <summary>A command shown as an extra button; pressing it raises Executed.</summary>
    public class Command : System.ComponentModel.Component
    {
        public string Text { get; set; }
        public event EventHandler Executed;
        public void Execute() { Executed?.Invoke(this, EventArgs.Empty); }
    }

    public class TaskDialogInfo
    {
        public string Title, Header, Text, FooterText;
        public eTaskDialogIcon TaskDialogIcon;
        public eTaskDialogButton DialogButtons, DefaultButton;
        public eTaskDialogBackgroundColor DialogColor;
        public Command[] Buttons;
        public bool TopMost;

        public TaskDialogInfo(string title, eTaskDialogIcon icon, string header, string text, eTaskDialogButton buttons, eTaskDialogButton defaultButton)
        {
            Title = title; TaskDialogIcon = icon; Header = header; Text = text; DialogButtons = buttons; DefaultButton = defaultButton;
        }

        public TaskDialogInfo(string title, eTaskDialogIcon icon, string header, string text, eTaskDialogButton buttons, eTaskDialogBackgroundColor color,
                              Command[] radioButtons, Command[] buttonCommands, Command checkBoxCommand, string footerText, Image footerImage, bool topMost)
            : this(title, icon, header, text, buttons, eTaskDialogButton.None)
        {
            // This stub drops the radioButtons, checkBoxCommand and footerImage arguments, so the
            // dialog shows no radio buttons, check box or footer image; DotNetBar's TaskDialog
            // shows them.
            DialogColor = color; Buttons = buttonCommands; FooterText = footerText; TopMost = topMost;
        }
    }

    public static class TaskDialog
    {
        public static eTaskDialogResult Show(TaskDialogInfo info) { return Show(null, info); }

        public static eTaskDialogResult Show(IWin32Window owner, TaskDialogInfo info)
        {
            var result = eTaskDialogResult.None;
            using (var form = new Form())
            {
                form.Text = info.Title; form.TopMost = info.TopMost; form.FormBorderStyle = FormBorderStyle.FixedDialog;
                form.StartPosition = FormStartPosition.CenterScreen; form.MinimizeBox = false; form.MaximizeBox = false;
                if (info.DialogColor == eTaskDialogBackgroundColor.Red) form.BackColor = Color.MistyRose;
                var layout = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(10) };
                var icon = IconOf(info.TaskDialogIcon);
                if (icon != null) layout.Controls.Add(new PictureBox { Image = icon.ToBitmap(), Size = icon.Size });
                layout.Controls.Add(new Label { Text = info.Header, AutoSize = true, MaximumSize = new Size(500, 0), Font = new Font(form.Font, FontStyle.Bold) });
                if (!string.IsNullOrEmpty(info.Text)) layout.Controls.Add(new Label { Text = info.Text, AutoSize = true, MaximumSize = new Size(500, 0) });
                var row = new FlowLayoutPanel { AutoSize = true };
                foreach (eTaskDialogButton b in new[] { eTaskDialogButton.Ok, eTaskDialogButton.Yes, eTaskDialogButton.No, eTaskDialogButton.Cancel })
                {
                    if ((info.DialogButtons & b) == 0) continue;
                    var button = new Button { Text = b.ToString(), Name = b.ToString() };
                    var pressed = (eTaskDialogResult)Enum.Parse(typeof(eTaskDialogResult), b.ToString());
                    button.Click += (s, e) => { result = pressed; form.Close(); };
                    row.Controls.Add(button);
                    if (b == info.DefaultButton) form.AcceptButton = button;
                    if (b == eTaskDialogButton.Cancel) form.CancelButton = button;
                }
                foreach (Command c in info.Buttons ?? new Command[0])
                {
                    var button = new Button { Text = c.Text, AutoSize = true };
                    button.Click += (s, e) => { c.Execute(); result = eTaskDialogResult.Custom; form.Close(); };
                    row.Controls.Add(button);
                }
                layout.Controls.Add(row);
                if (!string.IsNullOrEmpty(info.FooterText)) layout.Controls.Add(new Label { Text = info.FooterText, AutoSize = true });
                form.Controls.Add(layout);
                // Sized once to its content (a self-sizing dialog lays itself out without end under Mono's X11 driver).
                form.ClientSize = layout.PreferredSize;
                form.ShowDialog(owner);
            }
            return result;
        }

        static Icon IconOf(eTaskDialogIcon icon)
        {
            switch (icon)
            {
                case eTaskDialogIcon.Stop: return SystemIcons.Error;
                case eTaskDialogIcon.Exclamation: return SystemIcons.Warning;
                case eTaskDialogIcon.Information: return SystemIcons.Information;
                case eTaskDialogIcon.Help: return SystemIcons.Question;
            }
            return null;
        }
    }
}
