using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// Specifies the properties of an A2L XCP node.
    /// </summary>
    public sealed class A2LXCP_CAN_FD : A2LXCP_NODE
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_CAN_FD"/> class.
        /// </summary>
        public A2LXCP_CAN_FD()
        {
            Type = A2LType.CAN_FD;
        }

        /// <summary>
        /// <see cref="A2LNODE.writeToA2L(StreamWriter, int, int, HashSet{string})"/>
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            // MAX_DLC is always written and never below 8. A stored 0 or 4 is written as 8, and 64
            // is written as 64.
            writeValue(wr, tab, A2LC_MAX_DLC, Math.Max((uint)8, MaxDLC).ToString());
            // The optional values below are written only when set. Zero, NotSet or false counts as
            // absent, so a parsed value of zero is not written back.
            if (DataTransferBaudrate > 0)
                writeValue(wr, tab, A2LC_CAN_FD_DATA_TRANSFER_BAUDRATE, DataTransferBaudrate.ToString());
            if (SamplePoint > 0)
                writeValue(wr, tab, A2LC_SAMPLE_POINT, SamplePoint.ToString());
            if (BTLCycles > 0)
                writeValue(wr, tab, A2LC_BTL_CYCLES, BTLCycles.ToString());
            if (SJW > 0)
                writeValue(wr, tab, A2LC_SJW, toHex(SJW));
            if (MaxDLCRequired)
                writeValue(wr, tab, null, A2LC_MAX_DLC_REQUIRED);
            if (SyncEdge != XCP_SYNCEDGE.NotSet)
                writeValue(wr, tab, A2LC_SYNC_EDGE, SyncEdge.ToString());
            if (SecondarySamplePoint > 0)
                writeValue(wr, tab, A2LC_SECONDARY_SAMPLE_POINT, SecondarySamplePoint.ToString());
            if (TransceiverDelayCompensation != XCP_TRANSCEIVER_DELAY_COMPENSATION.NotSet)
                writeValue(wr, tab, A2LC_TRANSCEIVER_DELAY_COMPENSATION, TransceiverDelayCompensation.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_CAN_FD"/> class.
        /// </summary>
        internal A2LXCP_CAN_FD(int startLine) : base(startLine)
        {
            // Starts at 8 so that a node whose tokens lack MAX_DLC keeps the minimum DLC.
            MaxDLC = 8;
        }

        ushort maxdlc = 8;
        /// <summary>
        /// Maximum length of CAN message: SHORT [uint8]: `MAX_DLC` parameter (CAN-FD devices: between 0 and 64).
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(ushort), "8")]
        public ushort MaxDLC
        {
            get { return maxdlc; }
            set { maxdlc = value; }
        }

        uint dataTransferBaudrate = 0;
        /// <summary>
        /// The Data transfer Baudrate [Hz]: LONG (CAN-FD devices only).
        /// </summary>
        [Category("Data")]
        [Description("Data transfer BAUDRATE [Hz]")]
        [XmlAttribute]
        public uint DataTransferBaudrate
        {
            get { return dataTransferBaudrate; }
            set { dataTransferBaudrate = value; }
        }

        byte samplePoint = 0;
        /// <summary>
        /// Sample point receiver [% complete bit time]: UBYTE (CAN-FD devices: between 0 and 99).
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [Description("Sample point receiver [% complete bit time].")]
        public byte SamplePoint
        {
            get { return samplePoint; }
            set { samplePoint = value; }
        }

        byte secondarySamplePoint = 0;
        /// <summary>
        /// Sender sample point [% complete bit time]: UBYTE (CAN-FD devices only: between 0 and 99) (default: 0).
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [Description("Sender sample point [% complete bit time].")]
        public byte SecondarySamplePoint
        {
            get { return secondarySamplePoint; }
            set { secondarySamplePoint = value; }
        }

        byte btlCycles = 0;
        /// <summary>
        /// BTL_CYCLES [slots per bit time]: UBYTE (CAN-FD devices only: at least 8).
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(typeof(byte), "0")]
        [Description("BTL_CYCLES [slots per bit time].")]
        public byte BTLCycles
        {
            get { return btlCycles; }
            set { btlCycles = value; }
        }

        byte sjw = 0;
        /// <summary>
        /// Length synchr. segment [BTL_CYCLES]: UBYTE (CAN-FD devices only).
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(typeof(byte), "0")]
        [Description("length synchr. segment [BTL_CYCLES].")]
        public byte SJW
        {
            get { return sjw; }
            set { sjw = value; }
        }

        XCP_SYNCEDGE syncEdge = XCP_SYNCEDGE.NotSet;
        /// <summary>
        /// Sync Edge: choice(SINGLE|DUAL) (CAN-FD devices only).
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(XCP_SYNCEDGE.NotSet)]
        public XCP_SYNCEDGE SyncEdge
        {
            get { return syncEdge; }
            set { syncEdge = value; }
        }

        XCP_TRANSCEIVER_DELAY_COMPENSATION transceiverDelayCompensation = XCP_TRANSCEIVER_DELAY_COMPENSATION.NotSet;
        /// <summary>
        /// Transceiver delay compensation: CAN-FD only.
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(XCP_TRANSCEIVER_DELAY_COMPENSATION.NotSet)]
        public XCP_TRANSCEIVER_DELAY_COMPENSATION TransceiverDelayCompensation
        {
            get { return transceiverDelayCompensation; }
            set { transceiverDelayCompensation = value; }
        }

        bool maxDLCRequired = false;
        /// <summary>
        /// Requires Master to slave frames always to have DLC = <see cref="MaxDLC"/> for CAN FD (CAN FD devices only)(<see langword="true"/> = Devices does not accept a master DAQ list containing shorter entries).
        /// </summary>
        [Category("Data")]
        [DefaultValue(false)]
        [XmlAttribute]
        [Description("Requires Master to slave frames always to have DLC = MAX_DLC for CAN FD.")]
        public bool MaxDLCRequired
        {
            get { return maxDLCRequired; }
            set { maxDLCRequired = value; }
        }

        /// <summary>
        /// <see cref="A2LNODE.parseNode(A2LParser, ref List{string}, int)"/>
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // Tokens may come in any order. Unknown tokens are skipped one at a time, and each
            // value keyword consumes the token after it. A repeated keyword overwrites the earlier
            // value.
            while (idx < parameterList.Count)
            {
                switch (parameterList[idx++])
                {
                    case A2LC_MAX_DLC:
                        // The value is cut to 16 bits and then raised to at least 8. For example,
                        // 4 becomes 8, 64 stays 64, and 65544 becomes 8 after the cut.
                        MaxDLC = (ushort)Math.Max(8u, (uint)(ushort)parameterList[idx++].parse2IntVal());
                        break;
                    case A2LC_CAN_FD_DATA_TRANSFER_BAUDRATE:
                        DataTransferBaudrate = (uint)parameterList[idx++].parse2IntVal();
                        break;
                    case A2LC_SAMPLE_POINT:
                        // Values above 255 are clamped to 255 before the byte cast, so 300 becomes
                        // 255 instead of wrapping to 44.
                        SamplePoint = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
                        break;
                    case A2LC_SECONDARY_SAMPLE_POINT:
                        SecondarySamplePoint = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
                        break;
                    case A2LC_BTL_CYCLES:
                        BTLCycles = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
                        break;
                    case A2LC_SJW:
                        SJW = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
                        break;
                    case A2LC_SYNC_EDGE:
                        // The enum keywords read the next token as the enum value.
                        SyncEdge = parameterList[idx++].parseEnum<XCP_SYNCEDGE>(parser, this, false);
                        break;
                    case A2LC_TRANSCEIVER_DELAY_COMPENSATION:
                        TransceiverDelayCompensation = parameterList[idx++].parseEnum<XCP_TRANSCEIVER_DELAY_COMPENSATION>(parser, this, false);
                        break;
                    // This is a flag keyword, so no value token is consumed.
                    case A2LC_MAX_DLC_REQUIRED:
                        MaxDLCRequired = true;
                        break;
                }
            }
            // Always reports success; unrecognised tokens never fail the parse.
            return true;
        }
    }
}
