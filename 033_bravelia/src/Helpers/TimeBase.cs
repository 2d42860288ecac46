using System;
using System.Diagnostics;
using System.Threading;

namespace bravelia.Helpers
{
	/// <summary>
	/// The process-wide time base: a stopwatch started with the first use, plus the DAQ time
	/// (seconds since the last measurement start) and the time of the last DAQ sample.
	/// </summary>
	public static class TimeBase
	{
		private static readonly Stopwatch mWatch = Stopwatch.StartNew();
		private static readonly DateTime mStart = DateTime.Now;
		private static long mDAQStartTicks;

		/// <summary>
		/// Time stamp of the last received DAQ sample [s].
		/// </summary>
		public static double DAQLastTimestamp;

		/// <summary>
		/// Stopwatch ticks since start (Stopwatch.Frequency per second).
		/// </summary>
		public static long ElapsedTicks => mWatch.ElapsedTicks;

		public static TimeSpan Elapsed => mWatch.Elapsed;

		/// <summary>
		/// Seconds since the last resetDAQTime.
		/// </summary>
		public static double ElapsedDAQSeconds => (double)(mWatch.ElapsedTicks - mDAQStartTicks) / Stopwatch.Frequency;

		public static double getDAQTime() => ElapsedDAQSeconds;

		public static void resetDAQTime()
		{
			mDAQStartTicks = mWatch.ElapsedTicks;
			DAQLastTimestamp = 0;
		}

		/// <summary>
		/// The local time at start plus the given TimeSpan ticks.
		/// </summary>
		public static DateTime AddTicks(long ticks) => mStart.AddTicks(ticks);

		/// <summary>
		/// Waits the given microseconds; short waits spin, longer ones sleep.
		/// </summary>
		public static void BlockForMicroSecs(long microSecs)
		{
			long end = mWatch.ElapsedTicks + microSecs * Stopwatch.Frequency / 1000000;
			if (microSecs > 2000)
				Thread.Sleep((int)(microSecs / 1000) - 1);
			while (mWatch.ElapsedTicks < end)
				Thread.SpinWait(10);
		}
	}
}
