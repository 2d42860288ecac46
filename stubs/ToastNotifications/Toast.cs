// Stand-in for the Windows toast notifications package (Microsoft.Toolkit.Uwp.Notifications): there is no
// Windows notification centre here, so a toast is a small window with its texts and logo, closed when it expires.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.Toolkit.Uwp.Notifications
{
    public enum ToastGenericAppLogoCrop { Default, None, Circle }

    public class ToastNotification
    {
        public DateTimeOffset? ExpirationTime { get; set; }
        public List<string> Texts = new List<string>();
        public Uri AppLogo;
    }

    public class ToastContentBuilder
    {
        private readonly ToastNotification toast = new ToastNotification();

        public ToastContentBuilder AddText(string text) { toast.Texts.Add(text); return this; }

        /// <summary>
        /// The crop argument is ignored here; the real builder passes it on as the logo's crop
        /// hint, so Circle shows a round logo.
        /// </summary>
        public ToastContentBuilder AddAppLogoOverride(Uri uri, ToastGenericAppLogoCrop crop) { toast.AppLogo = uri; return this; }

        public void Show(Action<ToastNotification> customize)
        {
            customize?.Invoke(toast);
            ToastNotificationManagerCompat.Show(toast);
        }
    }

    public static class ToastNotificationManagerCompat
    {
        internal static readonly List<Form> Shown = new List<Form>();

        internal static void Show(ToastNotification toast)
        {
            // The toast appears as a fixed-size window at the bottom right of the primary screen
            // rather than in the Windows notification centre.
            var form = new Form { FormBorderStyle = FormBorderStyle.FixedToolWindow, ShowInTaskbar = false, TopMost = true, Size = new Size(340, 110), StartPosition = FormStartPosition.Manual };
            form.Text = toast.Texts.Count > 0 ? toast.Texts[0] : "";
            if (toast.AppLogo != null && System.IO.File.Exists(toast.AppLogo.LocalPath))
                using (var logo = Image.FromFile(toast.AppLogo.LocalPath))
                    form.Controls.Add(new PictureBox { Image = new Bitmap(logo), Dock = DockStyle.Left, Width = 72, SizeMode = PictureBoxSizeMode.CenterImage });
            form.Controls.Add(new Label { Text = string.Join(Environment.NewLine, toast.Texts.GetRange(1, Math.Max(0, toast.Texts.Count - 1))), Dock = DockStyle.Fill });
            form.Controls[form.Controls.Count - 1].BringToFront();
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            form.Location = new Point(area.Right - form.Width, area.Bottom - form.Height);
            form.FormClosed += (s, e) => Shown.Remove(form);
            Shown.Add(form);
            form.Show();
            if (toast.ExpirationTime.HasValue)
            {
                var timer = new Timer { Interval = (int)Math.Max(1, (toast.ExpirationTime.Value - DateTimeOffset.Now).TotalMilliseconds) };
                timer.Tick += (s, e) => { timer.Dispose(); form.Close(); };
                timer.Start();
            }
        }

        /// <summary>Removes what the toasts left: the windows still shown are closed.</summary>
        public static void Uninstall()
        {
            foreach (Form f in Shown.ToArray()) f.Close();
        }
    }
}
