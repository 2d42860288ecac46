/*
 * Starts the application. It records the start time, takes an optional file path from the command
 * line and sets the charting library key. It then makes the process DPI-aware and measures the
 * screen scale, opens the main window over the screen under the cursor and runs the message loop.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using TorriRix;
using LightningChartLib.WinForms.Charting;

namespace Launcher
{
	internal static class ApplicationStarter
	{
		public static DateTime StartTime;
		public static ECTChartingTool.FrmMDI MainWindow;
		public static float DpiScaleX;
		public static float DpiScaleY;

		[STAThread]
		private static void Main()
		{
			StartTime = DateTime.Now;
			string logPath = "";
			//Check for argument (filename) passed via program's sendTo command
			if (Environment.GetCommandLineArgs().Length == 2)
			{
				// Index 0 is the program path, so exactly two entries mean one file argument. Any
				// other count leaves the path empty.
				logPath = Environment.GetCommandLineArgs()[1];
			}
            string lightningchartKEY = "YOUR_LIGHTNINGCHART_DEPLOYMENT_KEY";
            LightningChart.SetDeploymentKey(lightningchartKEY);
			//check windows os
			OperatingSystem os = Environment.OSVersion;
			Version vs = os.Version;
			int iOSMajor = vs.Major;
			if (iOSMajor >= 6)
			{
				//---Windows Vista or later, disable scaling
				Dpi.SetProcessDPIAware();
			}
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
			{
				float dpiX = graphics.DpiX;
				float dpiY = graphics.DpiY;
				// 96 dpi is the baseline, so 144 dpi gives a scale of 1.5.
				DpiScaleX = dpiX / 96f;
				DpiScaleY = dpiY / 96f;
			}
			MainWindow = new ECTChartingTool.FrmMDI(logPath);
			var screen = Screen.FromPoint(Cursor.Position);
			MainWindow.Bounds = screen.Bounds;
			Application.Run(MainWindow);
		}
	}
}
