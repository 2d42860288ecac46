/*
 * Exercises the alert helpers on the UI thread: a modal task dialog answered by a timer, a corner
 * alert that closes itself, and a toast whose image file is removed on dispose. New forms and
 * files are found by comparing snapshots taken before and after each call.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using TelvaVik;
using Xunit;

public class AlertTests
{
    static Form[] OpenForms() { return Application.OpenForms.Cast<Form>().ToArray(); }

    /// <summary>
    /// Pumps messages every 20 ms so the alert's own timers can run. It returns without error once
    /// maxMs passes, so callers must assert the condition afterwards.
    /// </summary>
    static void PumpWhile(Func<bool> condition, int maxMs)
    {
        var watch = Stopwatch.StartNew();
        while (condition() && watch.ElapsedMilliseconds < maxMs) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
    }

    [Fact]
    public void BlockingMessageReturnsTheButtonPressed()
    {
        var timer = new Timer { Interval = 200 };
        // A WinForms timer still ticks inside the modal dialog's message loop. It stops itself
        // before clicking, so the No button is pressed only once.
        timer.Tick += (s, e) =>
        {
            var no = OpenForms().SelectMany(f => f.Controls.Find("No", true)).OfType<Button>().FirstOrDefault();
            if (no != null) { timer.Stop(); no.PerformClick(); }
        };
        timer.Start();
        var result = UIAlertUtilities.SuperBlockingMessage("Error", eTaskDialogIcon.Stop, "scope", "details", eTaskDialogButton.Yes | eTaskDialogButton.No, null);
        Assert.Equal(eTaskDialogResult.No, result);
    }

    [Fact]
    public void NonBlockingAlertTakesColourPositionAndCloses()
    {
        var before = OpenForms();
        UIAlertUtilities.SuperNonBlockingWarningMessage(null, "short", Color.Red);
        var alert = OpenForms().Except(before).Single();
        // The colour passed in is not used as it is: Red is expected to give a DarkRed background.
        Assert.Equal(Color.DarkRed, alert.BackColor);
        var area = Screen.PrimaryScreen.WorkingArea;
        Assert.Equal(new Point(area.Right - alert.Width, area.Bottom - alert.Height), alert.Location);
        // A 5-character message gets the 1-second floor.
        var watch = Stopwatch.StartNew();
        PumpWhile(() => alert.Visible, 5000);
        Assert.False(alert.Visible);
        Assert.InRange(watch.ElapsedMilliseconds, 700, 3000);
    }

    [Fact]
    public void ToastImageIsRemovedOnDispose()
    {
        var pngs = Directory.GetFiles(Path.GetTempPath(), "*.png");
        var toast = new WindowsNotification();
        toast.ToastNotification("title", "message", new Bitmap(16, 16), Color.White);
        var made = Directory.GetFiles(Path.GetTempPath(), "*.png").Except(pngs).Single();
        toast.Dispose();
        Assert.False(File.Exists(made));
    }
}
