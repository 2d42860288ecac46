/*
 * Adds J1939 decoding on top of CAN frames and logs them. J1939Frame copies a CANFrame and reads
 * priority, data pages, PDU format, PGN and source address from bit fields of the 29-bit ID.
 * J1939FrameQueue is a shared log queue whose enqueueFrame drops frames according to application
 * settings before adding them.
 */
using System;
using System.Collections.Generic;

using bravelia.Helpers;
using bravelia.ASAP2If;

namespace bravelia.Comm.CAN
{
    public enum J1939PDUFormat
    {
        /// <summary>
        /// point to point
        /// </summary>
        PDU1,
        /// <summary>
        /// broadcast
        /// </summary>
        PDU2
    }

    #region Frame/Dict/Queue
    public sealed class J1939Frame : CANFrame
    {
        /// <summary>
        /// Copies bus id, ID, data, master flag, type and elapsed time from the source frame.
        /// </summary>
        public J1939Frame(CANFrame frame) : base(ref frame.BusID, frame.ID, frame.Data, frame.IsMasterFrame, frame.Type)
        {
            Elapsed = frame.Elapsed;
        }

        /// <summary>
        /// Bits 26 to 28; ID 0x18FEF100 gives priority 6.
        /// </summary>
        public static byte getPriority(uint id) => (byte)((id >> 26) & 0x7);

        public byte Priority => getPriority(ID);
        public byte ExDataPage => (byte)((ID >> 25) & 0x1);
        public byte DataPage => (byte)((ID >> 24) & 0x1);
        /// <summary>
        /// A PDU format byte below 0xF0 means PDU1, so 0xFE in the example ID gives PDU2.
        /// </summary>
        public J1939PDUFormat PDUFormat => ((ID >> 16) & 0xFF) < 0xF0 ? J1939PDUFormat.PDU1 : J1939PDUFormat.PDU2;
        public byte PDUSpecific => (byte)((ID >> 8) & 0xFF);
        /// <summary>
        /// Bits 8 to 25, so the example ID gives 0xFEF1; the PDU specific byte is included for PDU1
        /// too.
        /// </summary>
        public uint PGN => (ID >> 8) & 0x3FFFF;
        public byte SourceAddress => (byte)(ID & 0xFF);

        #region Overrides
        public override string toCSV() => getStringFormat("{0};\"{1}\";\"{2}\";{3};{4};\"{5}\";{6};{7};{8};{9};\"{10}\";\"{11}\"", '"');

        public override string toClipboard() => getStringFormat("{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}\t{8}\t{9}\t{10}\t{11}", '\t');

        /// <summary>
        /// The ID is masked to 29 bits so the extended flag does not appear in the hex text.
        /// </summary>
        private string getStringFormat(string format, char delimiter) =>
                    string.Format(format, getTimeStr(0), BusID, (ID & CANProvider.CAN_EXT_ID_MASK).ToString("X"),
                                  Priority, DataPage, PDUFormat, PDUSpecific, PGN, SourceAddress,
                                  Data.Length, getDataStr(), getDataASCIIStr(delimiter));
        #endregion //Overrides
    }

    public sealed class J1939FrameDict : SortedDictionary<ulong, J1939Frame>
    {
    }

    public sealed class J1939FrameQueue : FrameQueue<J1939Frame>
    {
        private static J1939FrameQueue sInstance;

        public override string LogFileName => "J1939Log.csv";

        public override string LogFileCSVHeader => "Time[s];Source;ID;Prio;DP;Format;SA/GE;PGN;SA;Len;Payload;ASCII";

        /// <summary>
        /// Created on first access.
        /// </summary>
        public static J1939FrameQueue Instance => sInstance ?? (sInstance = new J1939FrameQueue());

        public void enqueueFrame(J1939Frame frame, CANProvider provider)
        {
            // A frame is dropped if its master flag's category is switched off, or if a non-empty
            // ID filter does not list it; a null filter passes everything.
            if (!bravelia.ASAP2If.Properties.Settings.Default.J1939LogShowCMD && frame.IsMasterFrame) return;
            if (!bravelia.ASAP2If.Properties.Settings.Default.J1939LogShowRES && !frame.IsMasterFrame) return;
            if (bravelia.ASAP2If.Properties.Settings.Default.J1939IDFilter?.Count > 0 && !bravelia.ASAP2If.Properties.Settings.Default.J1939IDFilter.Contains(frame.ID)) return;

            addFrame(frame, 1);
        }
    }
    #endregion
}
