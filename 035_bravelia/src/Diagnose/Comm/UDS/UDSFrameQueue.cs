/*
 * Logs UDS frames, giving the base queue the name UDSLog.csv and its column header. A shared
 * instance is created on first use of Instance. enqueueFrame filters frames by direction using two
 * settings before it passes them to the base class's addFrame.
 */
using System.Windows.Forms;
using bravelia.ASAP2;
using bravelia.Comm;
using bravelia.DataViews;
using bravelia.DataViews.Tables;


#pragma warning disable 1591 

namespace bravelia.Diagnose.Comm.UDS
{
    #region "UDSFrameQueue"


    public sealed class UDSFrameQueue : FrameQueue<UDSFrame>
    {
        static UDSFrameQueue mInstance;

        #region "Properties"

        public override string LogFileName => "UDSLog.csv";
        public override string LogFileCSVHeader => "Time[s];Source;Len;Service;Subfunction;Payload;ASCII";

        public static UDSFrameQueue Instance
        {
            get { return mInstance ?? (mInstance = new UDSFrameQueue()); }
        }

        #endregion

        #region "Other"

        public UDSFrameQueue()
        {
           
        }

        /// <summary>
        /// Commands (master frames) are dropped when UDSLogShowCMD is off and responses when
        /// UDSLogShowRES is off; with both off, nothing is logged.
        /// </summary>
        public void enqueueFrame(UDSFrame frame)
        {
            if (!bravelia.ASAP2.Properties.Settings.Default.UDSLogShowCMD && frame.IsMasterFrame)
                return;
            if (!bravelia.ASAP2.Properties.Settings.Default.UDSLogShowRES && !frame.IsMasterFrame)
                return;

            addFrame(frame);
        }

        #endregion


    }

    #endregion
}

#pragma warning restore 1591
