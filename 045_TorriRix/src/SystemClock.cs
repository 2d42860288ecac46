namespace TorriRix.SystemClock
{
    public static class Clock
    {
        /// <summary>Milliseconds since the system started, for timeouts measured by difference.</summary>
        public static int TickCount => System.Environment.TickCount;
    }
}
