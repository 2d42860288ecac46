/*
 * Holds the XCP-on-CAN transport settings of an A2L description and converts them to and from A2L
 * text. parseParameterList reads a token list. Its first entry is the protocol version, and the
 * entries after it are keywords, some of which are followed by one value. writeNode emits the
 * version first, then only the keywords whose value differs from its not-set marker, and then
 * hands over to the base class. Every CAN identifier uses 0xffffffff as its not-set marker, and
 * RequestIDsByBroadcast, writeNode and the parser's missing-ID check all test against it. ToString
 * summarises the identifiers and bit rate, and adds the data bit rate when a CAN FD child node
 * exists.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Comm.CAN;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
namespace bravelia.ASAP2.XCP
{
    /// <summary>A2L XCP_CAN interface class.</summary>
    [TypeConverterAttribute(typeof(PropertySorter))]
    public sealed class A2LXCP_ON_CAN : A2LXCP_MEDIA
    {
        /// <summary>
        /// Identifier fields start at 0xffffffff, which every check in this class treats as not
        /// set; writeNode leaves out any identifier that still holds it.
        /// </summary>
        uint _CANIDResp = 0xffffffff;
        uint _CANIDCmd = 0xffffffff;
        bool _CANIDMasterIncremental = false;
        uint _CANIDBroadcast = 0xffffffff;
        uint _CANIDGetDAQClockMulticast = 0xffffffff;
        /// <summary>
        /// Byte settings use 0 as not set: writeNode writes SamplePoint, BTLCycles and SJW only
        /// when they are above zero.
        /// </summary>
        byte _SamplePoint = 0; // [%]
        byte _bTLCycles = 0;
        byte _SJW = 0; // [time quantum]
        bool _MaxDLCRequired = false;
        XCP_SYNCEDGE _SyncEdge = XCP_SYNCEDGE.NotSet;
        /// <summary>
        /// Backs MeasurementSplitAllowed; writeNode and parseParameterList use it only for the
        /// MEASUREMENT_SPLIT_ALLOWED keyword.
        /// </summary>
        bool _bStimAllowed = false;

        /// <summary>CAN id RESP [0xffffffff = NOT SET].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        [TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0xFFFFFFFF")]
        public uint CANIDResp { get { return _CANIDResp; } set { _CANIDResp = value; } }
        /// <summary>CAN id CMD [0xffffffff = NOT SET].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        [TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0xFFFFFFFF")]
        public uint CANIDCmd { get { return _CANIDCmd; } set { _CANIDCmd = value; } }
        /// <summary>All CAN id's of all slaves on the bus are incremental like id_slave_n = id_master + 1.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        public bool CANIDMasterIncremental { get { return _CANIDMasterIncremental; } set { _CANIDMasterIncremental = value; } }
        /// <summary>CAN id Broadcast.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        [TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0xFFFFFFFF")]
        public uint CANIDBroadcast { get { return _CANIDBroadcast; } set { _CANIDBroadcast = value; } }
        /// <summary>CAN id ID_MASTER_GET_DAQ_CLOCK_MULTICAST [0xffffffff = NOT SET].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        [TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0xFFFFFFFF")]
        public uint CANIDGetDAQClockMulticast { get { return _CANIDGetDAQClockMulticast; } set { _CANIDGetDAQClockMulticast = value; } }
        /// <summary>CAN bitrate [Hz].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        public uint Baudrate { get; set; }
        /// <summary>Sample point receiver [% complete bit time].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        [DefaultValue(typeof(byte), "0"), Description("Sample point receiver [% complete bit time].")]
        public byte SamplePoint { get { return _SamplePoint; } set { _SamplePoint = value; } }
        /// <summary>Sampling of the DAQ list [SAMPLE_1_S = single sampling or SAMPLE 3 S = multiple sampling].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData)]
        [DefaultValue(XCP_DAQ_LIST_CAN_SAMPLE_RATE.NotSet)]
        public XCP_DAQ_LIST_CAN_SAMPLE_RATE SampleRate { get; set; }
        /// <summary>BTL_CYCLES [slots per bit time].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("BTL_CYCLES [slots per bit time].")]
        [DefaultValue(typeof(byte), "0")]
        public byte BTLCycles { get { return _bTLCycles; } set { _bTLCycles = value; } }
        /// <summary>SJW.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("length synchr. segment [BTL_CYCLES].")]
        [DefaultValue(typeof(byte), "0")]
        public byte SJW { get { return _SJW; } set { _SJW = value; } }
        /// <summary>OPTIONAL Master to slave frames always to have DLC = MAX_DLC_for CAN - FD(only VALID if both MAX_DLC_REQUIRED AND ON_CAN_FD set).</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), Description("Master to slave frames always to have DLC = MAX_DLC_for CAN - FD.")]
        [DefaultValue(false)]
        public bool MaxDLCRequired { get { return _MaxDLCRequired; } set { _MaxDLCRequired = value; } }
        /// <summary>OPTIONAL rx edge of CAN receiver for synchronisation [DOMINANT_EDGE | RECESSIVE_EDGE | BOTH_EDGES].</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), DefaultValue(XCP_SYNCEDGE.NotSet)]
        public XCP_SYNCEDGE SyncEdge { get { return _SyncEdge; } set { _SyncEdge = value; } }
        /// <summary>If the optional keyword is present this indicates that 32 bit CAN identifiers may be segmented across multiple DAQ lists if enough ODT entries are left in a DAQ list.</summary>
        [Browsable(true), XmlAttribute]
        [Category(Constants.CATData), DefaultValue(false)]
        public bool MeasurementSplitAllowed { get { return _bStimAllowed; } set { _bStimAllowed = value; } }
        /// <summary>True if all slaves for broad cast.</summary>
        [Browsable(false)]
        public bool RequestIDsByBroadcast => (_CANIDCmd == 0xffffffff || _CANIDResp == 0xffffffff) && _CANIDBroadcast != 0xffffffff;
        /// <summary>Writes the configuration to stream.</summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            // The version goes first and without a keyword, because parseParameterList reads the
            // entry at startIndex as the version before it looks for keywords.
            string node_name = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, node_name, null, toHex(Version));
            // Flag settings are written as a bare keyword with no value. The parser sets them true
            // when it sees them, so false is expressed only by leaving the keyword out.
            if (CANIDMasterIncremental)
                writeValue(wr, node_name, null, A2LC_CAN_ID_MASTER_INCREMENTAL);
            if (CANIDBroadcast != 0xffffffff)
                writeValue(wr, node_name, A2LC_CAN_ID_BROADCAST, toHex(CANIDBroadcast));
            if (_CANIDGetDAQClockMulticast != 0xffffffff)
                writeValue(wr, node_name, A2LC_CAN_ID_GET_DAQ_CLOCK_MULTICAST, toHex(_CANIDGetDAQClockMulticast));
            if (_CANIDCmd != 0xffffffff)
                writeValue(wr, node_name, A2LC_CAN_ID_MASTER, toHex(_CANIDCmd));
            if (_CANIDResp != 0xffffffff)
                writeValue(wr, node_name, A2LC_CAN_ID_SLAVE, toHex(_CANIDResp));
            if (Baudrate > 0)
                writeValue(wr, node_name, A2LC_BAUDRATE, Baudrate.ToString());
            if (_SamplePoint > 0)
                writeValue(wr, node_name, A2LC_SAMPLE_POINT, SamplePoint.ToString());
            if (SampleRate != XCP_DAQ_LIST_CAN_SAMPLE_RATE.NotSet)
                writeValue(wr, node_name, A2LC_SAMPLE_RATE, SampleRate.ToString());
            if (_bTLCycles > 0)
                writeValue(wr, node_name, A2LC_BTL_CYCLES, _bTLCycles.ToString());
            // SJW and MaxBusLoad are written in hex, while Baudrate, SamplePoint and BTLCycles are
            // written in decimal.
            if (_SJW > 0)
                writeValue(wr, node_name, A2LC_SJW, toHex(_SJW));
            if (_MaxDLCRequired)
                writeValue(wr, node_name, null, A2LC_MAX_DLC_REQUIRED);
            if (_SyncEdge != XCP_SYNCEDGE.NotSet)
                writeValue(wr, node_name, A2LC_SYNC_EDGE, _SyncEdge.ToString());
            if (_bStimAllowed)
                writeValue(wr, node_name, null, A2LC_MEASUREMENT_SPLIT_ALLOWED);
            if (MaxBusLoad > 0)
                writeValue(wr, node_name, A2LC_MAX_BUS_LOAD, toHex(MaxBusLoad));
            // The transport layer instance goes through write rather than writeValue, the same
            // path the Ethernet node uses for its string settings.
            if (!string.IsNullOrEmpty(TransportLayerInstance))
                write(wr, node_name, true, A2LC_TRANSPORT_LAYER_INSTANCE, TransportLayerInstance);
            foreach (var optCmd in OptionalTLCmds)
                writeValue(wr, node_name, A2LC_OPTIONAL_TL_SUBCMD, optCmd);
            // The base class output comes after all CAN keywords, so these keywords appear ahead
            // of whatever the base writes inside the node.
            base.writeNode(wr, major, minor, filteredNodes);
        }
        /// <summary> Initializes a new instance of the <see cref="A2LXCP_ON_CAN"/> class.</summary>
        public A2LXCP_ON_CAN()
        {
            _CANIDResp = _CANIDCmd = _CANIDBroadcast = _CANIDGetDAQClockMulticast = 0xffffffff;
            // Only this public constructor sets Type; the startLine constructor below only resets
            // the identifiers.
            Type = A2LType.XCP_ON_CAN;
        }
        /// <summary> Initializes a new instance of the <see cref="A2LXCP_ON_CAN"/> class.</summary>
        internal A2LXCP_ON_CAN(int startLine) : base(startLine)
            => _CANIDResp = _CANIDCmd = _CANIDBroadcast = _CANIDGetDAQClockMulticast = 0xffffffff;
        /// <summary> Initializes a new instance of the <see cref="A2LXCP_ON_CAN"/> class.</summary>
        public A2LXCP_ON_CAN(A2LXCP_ON_CAN src) : base(src)
        {
            // Sentinels are set first and then overwritten by the source values through the
            // properties, so a source with unset identifiers gives a copy with unset identifiers.
            _CANIDResp = _CANIDCmd = _CANIDBroadcast = _CANIDGetDAQClockMulticast = 0xffffffff;
            Version = src.Version;
            CANIDCmd = src.CANIDCmd;
            CANIDResp = src.CANIDResp;
            CANIDBroadcast = src.CANIDBroadcast;
            CANIDMasterIncremental = src.CANIDMasterIncremental;
            CANIDGetDAQClockMulticast = src.CANIDGetDAQClockMulticast;
            Baudrate = src.Baudrate;
            SamplePoint = src.SamplePoint;
            SampleRate = src.SampleRate;
            BTLCycles = src.BTLCycles;
            SJW = src.SJW;
            MaxDLCRequired = src.MaxDLCRequired;
            SyncEdge = src.SyncEdge;
            MeasurementSplitAllowed = src.MeasurementSplitAllowed;
            TransportLayerInstance = src.TransportLayerInstance;
            MaxBusLoad = src.MaxBusLoad;
            Childs = src.Childs;
        }
        /// <summary>Reads the configuration from stream.</summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // The entry at startIndex is always taken as the version, and the keyword loop starts
            // right after it.
            Version = (ushort)parameterList[index++].parse2IntVal();
            while (index < parameterList.Count)
            {
                // Each pass consumes one keyword. Keywords that carry a value consume one more
                // entry, and flag keywords consume none. A keyword not listed below matches no
                // case and consumes nothing further, so any value it had is read as the next
                // keyword.
                string keyword = parameterList[index++];
                switch (keyword)
                {
                    case A2LNODE.A2LC_OPTIONAL_TL_SUBCMD:
                        OptionalTLCmds.Add(parameterList[index++]);
                        break;
                    case A2LNODE.A2LC_CAN_ID_MASTER:
                        CANIDCmd = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_CAN_ID_SLAVE:
                        CANIDResp = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_CAN_ID_BROADCAST:
                        CANIDBroadcast = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_CAN_ID_MASTER_INCREMENTAL:
                        CANIDMasterIncremental = true;
                        break;
                    case A2LNODE.A2LC_CAN_ID_GET_DAQ_CLOCK_MULTICAST:
                        CANIDGetDAQClockMulticast = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_BAUDRATE:
                        Baudrate = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_SAMPLE_POINT:
                        // Byte settings are clamped to 255 before the cast, so a sample point of
                        // 300 is stored as 255 instead of wrapping to 44.
                        SamplePoint = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue);
                        break;
                    case A2LNODE.A2LC_SAMPLE_RATE:
                        SampleRate = parameterList[index++].parseEnum<XCP_DAQ_LIST_CAN_SAMPLE_RATE>(parser, this, false);
                        break;
                    case A2LNODE.A2LC_BTL_CYCLES:
                        BTLCycles = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue);
                        break;
                    case A2LNODE.A2LC_SJW:
                        SJW = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue);
                        break;
                    case A2LNODE.A2LC_MAX_DLC_REQUIRED:
                        MaxDLCRequired = true;
                        break;
                    case A2LNODE.A2LC_SYNC_EDGE:
                        SyncEdge = parameterList[index++].parseEnum<XCP_SYNCEDGE>(parser, this, false);
                        break;
                    case A2LNODE.A2LC_MEASUREMENT_SPLIT_ALLOWED:
                        MeasurementSplitAllowed = true;
                        break;
                    case A2LNODE.A2LC_MAX_BUS_LOAD:
                        MaxBusLoad = (uint)parameterList[index++].parse2IntVal();
                        break;
                    case A2LNODE.A2LC_TRANSPORT_LAYER_INSTANCE:
                        TransportLayerInstance = parameterList[index++];
                        break;
                }
            }
            // Reports identical command and response identifiers when no broadcast identifier is
            // set. uint.MaxValue equals the 0xffffffff marker, so this also fires when neither
            // CAN_ID_MASTER nor CAN_ID_SLAVE appears, because both stay at 0xffffffff. The message
            // is informational only, and parsing still returns true.
            if (CANIDCmd == CANIDResp && CANIDBroadcast == uint.MaxValue)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Info, Properties.Resources.strMissingCmdRspID));
            return true;
        }
        /// <summary>Returns a string that represents the current object.</summary>
        public override string ToString()
        {
            // A CAN FD child switches the output to the FD form with the data-phase rate appended.
            // For example, Baudrate 500000 with a data transfer rate of 2000000 gives
            // "500000/2000000 Bit/s".
            var fd = getNode<A2LXCP_CAN_FD>(false);
            // Broadcast wording is used when the command or response identifier is unset but a
            // broadcast identifier exists; otherwise the command/response pair is shown.
            string sIDs = RequestIDsByBroadcast ? "Request by broadcast" : "IDs[" + CANProvider.toCANIDPairString(CANIDCmd, CANIDResp) + "]";
            string sTs = getTsStr();
            return fd == null ? $"XCPonCAN{sTs}, {sIDs}, {Baudrate} Bit/s" : $"XCPonCANFD{sTs}, {sIDs}, {Baudrate}/{fd.DataTransferBaudrate} Bit/s";
        }
    }
}
