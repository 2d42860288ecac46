/*
 * Starts the application and exits immediately if the ECT database service check fails. Otherwise
 * it records the start time, sets up chart licensing, DPI awareness and visual styles, then builds
 * FrmMDI and runs it only if the form's constructor reports success.
 */
using EvteLio;
using System;
using System.Windows.Forms;

namespace OscilloscopeLauncher
{
    // Program — entry point di ECT Oscilloscope.
    static class Program
    {
        /// <summary>
        /// Set once in Main. It stays assigned even when the form reports failure and the
        /// application exits.
        /// </summary>
        public static EvteLio.FrmMDI MainForm;
        public static DateTime StartTime;

        [STAThread]
        static void Main()
        {
            // The check receives the ECT installation folder combined with "Bin". A false result
            // exits before any window is created.
            if ((!LandaVik.System.CheckECTDbServiceMain("ECT", System.IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin"))) == true)
            {
                System.Windows.Forms.Application.Exit();
                return;
            }

            StartTime = System.DateTime.Now;


            // Initialize the LightningChart deployment key. This should be called
            // before creating any LightningChart controls
            LightningChartLib.WinForms.Charting.LightningChart.SetDeploymentKey("YOUR_LIGHTNINGCHART_DEPLOYMENT_KEY");

            // DPI awareness is requested only when the Windows major version is 6 or higher, and
            // before any form is created.
            if (System.Environment.OSVersion.Version.Major >= 6)
            {
                TorriRix.Dpi.SetProcessDPIAware();
            }

            System.Windows.Forms.Application.EnableVisualStyles();
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);

            bool lResult;
            Program.MainForm = new EvteLio.FrmMDI(out lResult);

            // The form reports its own setup result through the out parameter. If the result is
            // false, the form is never shown.
            if (lResult == true)
            {
                // The window covers the whole screen under the mouse cursor, including the taskbar
                // area, because it uses Bounds rather than WorkingArea.
                var screen = System.Windows.Forms.Screen.FromPoint(System.Windows.Forms.Cursor.Position);
                Program.MainForm.Bounds = screen.Bounds;
                System.Windows.Forms.Application.Run(Program.MainForm);
            }
            else
            {
                System.Windows.Forms.Application.Exit();
                return;
            }
        }
    }

}
