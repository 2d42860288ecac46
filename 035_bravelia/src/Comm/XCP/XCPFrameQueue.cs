using bravelia.ASAP2.Properties;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// Stores <see cref="XCPFrame" /> into frame queue dictionary.
    /// </summary>
    public sealed class XCPFrameQueue : FrameQueue<XCPFrame>
    {
        #region Singleton Instance
        private static XCPFrameQueue instance;

        /// <summary>
        /// Instance of singleton.
        /// </summary>
        public static XCPFrameQueue Instance
        {
            // Created lazily on first access.
            get { return instance ?? (instance = new XCPFrameQueue()); }
        }
        #endregion

        #region public

        #region public override

        /// <summary>
        /// Log file name.
        /// </summary>
        /// <returns>const string</returns>
        public override string LogFileName
        {
            get { return "XCPLog.csv"; }
        }

        /// <summary>
        /// Gets the Log file CSV header line.
        /// </summary>
        /// <returns>
        /// string
        /// </returns>
        public override string LogFileCSVHeader
        {
            // Columns match the field order written by XCPFrame.toCSV.
            get { return "Time[s];Source;Len;Ctr;Type;XCP payload;ASCII"; }
        }

        public void enqueueFrame(XCPFrame frame)
        {
            // Master frames are never DAQ, so the three checks below sort every frame into exactly
            // one category: DAQ, command or response.
            bool isDAQ = frame.IsDAQ;

            if (!Settings.Default.XCPLogShowDAQ && isDAQ)
                return;
            if (!Settings.Default.XCPLogShowCMD && frame.IsMasterFrame)
                return;
            // Responses here include events, errors and service packets, meaning any slave frame
            // that is not DAQ.
            if (!Settings.Default.XCPLogShowRES && !frame.IsMasterFrame && !isDAQ)
                return;

            base.addFrame(frame, 1);
        }
        #endregion
        #endregion
    }
}
