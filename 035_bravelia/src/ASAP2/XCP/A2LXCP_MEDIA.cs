/*
 * Models the XCP transport-layer nodes of an ASAP2 description: the serial SxI medium, the UDP and
 * TCP variants of A2LXCP_ON_ETHERNET, the endpoint nodes, and small value types shared by XCP
 * nodes. A2LXCP_MEDIA holds the settings common to every medium. Its getSettings merges the
 * protocol-layer, PAG, DAQ and PGM nodes of the enclosing IF_DATA with the ones placed under the
 * medium, using the reflection-based merge constructor of A2LXCP_NODE. A2LXCP_ON_SxI reads its
 * parameter list with version and baudrate first by position, then keyword-tagged items in any
 * order. writeNode emits them in a fixed order that parseParameterList can read back.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Serialization;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// XCP medium for serial interfaces. Each optional setting starts as NotSet or null, and
    /// writeNode skips it while it keeps that value.
    /// </summary>
    public sealed class A2LXCP_ON_SxI : A2LXCP_MEDIA
    {
        #region Fields

        uint _Baudrate;
        AsyncFullDuplexMode _DuplexMode;
        SyncModeSize _SyncFullDuplexMode = SyncModeSize.NotSet;
        SyncModeSize _SyncMasterSlaveMode = SyncModeSize.NotSet;
        XCP_HEADER_LEN _HeaderLen = XCP_HEADER_LEN.NotSet;
        ChecksumSxI _Checksum = ChecksumSxI.NotSet;

        #endregion


        #region Constructors

        public A2LXCP_ON_SxI()
        {
            Type = A2LType.XCP_ON_SxI;
        }

        /// <summary>
        /// Writes version as hex and baudrate as decimal without keywords, then only the optional
        /// items that are set, then calls the base writeNode.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            // Version and baudrate must stay the first two values, because parseParameterList
            // reads them by position before scanning for keywords.
            writeValue(wr, prefix, null, toHex(Version));
            writeValue(wr, prefix, null, toDec(Baudrate));
            if (DuplexMode is object)
            {
                // Writes three tokens: the keyword, the parity name prefixed with A2LC_PARITY_,
                // and the stop bits. parseParameterList consumes the two tokens after the keyword
                // and strips that prefix again.
                writeValue(wr, prefix, null, $"{A2LC_ASYNCH_FULL_DUPLEX_MODE} " +
                    $"{A2LC_PARITY_}{DuplexMode.Parity} {DuplexMode.StopBits}");
            }
            if (SyncFullDuplexMode != SyncModeSize.NotSet)
            {
                // The synch modes and the header length are written as one token of prefix plus
                // enum name, which parsing splits again with StartsWith and Substring.
                writeValue(wr, prefix, null, A2LC_SYNCH_FULL_DUPLEX_MODE_ + SyncFullDuplexMode);
            }
            if (SyncMasterSlaveMode != SyncModeSize.NotSet)
            {
                writeValue(wr, prefix, null, A2LC_SYNCH_MASTER_SLAVE_MODE_ + SyncMasterSlaveMode);
            }
            if (HeaderLen != XCP_HEADER_LEN.NotSet)
            {
                writeValue(wr, prefix, null, A2LC_HEADER_LEN_ + HeaderLen);
            }
            if (Checksum != ChecksumSxI.NotSet)
            {
                // The checksum is written bare, with no keyword; parsing recovers it because every
                // token that matches no keyword is taken as the checksum.
                writeValue(wr, prefix, null, Checksum.ToString());
            }
            // A bus load of zero counts as unset and is not written.
            if (MaxBusLoad > 0)
            {
                writeValue(wr, prefix, A2LC_MAX_BUS_LOAD, MaxBusLoad.ToString());
            }
            if (!string.IsNullOrEmpty(TransportLayerInstance))
            {
                write(wr, prefix, true, A2LC_TRANSPORT_LAYER_INSTANCE, TransportLayerInstance);
            }
            // Each optional subcommand is written as its own keyword/value pair, so parsing adds
            // them back one by one.
            foreach (var item in OptionalTLCmds)
            {
                writeValue(wr, prefix, A2LC_OPTIONAL_TL_SUBCMD, item);
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_ON_SxI(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// The base copy constructor copies the shared media settings, Parent and the child list;
        /// this one adds the version and the serial fields.
        /// </summary>
        public A2LXCP_ON_SxI(A2LXCP_ON_SxI src) : base(src)
        {
            Version = src.Version;
            Baudrate = src.Baudrate;
            if (src.DuplexMode is object)
            {
                // Copies the duplex mode into a new object so edits to the copy do not change the
                // source; a null source mode stays null.
                DuplexMode = new AsyncFullDuplexMode(src.DuplexMode);
            }
            SyncFullDuplexMode = src.SyncFullDuplexMode;
            SyncMasterSlaveMode = src.SyncMasterSlaveMode;
            HeaderLen = src.HeaderLen;
            Checksum = src.Checksum;
        }

        #endregion


        #region Properties

        [Category("Data")]
        [XmlAttribute]
        public uint Baudrate
        {
            get => _Baudrate;
            set => _Baudrate = value;
        }

        [Category("Data")]
        [DefaultValue(null)]
        public AsyncFullDuplexMode DuplexMode
        {
            get => _DuplexMode;
            set => _DuplexMode = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(SyncModeSize.NotSet)]
        public SyncModeSize SyncFullDuplexMode
        {
            get => _SyncFullDuplexMode;
            set => _SyncFullDuplexMode = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(SyncModeSize.NotSet)]
        public SyncModeSize SyncMasterSlaveMode
        {
            get => _SyncMasterSlaveMode;
            set => _SyncMasterSlaveMode = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(XCP_HEADER_LEN.NotSet)]
        public XCP_HEADER_LEN HeaderLen
        {
            get => _HeaderLen;
            set => _HeaderLen = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(ChecksumSxI.NotSet)]
        public ChecksumSxI Checksum
        {
            get => _Checksum;
            set => _Checksum = value;
        }

        #endregion


        #region Protected Methods

        /// <summary>
        /// After the two positional values, each token is checked against the keywords. Keywords
        /// with values advance i past the tokens that must follow them, while prefixed tokens carry
        /// their value in themselves. Example: a list of version, baudrate, A2LC_MAX_BUS_LOAD, "50"
        /// sets MaxBusLoad to 50 and ends with i equal to Count.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Version = (ushort)parameterList[i++].parse2IntVal();
            Baudrate = (uint)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count)
            {
                string curItem = parameterList[i++];
                if (curItem == A2LC_ASYNCH_FULL_DUPLEX_MODE)
                {
                    DuplexMode = new AsyncFullDuplexMode()
                    {
                        Parity = parameterList[i++].Substring(A2LC_PARITY_.Length).parseEnum<ParityType>(parser, this),
                        StopBits = parameterList[i++].parseEnum<StopBitsType>(parser, this)
                    };
                }
                else if (curItem == A2LC_OPTIONAL_TL_SUBCMD)
                {
                    // OptionalTLCmds is a HashSet, so a subcommand listed twice is kept once.
                    OptionalTLCmds.Add(parameterList[i++]);
                }
                else if (curItem == A2LC_MAX_BUS_LOAD)
                {
                    MaxBusLoad = (uint)parameterList[i++].parse2IntVal();
                }
                else if (curItem == A2LC_TRANSPORT_LAYER_INSTANCE)
                {
                    TransportLayerInstance = parameterList[i++];
                }
                else if (curItem.StartsWith(A2LC_SYNCH_FULL_DUPLEX_MODE_))
                {
                    SyncFullDuplexMode = curItem.Substring(A2LC_SYNCH_FULL_DUPLEX_MODE_.Length).parseEnum<SyncModeSize>(parser, this);
                }
                else if (curItem.StartsWith(A2LC_SYNCH_MASTER_SLAVE_MODE_))
                {
                    SyncMasterSlaveMode = curItem.Substring(A2LC_SYNCH_MASTER_SLAVE_MODE_.Length).parseEnum<SyncModeSize>(parser, this);
                }
                else if (curItem.StartsWith(A2LC_HEADER_LEN_))
                {
                    HeaderLen = curItem.Substring(A2LC_HEADER_LEN_.Length).parseEnum<XCP_HEADER_LEN>(parser, this);
                }
                else
                {
                    // checksum:
                    Checksum = curItem.parseEnum<ChecksumSxI>(parser, null);
                }
            }
            // Always reports success; parse problems are handed to parseEnum together with the
            // parser.
            return true;
        }

        #endregion


        #region Public Methods

        /// <summary>
        /// Builds a one-line summary. Example: Baudrate 500, no transport layer instance, a
        /// checksum value not above zero and no framing child gives "XCPonSxI, 500 kBit/s". A
        /// framing child appends its SYNC and ESC bytes as two hex digits each.
        /// </summary>
        public override string ToString()
        {
            // Only checksum values whose numeric value is above zero are shown.
            string sChecksum = (int)Checksum > 0 ? string.Format(", {0}", Checksum) : string.Empty;
            A2LXCP_FRAMING framing = this.getNode<A2LXCP_FRAMING>(false);
            string sFraming =
                framing is object
                ? string.Format(", Framing(SYNC={0:X2}, ESC={1:X2})", framing.SYNC, framing.ESC)
                : string.Empty;
            return $"XCPonSxI{getTsStr()}, {Baudrate} kBit/s{sChecksum}{sFraming}";
        }

        #endregion


        #region AsyncFullDuplexMode

        /// <summary>
        /// Parity and stop-bit pair for the asynchronous full-duplex mode; the converter lets
        /// property grids expand it in place.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class AsyncFullDuplexMode
        {
            #region Fields

            ParityType _Parity;
            /// <summary>
            /// Starts at one stop bit so a new instance matches the DefaultValue declared on
            /// StopBits.
            /// </summary>
            StopBitsType _StopBits = StopBitsType.ONE_STOP_BIT;

            #endregion


            #region Constructors

            public AsyncFullDuplexMode()
            {
            }

            public AsyncFullDuplexMode(AsyncFullDuplexMode src)
            {
                Parity = src.Parity;
                StopBits = src.StopBits;
            }

            #endregion


            #region Properties

            [XmlAttribute]
            [Category("Data")]
            [DefaultValue(ParityType.NONE)]
            public ParityType Parity
            {
                get => _Parity;
                set => _Parity = value;
            }


            [Category("Data")]
            [XmlAttribute]
            [DefaultValue(StopBitsType.ONE_STOP_BIT)]
            public StopBitsType StopBits
            {
                get => _StopBits;
                set => _StopBits = value;
            }

            #endregion
        }

        #endregion
    }


    /// <summary>
    /// Block-mode settings filled by getCommModes: CommMode collects every mode found with bitwise
    /// OR, and the byte fields hold the values that follow MASTER or INTERLEAVED.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public struct XCPCommModes
    {
        #region Properties

        XCP_BLOCK_MODE _CommMode;
        byte _MaxBS;
        byte _MinST;
        byte _QueueSize;

        [XmlAttribute]
        [DefaultValue(XCP_BLOCK_MODE.STANDARD)]
        public XCP_BLOCK_MODE CommMode
        {
            get => _CommMode;
            set => _CommMode = value;
        }

        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute]
        public byte MaxBS
        {
            get => _MaxBS;
            set => _MaxBS = value;
        }

        [XmlAttribute]
        [DefaultValue(typeof(byte), "0")]
        public byte MinST
        {
            get => _MinST;
            set => _MinST = value;
        }

        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute]
        public byte QueueSize
        {
            get => _QueueSize;
            set => _QueueSize = value;
        }
        #endregion
    }
    
    /// <summary>
    /// String set of optional transport-layer subcommands whose ToString lists them one per line.
    /// </summary>
    public sealed class OptionalCommandSet : HashSet<string>
    {
        #region Constructors

        public OptionalCommandSet()
        {
        }

        internal OptionalCommandSet(IEnumerable<string> src) : base(src)
        {
        }

        #endregion

        #region Public Methods
        public override string ToString()
        {
            StringBuilder cmds = new StringBuilder();
            foreach (string cmd in this)
            {
                // Appends each command with a trailing newline, then removes the last one.
                // Example: {"A", "B"} gives "A\nB" and an empty set gives "". The order follows
                // the set's enumeration.
                _ = cmds.Append(cmd + "\n");
            }
            if (cmds.Length > 0)
            {
                _ = cmds.Remove(cmds.Length - 1, 1);
            }

            return cmds.ToString();
        }
        #endregion
    }


    /// <summary>
    /// Common base of the XCP nodes, with helpers for block-mode parsing, cycle-time text and
    /// merging global with local settings.
    /// </summary>
    public class A2LXCP_NODE : A2LNODE
    {
        #region Fields

        protected const string XCPPLusDesc = "Requires IF_DATA defined as XCPplus";

        #endregion


        #region Constructors

        protected internal A2LXCP_NODE()
        {
        }

        protected internal A2LXCP_NODE(A2LXCP_NODE node, A2LNODE parent) : base(node, parent)
        {
        }


        internal A2LXCP_NODE(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Builds a node from the global settings and the local ones of a transport layer: each
        /// property the local node sets (other than a new node's value) wins, the others come
        /// from the global node.
        /// </summary>
        protected internal A2LXCP_NODE(A2LXCP_NODE global, A2LXCP_NODE local) : base(local, global.Parent)
        {
            // Holds the values of a new instance, the baseline for telling set from unset;
            // CreateInstance(Type) needs a public parameterless constructor on the runtime type.
            var fresh = System.Activator.CreateInstance(GetType());
            foreach (var p in GetType().GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance))
            {
                // Skips read-only, write-only and indexed properties, and those declared outside
                // the A2LXCP_NODE hierarchy, so properties of A2LNODE keep what base(local,
                // global.Parent) gave them.
                if (!p.CanRead || !p.CanWrite || p.GetIndexParameters().Length > 0 || !typeof(A2LXCP_NODE).IsAssignableFrom(p.DeclaringType))
                    continue;
                object localValue = p.GetValue(local);
                // Values are compared with object.Equals. Example: if a fresh node holds 0 and
                // local holds 0, the global value is used; if local holds 5, 5 is kept. A local
                // value that equals the fresh default therefore cannot override the global one.
                p.SetValue(this, Equals(localValue, p.GetValue(fresh)) ? p.GetValue(global) : localValue);
            }
        }

        #endregion


        #region Protected Methods

        /// <summary>
        /// The base node consumes no parameters and accepts any list.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            return true;
        }

        /// <summary>
        /// Consumes the token at i. If it is "BLOCK", reads mode tokens until STANDARD or the end
        /// of the list. Example: BLOCK MASTER 8 2 INTERLEAVED 4 STANDARD gives CommMode
        /// MASTER|INTERLEAVED, MaxBS 8, MinST 2 and QueueSize 4, with i left on STANDARD.
        /// </summary>
        protected static XCPCommModes getCommModes
            (A2LXCP_NODE node, A2LParser parser, ref List<string> parameterList, ref int i)
        {
            XCPCommModes res = new XCPCommModes();

            if (parameterList[i++] == "BLOCK")
            {
                while (i < parameterList.Count)
                {
                    XCP_BLOCK_MODE commMode = parameterList[i++].parseEnum<XCP_BLOCK_MODE>(parser, null);
                    if (commMode == XCP_BLOCK_MODE.STANDARD)
                    {
                        // Steps back so STANDARD stays for the caller to read as its next token.
                        i--;
                        break;
                    }
                    res.CommMode |= commMode;
                    switch (commMode)
                    {
                        case XCP_BLOCK_MODE.MASTER:
                            // Values are cast to byte, so only the low eight bits of the parsed
                            // number are kept.
                            res.MaxBS = (byte)parameterList[i++].parse2IntVal();
                            res.MinST = (byte)parameterList[i++].parse2IntVal();
                            break;
                        case XCP_BLOCK_MODE.INTERLEAVED:
                            res.QueueSize = (byte)parameterList[i++].parse2IntVal();
                            break;
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Zero means the event is non-cyclic. Otherwise the first character of the resolution name
        /// is dropped, and RESOLUTION_MATCH must give a number in group 1 and a unit in group 2.
        /// The number times timeCycle is followed by the lowercased unit; for example, number 10
        /// and unit "US" with timeCycle 5 give "50us".
        /// </summary>
        public static string getCycleTime(XCP_TIMESTAMP_RESOLUTION res, byte timeCycle)
        {
            if (timeCycle == 0)
            {
                return Properties.Resources.strNonCyclic;
            }

            Match unit = Regex.Match(res.ToString().Substring(1), RESOLUTION_MATCH);
            return $"{int.Parse(unit.Groups[1].Value) * timeCycle}{unit.Groups[2].Value.ToLower()}";
        }
        #endregion
    }


    #region DAQAndEvt

    /// <summary>
    /// Immutable pairing of a DAQ list with an event.
    /// </summary>
    public struct DAQAndEvt
    {
        public readonly A2LXCP_DAQ_LIST DAQList;
        public readonly A2LXCP_EVENT Evt;

        public DAQAndEvt(A2LXCP_DAQ_LIST daqList, A2LXCP_EVENT evt)
        {
            DAQList = daqList;
            Evt = evt;
        }
    }

    #endregion


    /// <summary>
    /// Base of all XCP media, holding the version, transport layer instance, bus load and optional
    /// subcommands, and resolving the effective protocol settings for the medium.
    /// </summary>
    public abstract class A2LXCP_MEDIA : A2LXCP_NODE
    {
        #region Fields

        ushort _Version;
        string _TransportLayerInstance;
        uint _MaxBusLoad;
        OptionalCommandSet _OptionalTLCmds;

        #endregion


        #region Properties

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public ushort Version
        {
            get => _Version;
            set => _Version = value;
        }

        [Category("Data.XCPpLus")]
        [XmlAttribute]
        public string TransportLayerInstance
        {
            get => _TransportLayerInstance;
            set => _TransportLayerInstance = value;
        }

        [DefaultValue(typeof(uint), "0")]
        [Description("Maximum available bus load in percent (only valid for XCP > v1.1).")]
        [XmlAttribute]
        [Category("Data.XCPpLus")]
        public uint MaxBusLoad
        {
            get => _MaxBusLoad;
            set => _MaxBusLoad = value;
        }

        [Category("Data.XCPpLus")]
        public OptionalCommandSet OptionalTLCmds
        {
            get => _OptionalTLCmds;
            set => _OptionalTLCmds = value;
        }
        #endregion


        #region Constructors

        protected A2LXCP_MEDIA() : base()
        {
            _OptionalTLCmds = new OptionalCommandSet();
        }

        /// <summary>
        /// Copies Parent and builds a new child list holding the same child node objects, so the
        /// children themselves are shared with the source, not cloned.
        /// </summary>
        protected A2LXCP_MEDIA(A2LXCP_MEDIA src) : base(int.MaxValue)
        {
            // A source without a command set gives an empty set instead of null.
            _OptionalTLCmds = new OptionalCommandSet(src.OptionalTLCmds ?? Enumerable.Empty<string>());
            TransportLayerInstance = src.TransportLayerInstance;
            MaxBusLoad = src.MaxBusLoad;
            Parent = src.Parent;
            if (src.Childs is object)
            {
                Childs = new List<A2LNODE>(src.Childs);
            }
        }


        protected A2LXCP_MEDIA(int startLine) : base(startLine)
        {
            _OptionalTLCmds = new OptionalCommandSet();
        }

        /// <summary>
        /// Needs an enclosing IF_DATA whose Parent is an A2LMODULE, otherwise the cast throws. For
        /// each of the four settings, a node directly under the IF_DATA is preferred and a node
        /// under this medium is the fallback. When both exist, the two are merged, with the IF_DATA
        /// node passed first and the local node second.
        /// </summary>
        public void getSettings
            (out A2LXCP_PROTOCOL_LAYER protocolLayer,
            out A2LXCP_CHECKSUM checksum, out A2LXCP_PAG pag,
            out A2LXCP_DAQ daq, out A2LXCP_PGM pgm)
        {
            var ifdata = this.getParent<A2LIF_DATA>();
            A2LXCP_PROTOCOL_LAYER localPL = this.getNode<A2LXCP_PROTOCOL_LAYER>(false);
            A2LXCP_PAG localPag = this.getNode<A2LXCP_PAG>(false);
            A2LXCP_DAQ localDAQ = this.getNode<A2LXCP_DAQ>(false);
            A2LXCP_PGM localPGM = this.getNode<A2LXCP_PGM>(false);
            protocolLayer = ifdata.getNode<A2LXCP_PROTOCOL_LAYER>(false) ?? localPL;
            pag = ifdata.getNode<A2LXCP_PAG>(false) ?? localPag;
            daq = ifdata.getNode<A2LXCP_DAQ>(false) ?? localDAQ;
            pgm = ifdata.getNode<A2LXCP_PGM>(false) ?? localPGM;
            // If the IF_DATA has no protocol layer, protocolLayer is localPL itself, so there is
            // nothing to merge and the else branch copies it instead.
            if (localPL is object && protocolLayer != localPL)
            {
                protocolLayer = new A2LXCP_PROTOCOL_LAYER(protocolLayer, localPL) { Parent = ifdata };
            }
            else if (protocolLayer is object)
            {
                // The protocol layer always comes back as a new object parented to the IF_DATA, so
                // callers can change it without touching the tree. PAG, DAQ and PGM are returned
                // as the tree's own nodes unless they were merged.
                protocolLayer = new A2LXCP_PROTOCOL_LAYER(protocolLayer) { Parent = ifdata };
            }
            if (localPag is object && pag != localPag)
            {
                pag = new A2LXCP_PAG(pag, localPag);
            }
            if (localDAQ is object && daq != localDAQ)
            {
                daq = new A2LXCP_DAQ(daq, localDAQ);
            }
            if (localPGM is object && pgm != localPGM)
            {
                pgm = new A2LXCP_PGM(pgm, localPGM);
            }
            // optional checksum compatibility:
            checksum = null;
            // The checksum is looked up first in the segments of the module's RefModPar, where the
            // first segment that has one wins, then under the IF_DATA's own segment; if neither
            // has one it stays null.
            List<A2LXCP_SEGMENT> segments =
                ((A2LMODULE)ifdata.Parent).RefModPar?.getNodeList<A2LXCP_SEGMENT>(true);
            if (segments is object)
            {
                foreach (var segment in segments)
                {
                    if ((checksum = segment.getNode<A2LXCP_CHECKSUM>(false)) is object)
                    {
                        break;
                    }
                }
            }
            if (checksum is null)
            {
                checksum = ifdata.getNode<A2LXCP_SEGMENT>(false)?.getNode<A2LXCP_CHECKSUM>(false);
            }
        }
        /// <summary>
        /// Example: TransportLayerInstance "CAN1" gives " (CAN1)", and null or empty gives "", so
        /// ToString can append it directly.
        /// </summary>
        protected internal string getTsStr()
        {
            return !string.IsNullOrEmpty(TransportLayerInstance) ?
                " (" + TransportLayerInstance + ")" : string.Empty;
        }
        #endregion
    }


    /// <summary>
    /// UDP variant of A2LXCP_ON_ETHERNET that only sets its node type; all settings come from the
    /// Ethernet base.
    /// </summary>
    public sealed class A2LXCP_ON_UDP_IP : A2LXCP_ON_ETHERNET
    {
        public A2LXCP_ON_UDP_IP() : base()
        {
            Type = A2LType.XCP_ON_UDP_IP;
        }

        internal A2LXCP_ON_UDP_IP(int startLine) : base(startLine)
        {
        }

        public A2LXCP_ON_UDP_IP(A2LXCP_ON_UDP_IP src) : base(src)
        {
        }
    }


    /// <summary>
    /// TCP counterpart of the UDP class, also setting only its node type.
    /// </summary>
    public sealed class A2LXCP_ON_TCP_IP : A2LXCP_ON_ETHERNET
    {
        public A2LXCP_ON_TCP_IP() : base()
        {
            Type = A2LType.XCP_ON_TCP_IP;
        }

        internal A2LXCP_ON_TCP_IP(int startLine) : base(startLine)
        {
        }

        public A2LXCP_ON_TCP_IP(A2LXCP_ON_TCP_IP src) : base(src)
        {
        }
    }


    #region Endpoints

    /// <summary>
    /// Endpoint node types; in each one only the parameterless constructor sets Type, and the rest
    /// comes from A2LXCP_ENDPOINT.
    /// </summary>
    public sealed class A2LXCP_OUT_EP_CMD_STIM : A2LXCP_ENDPOINT
    {
        public A2LXCP_OUT_EP_CMD_STIM() : base()
        {
            Type = A2LType.OUT_EP_CMD_STIM;
        }

        public A2LXCP_OUT_EP_CMD_STIM(int startLine) : base(startLine)
        {
        }
    }


    public sealed class A2LXCP_OUT_EP_ONLY_STIM : A2LXCP_ENDPOINT
    {
        public A2LXCP_OUT_EP_ONLY_STIM() : base()
        {
            Type = A2LType.OUT_EP_ONLY_STIM;
        }

        public A2LXCP_OUT_EP_ONLY_STIM(int startLine) : base(startLine)
        {
        }
    }


    public sealed class A2LXCP_IN_EP_ONLY_DAQ : A2LXCP_ENDPOINT
    {
        public A2LXCP_IN_EP_ONLY_DAQ() : base()
        {
            Type = A2LType.IN_EP_ONLY_DAQ;
        }

        public A2LXCP_IN_EP_ONLY_DAQ(int startLine) : base(startLine)
        {
        }
    }


    public sealed class A2LXCP_IN_EP_ONLY_EVSERV : A2LXCP_ENDPOINT
    {
        public A2LXCP_IN_EP_ONLY_EVSERV() : base()
        {
            Type = A2LType.IN_EP_ONLY_EVSERV;
        }

        public A2LXCP_IN_EP_ONLY_EVSERV(int startLine) : base(startLine)
        {
        }
    }


    public sealed class A2LXCP_IN_EP_RESERR_DAQ_EVSERV : A2LXCP_ENDPOINT
    {
        public A2LXCP_IN_EP_RESERR_DAQ_EVSERV() : base()
        {
            Type = A2LType.IN_EP_RESERR_DAQ_EVSERV;
        }

        public A2LXCP_IN_EP_RESERR_DAQ_EVSERV(int startLine) : base(startLine)
        {
        }
    }

    #endregion
}
