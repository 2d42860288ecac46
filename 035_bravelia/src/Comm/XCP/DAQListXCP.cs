using System;
using System.Collections.Generic;
using bravelia.ASAP2;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// Single DAQ list consisting of ODT's.
    /// </summary>
    public sealed class DAQListXCP : DAQList
    {
        /// <summary>
        /// Raw tick count of the previous timestamp. Zero means there is no previous sample, so the
        /// next call returns 0 s; clearData resets it to zero.
        /// </summary>
        private uint lastTimeStampTicks;
        public readonly A2LXCP_EVENT Evt;
        private readonly ODTDict odtDict;
        public StartStopMode State;
        public DAQListMode Mode;

        /// <summary>
        /// ODT dictionary.
        /// </summary>
        /// <returns>
        /// Dictionary odt.PID -> odt
        /// </returns>
        public ODTDict ODTDict
        { 
            get { return odtDict; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="daqNo"></param>
        /// <param name="evt"></param>
        /// <param name="firstPID"></param>
        public DAQListXCP(ushort daqNo, A2LXCP_EVENT evt, byte firstPID = 0) : base(daqNo, firstPID)
        {
            odtDict = new ODTDict();
            Evt = evt;
        }

        /// <summary>
        /// Converts the data of a timestamp (x number of byte/WORD/DWORD - depending on frame format) to double.
        /// </summary>
        /// <param name="dataFrame">The data frame.</param>
        /// <param name="index">The offset of the timestamp in the data frame.</param>
        /// <param name="timeStampSupported">Describes how timestamp is set.</param>
        /// <param name="littleEndian">If set, 16/32-Bit values are byte swapped.</param>
        /// <returns>
        /// Time since the previous timestamp in s.
        /// </returns>
        internal double getTimeStampValue(byte[] dataFrame, int index, A2LXCP_TIMESTAMP_SUPPORTED timeStampSupported, bool littleEndian)
        {
            // Returns NaN rather than throwing when there is no timestamp configuration or no
            // usable frame, so callers must check for NaN.
            if (timeStampSupported == null)
                return double.NaN;

            if (dataFrame == null || index < 0)
                return double.NaN;

            uint ticks;
            long rawValue;

            switch (timeStampSupported.Size)
            {
                case (XCP_TIMESTAMP_SIZE.BYTE):
                    if (dataFrame.Length - index < 1)
                        return double.NaN;
                    ticks = dataFrame[index];
                    // A smaller tick count than last time is taken as a counter wrap, and the
                    // difference is counted through the wrap. Example: last 0xF0, now
                    // 0x10 gives 0x10 + (0x100 - 0xF0) = 32 ticks.
                    rawValue = ticks < lastTimeStampTicks ? ticks + (0x100L - lastTimeStampTicks) : ticks - lastTimeStampTicks;
                    break;
                case (XCP_TIMESTAMP_SIZE.WORD):
                    if (dataFrame.Length - index < 2)
                        return double.NaN;
                    // BitConverter reads in host order; littleEndian requests an extra byte swap
                    // on top of that.
                    ticks = littleEndian ? BitConverter.ToUInt16(dataFrame, index).changeEndianess() : BitConverter.ToUInt16(dataFrame, index);
                    rawValue = ticks < lastTimeStampTicks ? ticks + (0x10000L - lastTimeStampTicks) : ticks - lastTimeStampTicks;
                    break;
                case (XCP_TIMESTAMP_SIZE.DWORD):
                    if (dataFrame.Length - index < 4)
                        return double.NaN;
                    ticks = littleEndian ? BitConverter.ToUInt32(dataFrame, index).changeEndianess() : BitConverter.ToUInt32(dataFrame, index);
                    rawValue = ticks < lastTimeStampTicks ? ticks + (0x100000000L - lastTimeStampTicks) : ticks - lastTimeStampTicks;
                    break;
                default:
                    return double.NaN;
            }

            double timeStamp = 0;
            // The first sample after a reset yields 0 s. A stored tick value of exactly 0 looks
            // the same as having no previous sample.
            if (lastTimeStampTicks != 0)
            {
                // Scales the tick difference to picoseconds. Example: 5 ticks, Ticks = 10, _1US
                // gives 5 * 10 * 1e6 = 5e7 ps, which is 5e-5 s.
                rawValue *= timeStampSupported.Ticks;
                switch (timeStampSupported.Resolution)
                {
                    case XCP_TIMESTAMP_RESOLUTION._1PS: break;
                    case XCP_TIMESTAMP_RESOLUTION._10PS: rawValue *= 10;  break;
                    case XCP_TIMESTAMP_RESOLUTION._100PS: rawValue *= 100; break;
                    case XCP_TIMESTAMP_RESOLUTION._1NS: rawValue *= 1000; break;
                    case XCP_TIMESTAMP_RESOLUTION._10NS: rawValue *= 10000; break;
                    case XCP_TIMESTAMP_RESOLUTION._100NS: rawValue *= 100000; break;
                    case XCP_TIMESTAMP_RESOLUTION._1US: rawValue *= 1000000; break;
                    case XCP_TIMESTAMP_RESOLUTION._10US: rawValue *= 10000000; break;
                    case XCP_TIMESTAMP_RESOLUTION._100US: rawValue *= 100000000; break;
                    case XCP_TIMESTAMP_RESOLUTION._1MS: rawValue *= 1000000000; break;
                    case XCP_TIMESTAMP_RESOLUTION._10MS: rawValue *= 10000000000; break;
                    case XCP_TIMESTAMP_RESOLUTION._100MS: rawValue *= 100000000000; break;
                    case XCP_TIMESTAMP_RESOLUTION._1S: rawValue *= 1000000000000; break;
                    // An unknown resolution throws, while an unknown size above returns NaN.
                    default: throw new NotSupportedException(timeStampSupported.Resolution.ToString());
                }
                timeStamp = rawValue / 1000000000000.0; // ps -> s
            }
            // Stored even on the first sample, so the next call has a reference value.
            lastTimeStampTicks = ticks;
            return timeStamp;
        }

        /// <summary>
        /// Clears the data.
        /// </summary>
        public override void clearData()
        {
            // Without this reset, the first timestamp after clearing would be measured against
            // stale ticks.
            lastTimeStampTicks = 0;
            base.clearData();
        }
    }
}
