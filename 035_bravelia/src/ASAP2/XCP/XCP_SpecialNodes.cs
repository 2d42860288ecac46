/*
 * Node types for XCP sections of an ASAP2 (A2L) description, each holding the values of one
 * keyword block. For every type, parseParameterList reads a flat token list positionally from
 * startIndex with a running index into typed properties. writeNode emits the same values in the
 * same order under an indent taken from getContextIndent, then passes the writer to
 * base.writeNode. Because reading and writing share one token order, any change to a property's
 * position must be made in both methods. Integer tokens are narrowed by casts, and most byte
 * fields are first clamped to 255.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_DAQ_PACKED_MODE : A2LXCP_NODE
    {
        /// <summary>
        /// Backing list for AltSampleCounts, created in both constructors so parsing can append to
        /// it without a null check.
        /// </summary>
        private List<ushort> alternateSampleCounts;

        public A2LXCP_EVENT_DAQ_PACKED_MODE()
        {
            alternateSampleCounts = new List<ushort>();
            Type = A2LType.DAQ_PACKED_MODE;
        }

        /// <summary>
        /// Writes group mode, STS mode, pack mode and sample count as bare values, followed by one
        /// keyword-plus-value pair per alternate sample count.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            A2LNODE.writeValue(wr, prefix, null, GroupMode.ToString());
            // The STS mode gets a "STS_" prefix on output; parseParameterList removes the same
            // four characters when reading.
            A2LNODE.writeValue(wr, prefix, null, "STS_" + STSMode.ToString());
            A2LNODE.writeValue(wr, prefix, null, PackMode.ToString());
            A2LNODE.writeValue(wr, prefix, null, SampleCount.ToString());
            foreach (ushort alt in AltSampleCounts)
            {
                A2LNODE.writeValue(wr, prefix, A2LC_ALT_SAMPLE_COUNT, alt.ToString());
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_EVENT_DAQ_PACKED_MODE(int startLine) : base(startLine)
        {
            alternateSampleCounts = new List<ushort>();
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_GROUP_MODE GroupMode { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_STS_MODE STSMode { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_PACK_MODE PackMode { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public ushort SampleCount { get; set; }

        [Category("Data")]
        public List<ushort> AltSampleCounts
        {
            get { return alternateSampleCounts; }
            set { alternateSampleCounts = value; }
        }

        /// <summary>
        /// Reads the four fixed tokens in order, then scans the rest for alternate sample counts.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;

            GroupMode = parameterList[i++].parseEnum<XCP_GROUP_MODE>(parser, this, false);
            // Substring(4) drops the four-character "STS_" prefix, so a token "STS_X" is parsed as
            // the enum name "X".
            STSMode = parameterList[i++].Substring(4).parseEnum<XCP_STS_MODE>(parser, this, false);
            PackMode = parameterList[i++].parseEnum<XCP_PACK_MODE>(parser, this, false);
            this.SampleCount = (ushort)parameterList[i++].parse2IntVal();

            // Each loop pass consumes one token, plus a value token when that token is the
            // alternate-sample-count keyword; any other token is skipped. For example, [KEYWORD,
            // 3, other, KEYWORD, 5] yields AltSampleCounts {3, 5}.
            while (i < parameterList.Count)
            {
                if (parameterList[i++] == A2LC_ALT_SAMPLE_COUNT)
                    AltSampleCounts.Add((ushort)parameterList[i++].parse2IntVal());
            }
            return true;
        }
    }

    public sealed class A2LXCP_EVENT_CPU_LOAD_CONSUMPTION : A2LXCP_NODE
    {
        public A2LXCP_EVENT_CPU_LOAD_CONSUMPTION()
        {
        }

        /// <summary>
        /// Emits the three load factors in decimal form, in the same order parseParameterList reads
        /// them.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(DAQ_FACTOR));
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(ODT_FACTOR));
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(ODT_ENTRY_FACTOR));
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_EVENT_CPU_LOAD_CONSUMPTION(int startLine) : base(startLine)
        {
        }

        [Category("Data")]
        [XmlAttribute]
        public float DAQ_FACTOR { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public float ODT_FACTOR { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public float ODT_ENTRY_FACTOR { get; set; }

        /// <summary>
        /// Expects exactly three numeric tokens after startIndex; any further tokens are left
        /// unread.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            DAQ_FACTOR = parameterList[i++].parse2SingleVal();
            ODT_FACTOR = parameterList[i++].parse2SingleVal();
            ODT_ENTRY_FACTOR = parameterList[i++].parse2SingleVal();
            return true;
        }
    }

    public sealed class A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE : A2LXCP_NODE
    {
        public A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE()
        {
        }

        /// <summary>
        /// Writes the two queue factors in decimal, in the order that parseParameterList reads
        /// them.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(ODT_FACTOR));
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(ODT_ELEMENT_LOAD));
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE(int startLine) : base(startLine)
        {
        }

        [XmlAttribute]
        [Category("Data")]
        public float ODT_FACTOR { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public float ODT_ELEMENT_LOAD { get; set; }

        /// <summary>
        /// Reads two numeric tokens in fixed order; the token list is not checked for length.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            ODT_FACTOR = parameterList[i++].parse2SingleVal();
            ODT_ELEMENT_LOAD = parameterList[i++].parse2SingleVal();
            return true;
        }
    }

    public sealed class A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE : A2LXCP_NODE
    {
        public A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE()
        {
            Type = A2LType.ODT_ENTRY_SIZE_FACTOR_TABLE;
        }

        /// <summary>
        /// Writes the size as an unsigned integer, then its factor in decimal form.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            A2LNODE.writeValue(wr, prefix, null, SIZE.ToString());
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(SIZE_FACTOR));
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE(int startLine) : base(startLine)
        {
        }

        [Category("Data")]
        public uint SIZE { get; set; }

        [Category("Data")]
        public float SIZE_FACTOR { get; set; }

        /// <summary>
        /// The first token is the entry size, cast to uint; the second token is the factor applied
        /// to entries of that size.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            SIZE = (uint)parameterList[i++].parse2IntVal();
            SIZE_FACTOR = parameterList[i++].parse2SingleVal();
            return true;
        }
    }

    public sealed class A2LXCP_CORE_LOAD : A2LXCP_NODE
    {
        public A2LXCP_CORE_LOAD()
        {
            Type = A2LType.CORE_LOAD_EP;
        }

        /// <summary>
        /// Writes the core number followed by its load value in decimal form.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            A2LNODE.writeValue(wr, prefix, null, CORE_NR.ToString());
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toDec(CORE_LOAD));
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_CORE_LOAD(int startLine) : base(startLine)
        {
        }

        [XmlAttribute]
        [Category("Data")]
        public uint CORE_NR { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public float CORE_LOAD { get; set; }

        /// <summary>
        /// Reads a core number and its load in fixed positions; the core number is cast to uint.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            CORE_NR = (uint)parameterList[i++].parse2IntVal();
            CORE_LOAD = parameterList[i++].parse2SingleVal();
            return true;
        }
    }

    public sealed class A2LXCP_PAG : A2LXCP_NODE
    {
        public A2LXCP_PAG()
        {
            Type = A2LType.PAG;
        }

        /// <summary>
        /// Writes the segment count in hex, then the freeze keyword only when the FreezeSupported
        /// flag is set in Properties.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toHex(MaxSegments));
            if ((Properties & PAGProperties.FreezeSupported) > 0)
                A2LNODE.writeValue(wr, prefix, null, A2LC_FREEZE_SUPPORTED);
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_PAG(int startLine) : base(startLine)
        {
        }

        /// <summary>Merges a global and a local PAG (see A2LXCP_NODE).</summary>
        internal A2LXCP_PAG(A2LXCP_PAG global, A2LXCP_PAG local) : base(global, local) { }

        [XmlAttribute]
        [Category("Data")]
        public byte MaxSegments { get; set; }

        /// <summary>
        /// Flag set that starts at NotSet; parsing ORs in FreezeSupported rather than assigning it.
        /// </summary>
        [DefaultValue(PAGProperties.NotSet)]
        [Category("Data")]
        [XmlAttribute]
        public PAGProperties Properties { get; set; }

        /// <summary>
        /// The first token is the segment count. Every later token is compared with the freeze
        /// keyword, and any other token is ignored, so the keyword may appear anywhere after the
        /// count.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The count is cast to byte without clamping, unlike the byte fields of PGM and
            // SECTOR.
            MaxSegments = (byte)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count)
            {
                if (parameterList[i++] == A2LC_FREEZE_SUPPORTED)
                    Properties |= PAGProperties.FreezeSupported;
            }
            return true;
        }
    }

    public sealed class A2LXCP_PGM : A2LXCP_NODE
    {
        public A2LXCP_PGM()
        {
            Type = A2LType.PGM;
        }

        /// <summary>
        /// Writes the mode keyword, then sector count and CTO size together in hex on one line,
        /// then the supported communication modes through the shared protocol-layer writer.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            // Only the three listed Mode values have a keyword; any other value writes no mode
            // token, and the count line follows directly.
            switch (Mode)
            {
                case XCP_PGM_MODE.ABSOLUTE:
                    A2LNODE.writeValue(wr, prefix, null, A2LC_PGMMODE_ABS);
                    break;
                case XCP_PGM_MODE.FUNCTIONAL:
                    A2LNODE.writeValue(wr, prefix, null, A2LC_PGMMODE_FUNC);
                    break;
                case XCP_PGM_MODE.ABSOLUTE | XCP_PGM_MODE.FUNCTIONAL:
                    A2LNODE.writeValue(wr, prefix, null, A2LC_PGMMODE_ABS_FUNC);
                    break;
            }
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toHex(MaxSectors) + " " + A2LNODE.toHex(MaxCTO));
            A2LXCP_PROTOCOL_LAYER.writeCommMode(wr, prefix, CommModesSupported);
            base.writeNode(wr, major, minor, filteredNodes);
        }


        /// <summary>Merges a global and a local PGM (see A2LXCP_NODE).</summary>
        internal A2LXCP_PGM(A2LXCP_PGM global, A2LXCP_PGM local) : base(global, local) { }

        internal A2LXCP_PGM(int startLine) : base(startLine)
        {
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_PGM_MODE Mode { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(typeof(byte), "0")]
        public byte MaxSectors { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(typeof(byte), "0")]
        public byte MaxCTO { get; set; }

        [Category("Data")]
        [Description("Supported communication modes")]
        public XCPCommModes CommModesSupported { get; set; }

        /// <summary>
        /// Reads mode, sector count, CTO size and, optionally, the communication-mode block, in
        /// that order.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            string token = parameterList[i++];
            // An unrecognised mode token leaves Mode unchanged, but the token is still consumed,
            // so the counts are read from the following positions.
            switch (token)
            {
                case A2LC_PGMMODE_ABS: Mode = XCP_PGM_MODE.ABSOLUTE; break;
                case A2LC_PGMMODE_FUNC: Mode = XCP_PGM_MODE.FUNCTIONAL; break;
                case A2LC_PGMMODE_ABS_FUNC: Mode = XCP_PGM_MODE.ABSOLUTE | XCP_PGM_MODE.FUNCTIONAL; break;
            }

            // Clamps before casting so large values saturate rather than wrap: 300 becomes 255,
            // not 44.
            MaxSectors = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
            MaxCTO = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
            // The comm-mode block is parsed only when the keyword is present and at least one
            // token follows it; getCommModes advances i through the tokens it consumes.
            if (i < parameterList.Count - 1 && parameterList[i++] == A2LC_COMM_MODE_SUPPORTED)
            {
                CommModesSupported = getCommModes(this, parser, ref parameterList, ref i);
            }
            return true;
        }
    }

    public sealed class A2LXCP_SECTOR : A2LXCP_NODE
    {
        public A2LXCP_SECTOR()
        {
            Type = A2LType.SECTOR;
        }

        /// <summary>
        /// Writes the quoted, escaped long name, then number, address and length on one hex line,
        /// then the clear sequence, program sequence and method on a second hex line.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string prefix = getContextIndent(this, true);
            wr.WriteLine();
            // Only the name is escaped, because it is the single free-text field; the other fields
            // are written as hex numbers.
            A2LNODE.write(wr, prefix, true, null, A2LNODE.escapeStr(NameLong));
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toHex(Number) + " " + A2LNODE.toHex(Address) + " " + A2LNODE.toHex(Length));
            A2LNODE.writeValue(wr, prefix, null, A2LNODE.toHex(ClearSeqNo) + " " + A2LNODE.toHex(PgmSeqNo) + " " + A2LNODE.toHex(PgmMethod));
            base.writeNode(wr, major, minor, filteredNodes);
        }


        internal A2LXCP_SECTOR(int startLine) : base(startLine)
        {
        }

        [XmlAttribute]
        [Category("Data")]
        public string NameLong { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte Number { get; set; }

        /// <summary>
        /// TCHexType is applied to address and length so that property editors show and accept them
        /// as hex.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint Address { get; set; }

        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [Category("Data")]
        public uint Length { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte ClearSeqNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte PgmSeqNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte PgmMethod { get; set; }

        /// <summary>
        /// Reads seven tokens in fixed positions: name, number, address, length, clear sequence,
        /// program sequence and method.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The name token is stored as it arrives, while writeNode escapes it on output, so
            // values read here round-trip through escapeStr.
            NameLong = parameterList[i++];
            this.Number = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
            // Address and length are cast to uint without clamping, whereas each byte field is
            // first limited to 255 by Math.Min.
            this.Address = (uint)parameterList[i++].parse2IntVal();
            this.Length = (uint)parameterList[i++].parse2IntVal();
            this.ClearSeqNo = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
            this.PgmSeqNo = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
            this.PgmMethod = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
            return true;
        }
    }
}
