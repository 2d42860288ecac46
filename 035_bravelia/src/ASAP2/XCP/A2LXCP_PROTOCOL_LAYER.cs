/*
 * Models an XCP protocol layer: a version, seven timing values, the maximum CTO and DTO sizes and
 * several optional settings. parseParameterList reads ten positional tokens and then scans the
 * remaining tokens for keywords in any order. Byte order and address granularity are folded into
 * the CommModeBasic flags, and ByteOrder is derived from those flags. writeNode emits the
 * positional values in the same order and always writes byte order and granularity. It then adds
 * the optional keywords, skipping the seed-and-key function when empty, block modes when STANDARD
 * and MaxDTOStim when it is 0xFFFF.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_PROTOCOL_LAYER : A2LXCP_NODE
    {
        // base members
        public A2LXCP_PROTOCOL_LAYER()
            : base()
        {
            Type = A2LType.PROTOCOL_LAYER;
        }

        /// <summary>
        /// Builds the comm-mode line from the block-mode flags. Each set flag adds its name. MASTER
        /// is followed by MaxBS and MinST, and INTERLEAVED is followed by QueueSize, all as
        /// two-digit hex. For MASTER alone with MaxBS 8 and MinST 0, the value is BLOCK MASTER 0x08
        /// 0x00, with a trailing space.
        /// </summary>
        internal static void writeCommMode(StreamWriter wr, string tab, XCPCommModes commModes)
        {
            // A mode equal to STANDARD produces no output at all.
            if (commModes.CommMode == XCP_BLOCK_MODE.STANDARD)
                return;
            StringBuilder sb = new StringBuilder("BLOCK ");
            if ((commModes.CommMode & XCP_BLOCK_MODE.SLAVE) > 0)
                sb.Append($"{XCP_BLOCK_MODE.SLAVE} ");
            if ((commModes.CommMode & XCP_BLOCK_MODE.MASTER) > 0)
                sb.Append($"{XCP_BLOCK_MODE.MASTER} 0x{commModes.MaxBS:X2} 0x{commModes.MinST:X2} ");
            if ((commModes.CommMode & XCP_BLOCK_MODE.INTERLEAVED) > 0)
                sb.Append($"{XCP_BLOCK_MODE.INTERLEAVED} 0x{commModes.QueueSize:X2} ");
            writeValue(wr, tab, A2LC_COMM_MODE_SUPPORTED, sb.ToString());
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, tab, null, toHex(Version));
            StringBuilder sb = new StringBuilder();
            // Timings are joined with single spaces, and the trailing space is removed afterwards.
            // This needs at least one element, because Remove would throw on an empty builder.
            for (int i = 0; i < Timings.Length; i++)
                sb.AppendFormat("{0} ", Timings[i]);
            sb.Remove(sb.Length - 1, 1);
            writeValue(wr, tab, null, sb.ToString());
            writeValue(wr, tab, null, toHex(MaxCTO));
            writeValue(wr, tab, null, toHex(MaxDTO));
            // Byte order is written as MSB_FIRST or MSB_LAST, depending only on the BigEndian flag
            // inside CommModeBasic.
            writeValue(wr, tab, null, ByteOrder == BYTEORDER_TYPE.BIG_ENDIAN ? A2LC_MSB_FIRST : A2LC_MSB_LAST);
            // WORD is tested before DWORD, so if both flags are set only WORD is written. With
            // neither flag set, BYTE is written.
            if ((CommModeBasic & CommModeBasic.AddressGranularityWORD) > 0)
                writeValue(wr, tab, null, A2LC_ADR_GRAN_WORD);
            else if ((CommModeBasic & CommModeBasic.AddressGranularityDWORD) > 0)
                writeValue(wr, tab, null, A2LC_ADR_GRAN_DWORD);
            else
                writeValue(wr, tab, null, A2LC_ADR_GRAN_BYTE);

            if (!string.IsNullOrEmpty(SeedAndKeyExternalFunction))
                write(wr, tab, true, A2LC_SK_EXT_FUNC, SeedAndKeyExternalFunction);

            foreach (string cmd in OptionalCmds)
                writeValue(wr, tab, A2LC_OPTIONAL_CMD, cmd);

            writeCommMode(wr, tab, CommModesSupported);
            // 0xFFFF is MaxDTOStim's initial value, so the keyword is emitted only when some other
            // value was set or parsed.
            if (MaxDTOStim != 0xFFFF)
                writeValue(wr, tab, A2LC_MAX_DTO_STIM, toHex(MaxDTOStim));
            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        /// Copies every property. The Timings array is shared by reference, so changing an element
        /// in one object changes it in the other. OptionalCmds is rebuilt into a new set.
        /// </summary>
        internal A2LXCP_PROTOCOL_LAYER(A2LXCP_PROTOCOL_LAYER src)
        {
            Version = src.Version;
            Timings = src.Timings;
            MaxCTO = src.MaxCTO;
            MaxDTO = src.MaxDTO;
            MaxDTOStim = src.MaxDTOStim;
            CommModeBasic = src.CommModeBasic;
            CommModesSupported = src.CommModesSupported;
            SeedAndKeyExternalFunction = src.SeedAndKeyExternalFunction;
            OptionalCmds = new OptionalCommandSet(src.OptionalCmds.ToList());
        }

        // node attributes
        private ushort _Version;
        /// <summary>
        /// Seven slots, filled at indices 0 to 6 by parseParameterList.
        /// </summary>
        private ushort[] _Timings = new ushort[7];
        /// <summary>
        /// MaxCTO and MaxDTO start at their type maximums and are overwritten by parsing.
        /// </summary>
        private byte _MaxCTO = 255;
        private ushort _MaxDTO = 0xFFFF;
        /// <summary>
        /// 0xFFFF here doubles as the value writeNode treats as not given.
        /// </summary>
        private ushort _MaxDTOStim = 0xFFFF;
        private CommModeBasic _CommModeBasic;
        private OptionalCommandSet _OptionalCmds = new OptionalCommandSet();
        private XCPCommModes _CommModesSupported;
        string _SeedAndKeyExternalFunction;

        internal A2LXCP_PROTOCOL_LAYER(int startLine) : base(startLine) { }

        /// <summary>Merges a global and a local protocol layer (see A2LXCP_NODE).</summary>
        internal A2LXCP_PROTOCOL_LAYER(A2LXCP_PROTOCOL_LAYER global, A2LXCP_PROTOCOL_LAYER local) : base(global, local) { }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public ushort Version
        {
            get { return _Version; }
            set { _Version = value; }
        }

        [Category("Data")]
        public ushort[] Timings
        {
            get { return _Timings; }
            set { _Timings = value; }
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Description("Indicates the maximum length of a CTO packet in bytes.")]
        [Category("Data")]
        public byte MaxCTO
        {
            get { return _MaxCTO; }
            set { _MaxCTO = value; }
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Description("Indicates the maximum length of a DTO packet in bytes.")]
        [Category("Data")]
        public ushort MaxDTO
        {
            get { return _MaxDTO; }
            set { _MaxDTO = value; }
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Description("Overrules MaxDTO for STIM use case.")]
        [Category("Data.XCPpLus")]
        public ushort MaxDTOStim
        {
            get { return _MaxDTOStim; }
            set { _MaxDTOStim = value; }
        }

        /// <summary>
        /// Not serialized itself. The byte order is stored only as the BigEndian flag in
        /// CommModeBasic, and this property reads that flag.
        /// </summary>
        [XmlIgnore]
        [TypeConverter(typeof(TCByteOrder))]
        [Category("Data")]
        public BYTEORDER_TYPE ByteOrder => (_CommModeBasic & CommModeBasic.BigEndian) > 0 ? BYTEORDER_TYPE.BIG_ENDIAN : BYTEORDER_TYPE.LITTLE_ENDIAN;
        [XmlAttribute]
        [DefaultValue(bravelia.ASAP2.XCP.CommModeBasic.NotSet)]
        [Category("Data")]
        public CommModeBasic CommModeBasic
        {
            get { return _CommModeBasic; }
            set { _CommModeBasic = value; }
        }

        [ReadOnly(true)]
        [Category("Data")]
        [Description("Allowed optional commands")]
        public OptionalCommandSet OptionalCmds
        {
            get { return _OptionalCmds; }
            set { _OptionalCmds = value; }
        }

        [Category("Data")]
        [Description("Supported communication modes")]
        public XCPCommModes CommModesSupported
        {
            get { return _CommModesSupported; }
            set { _CommModesSupported = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [Description("Name of the Seed&Key function including file extension without path.")]
        public string SeedAndKeyExternalFunction
        {
            get { return _SeedAndKeyExternalFunction; }
            set { _SeedAndKeyExternalFunction = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // The first ten tokens are positional and must all be present: the version, seven
            // timings, MaxCTO and MaxDTO.
            Version = (ushort)parameterList[idx++].parse2IntVal();
            Timings[0] = (ushort)parameterList[idx++].parse2IntVal();
            Timings[1] = (ushort)parameterList[idx++].parse2IntVal();
            Timings[2] = (ushort)parameterList[idx++].parse2IntVal();
            Timings[3] = (ushort)parameterList[idx++].parse2IntVal();
            Timings[4] = (ushort)parameterList[idx++].parse2IntVal();
            Timings[5] = (ushort)parameterList[idx++].parse2IntVal();
            Timings[6] = (ushort)parameterList[idx++].parse2IntVal();
            MaxCTO = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            MaxDTO = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
            // Optional keywords may come in any order. Unknown tokens are skipped one at a time,
            // and every list entry up to the last is looked at as a keyword.
            while (idx < parameterList.Count)
            {
                // idx is advanced before the switch, so a keyword that takes an argument reads it
                // with a second idx++. A token matching no case is simply passed over.
                switch (parameterList[idx++])
                {
                    case A2LC_MSB_FIRST:
                        // MSB_FIRST sets the flag and MSB_LAST clears it, so if both appear the
                        // later one wins.
                        CommModeBasic |= CommModeBasic.BigEndian;
                        break;
                    case A2LC_MSB_LAST:
                        CommModeBasic &= ~CommModeBasic.BigEndian;
                        break;
                    case A2LC_ADR_GRAN_BYTE:
                        CommModeBasic |= CommModeBasic.NotSet;
                        break;
                    case A2LC_ADR_GRAN_WORD:
                        // Granularity flags are only ever added here, never cleared, so WORD and
                        // DWORD can both end up set.
                        CommModeBasic |= CommModeBasic.AddressGranularityWORD;
                        break;
                    case A2LC_ADR_GRAN_DWORD:
                        CommModeBasic |= CommModeBasic.AddressGranularityDWORD;
                        break;
                    case A2LC_OPTIONAL_CMD:
                        // The command name is the token right after the keyword and is consumed
                        // along with it.
                        OptionalCmds.Add(parameterList[idx++]);
                        break;
                    case A2LC_SK_EXT_FUNC:
                        SeedAndKeyExternalFunction = parameterList[idx++];
                        break;
                    case A2LC_COMM_MODE_SUPPORTED:
                        // The index is passed by reference so getCommModes can advance it past the
                        // tokens it reads.
                        CommModesSupported = getCommModes(this, parser, ref parameterList, ref idx);
                        break;
                    case A2LC_MAX_DTO_STIM:
                        // The argument is capped at 0xFFFF. A parsed 0xFFFF cannot be told apart
                        // from an unset value, so it is not written back.
                        MaxDTOStim = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
                        break;
                }
            }
            return true;
        }
    }
}
