/*
 * Queues DoIP frames for logging through a shared instance, and names the CSV log file and its
 * column header. Command frames are dropped when the command-logging setting is off, and response
 * frames are dropped when the response-logging setting is off.
 */
using bravelia.ASAP2.Properties;
using bravelia.Comm;

namespace bravelia.Diagnose.Comm.DoIp
{
    public sealed class DoIPFrameQueue : FrameQueue<BaseFrame>
    {
        #region Singleton Access

        private static DoIPFrameQueue _frameQueue;

        #endregion

        #region Log File

        public override string LogFileName { get { return "DoIPLog.csv"; } }
        public override string LogFileCSVHeader { get { return "Time[s];Source;Version;Type;SrcAdr;DstAdr;Length;Payload;ASCII"; } }

        #endregion

        #region Constructor                                

        public static DoIPFrameQueue Instance
        {
            // The instance is created on first read and reused afterwards.
            get { return _frameQueue ?? (_frameQueue = new DoIPFrameQueue()); }
        }

        public DoIPFrameQueue()
        {
        }

        #endregion

        #region Interface

        /// <summary>
        /// A master frame counts as a command; any other frame counts as a response.
        /// </summary>
        public void enqueueFrame(BaseFrame frame)
        {
            // check show cmd frame
            if (!Settings.Default.DoIPLogShowCMD && frame.IsMasterFrame)
                return;

            // check show response frame
            if (!Settings.Default.DoIPLogShowRES && !frame.IsMasterFrame)
                return;

            base.addFrame(frame, 1);
        }

        #endregion
    }
}
