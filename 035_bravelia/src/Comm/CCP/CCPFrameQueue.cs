/*
 * Keeps one shared log queue of CCP frames, created on first use of Instance, with its own file
 * name and CSV header. It drops frames whose kind is switched off in the user settings.
 */
using bravelia.ASAP2.Properties;

namespace bravelia.Comm.CCP
{
    public sealed class CCPFrameQueue : FrameQueue<CCPFrame>
    {
        public override string LogFileName => "CCPLog.csv";
        public override string LogFileCSVHeader => "Time[s];Source;ID;Len;Ctr;Type;CCP payload;ASCII";

        private static CCPFrameQueue instance;
        public static CCPFrameQueue Instance => instance ?? (instance = new CCPFrameQueue());

        /// <summary>
        /// Enqueues the CCP <paramref name="frame"/> if the log settings allow its kind.
        /// </summary>
        /// <param name="frame"></param>
        public void enqueueFrame(CCPFrame frame)
        {
            // Three kinds are filtered apart: DAQ slave frames, master commands, and slave frames
            // that are not DAQ (replies). Each frame falls into exactly one kind, so only one
            // setting decides it.
            bool lastFrameIsDAQ = frame.IsDAQ;

            if (!Settings.Default.CCPLogShowDAQ && lastFrameIsDAQ)
                return;

            if (!Settings.Default.CCPLogShowCMD && frame.IsMasterFrame)
                return;

            if (!Settings.Default.CCPLogShowRES && !frame.IsMasterFrame && !lastFrameIsDAQ)
                return;

            addFrame(frame, 1);
        }
    }
}
