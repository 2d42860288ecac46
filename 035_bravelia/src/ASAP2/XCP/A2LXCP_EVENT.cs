/*
 * Holds one XCP event channel description read from an A2L file and writes it back in the same
 * token order. parseParameterList fills eight positional values in a fixed order, then scans the
 * remaining tokens for optional keywords, some of which take the next token as their value.
 * writeNode emits those positional values, then only the optional keywords whose value differs
 * from its unset marker, before handing over to the base node writer. Both constructors set 0xFFFF
 * as the unset marker for the two channel numbers. The XCPplus-only keywords are written only when
 * the enclosing IF_DATA node is named as XCPplus.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT : A2LXCP_NODE
    {
        /// <summary>
        /// Backing fields for the public properties below; each property reads and writes exactly
        /// one of them with no checks, so the only range limits are the clamps in
        /// parseParameterList.
        /// </summary>
        private string NameLongField;
        private string NameShortField;
        private ushort IdField;
        private XCP_DAQ_LIST_TYPE DAQListTypeField;
        private byte MaxDAQListField;
        private byte TimeCycleField;
        private XCP_TIMESTAMP_RESOLUTION TimeUnitField;
        private byte PriorityField;
        private ushort ComplementaryBypassEventChannelNumberField;
        private XCP_ADDRESS_MODE ConsistencyField;
        private bool EventCounterPresentField;
        private ushort RelatedEventChannelNumberField;
        private bool RelatedEventChannelNumberFixedField;
        private bool DtoCtrDaqModeFixedField;
        private DTO_CTR_DAQ_MODE DtoCtrDaqModeField;
        private bool DtoCtrStimModeFixedField;
        private DTO_CTR_STIM_MODE DtoCtrStimModeField;
        private bool StimDtoCtrCopyPresentField;
        private float CpuLoadMaxField;
        
        /// <summary>
        ///		Constructs new instance of the A2LXCP_EVENT class.
        /// </summary>
        public A2LXCP_EVENT()
        {
            // 0xFFFF marks a channel number as absent: writeNode emits each channel keyword only
            // for values below it, so a new event writes neither keyword until one is assigned.
            COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER = 0xFFFF;
            RELATED_EVENT_CHANNEL_NUMBER = 0xFFFF;
            Type = A2LType.EVENT;
        }
        
        /// <summary>
        /// The positional values must come out in the same order parseParameterList reads them,
        /// because the reader takes them by position without keywords; for example Id is the third
        /// value written and Priority the eighth.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int  major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            // Only the two names pass through escapeStr; the numeric values below are written as
            // plain ToString text.
            write(wr, indent, true, null, escapeStr(NameLong));
            write(wr, indent, true, null, escapeStr(NameShort));
            writeValue(wr, indent, null, Id.ToString());
            writeValue(wr, indent, null, DAQListType.ToString());
            writeValue(wr, indent, null, MaxDAQList.ToString());
            writeValue(wr, indent, null, TimeCycle.ToString());
            // TimeUnit is written as its numeric byte value rather than its enum name, matching
            // the reader, which casts the parsed number straight to XCP_TIMESTAMP_RESOLUTION.
            writeValue(wr, indent, null, ((byte)TimeUnit).ToString());
            writeValue(wr, indent, null, Priority.ToString());
            // 65535 counts as absent here, so a channel number parsed as 65535, or clamped to it
            // from a larger number, is not written back.
            if (COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER < 0xFFFF)
                writeValue(wr, indent, A2LC_COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER, COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER.ToString());
            // NotSet is also the property's DefaultValue, so an unset consistency produces no
            // keyword.
            if (Consistency != XCP_ADDRESS_MODE.NotSet)
                writeValue(wr, indent, A2LC_CONSISTENCY, Consistency.ToString());
            // The null-conditional makes an event with no A2LIF_DATA ancestor skip the whole
            // block. These keywords are then dropped on write even when set, because
            // parseParameterList accepts them under any parent.
            if (this.getParent<A2LIF_DATA>()?.Name == A2LC_XCPPLUS)
            {
                // Flag keywords are written bare and only when true, mirroring the parser, which
                // sets each flag to true merely on finding its keyword.
                if (EVENT_COUNTER_PRESENT)
                    writeValue(wr, indent, null, A2LC_EVENT_COUNTER_PRESENT);
                if (RELATED_EVENT_CHANNEL_NUMBER < 0xFFFF)
                    writeValue(wr, indent, A2LC_RELATED_EVENT_CHANNEL_NUMBER, RELATED_EVENT_CHANNEL_NUMBER.ToString());
                if (RELATED_EVENT_CHANNEL_NUMBER_FIXED)
                    writeValue(wr, indent, null, A2LC_RELATED_EVENT_CHANNEL_NUMBER_FIXED);
                if (this.DTO_CTR_DAQ_MODE != DTO_CTR_DAQ_MODE.NotSet)
                    writeValue(wr, indent, A2LC_DTO_CTR_DAQ_MODE, this.DTO_CTR_DAQ_MODE.ToString());
                if (DTO_CTR_DAQ_MODE_FIXED)
                    writeValue(wr, indent, null, A2LC_DTO_CTR_DAQ_MODE_FIXED);
                if (this.DTO_CTR_STIM_MODE != DTO_CTR_STIM_MODE.NotSet)
                    writeValue(wr, indent, A2LC_DTO_CTR_STIM_MODE, this.DTO_CTR_STIM_MODE.ToString());
                if (DTO_CTR_STIM_MODE_FIXED)
                    writeValue(wr, indent, null, A2LC_DTO_CTR_STIM_MODE_FIXED);
                if (this.STIM_DTO_CTR_COPY_PRESENT)
                    writeValue(wr, indent, null, A2LC_STIM_DTO_CTR_COPY_PRESENT);
                // Zero, the DefaultValue, and any negative value both count as absent; a positive
                // load is formatted through toDec.
                if (CPU_LOAD_MAX > 0)
                    writeValue(wr, indent, A2LC_CPU_LOAD_MAX, toDec(CPU_LOAD_MAX));
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        ///		Constructs a new instance of the A2LXCP_EVENT class with the specified input
        /// file line number.
        /// </summary>
        /// <param name="startLine">
        ///     The input file line number where the node begins. This is primarily
        ///     used for validation error reporting.
        /// </param>
        internal A2LXCP_EVENT(int startLine) : base(startLine)
        {
            // Same absent markers as the public constructor, so a parsed event with no channel
            // keywords is written back without them.
            COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER = 0xFFFF;
            RELATED_EVENT_CHANNEL_NUMBER = 0xFFFF;
        }
        
        [XmlAttribute]
        [Category("Data")]
        public string NameLong { get { return NameLongField; } set { NameLongField = value; } }

        [XmlAttribute]
        [Category("Data")]
        public string NameShort { get { return NameShortField; } set { NameShortField = value; } }

        [XmlAttribute]
        [Category("Data")]
        public ushort Id { get { return IdField; } set { IdField = value; } }

        [XmlAttribute]
        [Category("Data")]
        public XCP_DAQ_LIST_TYPE DAQListType { get { return DAQListTypeField; } set { DAQListTypeField = value; } }

        [XmlAttribute()]
        [Category("Data")]
        public byte MaxDAQList { get { return MaxDAQListField; } set { MaxDAQListField = value; } }

        [XmlAttribute()]
        [Category("Data")]
        public byte TimeCycle { get { return TimeCycleField; } set { TimeCycleField = value; } }

        [Category("Data")]
        [XmlAttribute()]
        public XCP_TIMESTAMP_RESOLUTION TimeUnit { get { return TimeUnitField; } set { TimeUnitField = value; } }

        [XmlAttribute()]
        [Category("Data")]
        public byte Priority { get { return PriorityField; } set { PriorityField = value; } }

        /// <summary>
        /// DefaultValue 65535 matches the constructor's absent marker, so XmlSerializer omits this
        /// attribute while no channel number is set.
        /// </summary>
        [Category("Data")]
        [XmlAttribute()]
        [System.ComponentModel.DefaultValue(typeof(ushort), "65535")]
        public ushort COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER { get { return ComplementaryBypassEventChannelNumberField; } set { ComplementaryBypassEventChannelNumberField = value; } }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(XCP_ADDRESS_MODE.NotSet)]
        public XCP_ADDRESS_MODE Consistency { get { return ConsistencyField; } set { ConsistencyField = value; } }

        [Category("Data.XCPpLus")]
        [XmlAttribute()]
        [DefaultValue(false)]
        public bool EVENT_COUNTER_PRESENT { get { return EventCounterPresentField; } set { EventCounterPresentField = value; } }

        [DefaultValue(typeof(ushort), "65535")]
        [XmlAttribute()]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort RELATED_EVENT_CHANNEL_NUMBER { get { return RelatedEventChannelNumberField; } set { RelatedEventChannelNumberField = value; } }
        
        [XmlAttribute()]
        [Category("Data.XCPpLus")]
        [DefaultValue(false)]
        [Description("Requires IF_DATA defined as XCPplus")]
        public bool RELATED_EVENT_CHANNEL_NUMBER_FIXED { get { return RelatedEventChannelNumberFixedField; } set { RelatedEventChannelNumberFixedField = value; } }

        [Description("Requires IF_DATA defined as XCPplus")]
        [XmlAttribute]
        [Category("Data.XCPpLus")]
        [DefaultValue(false)]
        public bool DTO_CTR_DAQ_MODE_FIXED { get { return DtoCtrDaqModeFixedField; } set { DtoCtrDaqModeFixedField = value; } }

        [XmlAttribute]
        [Category("Data.XCPpLus")]
        [DefaultValue(DTO_CTR_DAQ_MODE.NotSet)]
        [Description("Requires IF_DATA defined as XCPplus")]
        public DTO_CTR_DAQ_MODE DTO_CTR_DAQ_MODE { get { return DtoCtrDaqModeField; } set { DtoCtrDaqModeField = value; } }
        
        [Description("Requires IF_DATA defined as XCPplus")]
        [Category("Data.XCPpLus")]
        [XmlAttribute()]
        [DefaultValue(false)]
        public bool DTO_CTR_STIM_MODE_FIXED { get { return DtoCtrStimModeFixedField; } set { DtoCtrStimModeFixedField = value; } }

        [DefaultValue(DTO_CTR_STIM_MODE.NotSet)]
        [Description("Requires IF_DATA defined as XCPplus")]
        [Category("Data.XCPpLus")]
        [XmlAttribute()]
        public DTO_CTR_STIM_MODE DTO_CTR_STIM_MODE { get { return DtoCtrStimModeField; } set { DtoCtrStimModeField = value; } }

        [DefaultValue(false)]
        [XmlAttribute()]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public bool STIM_DTO_CTR_COPY_PRESENT { get { return StimDtoCtrCopyPresentField; } set { StimDtoCtrCopyPresentField = value; } }

        [XmlAttribute]
        [Category("Data.XCPpLus")]
        [DefaultValue(0.0f)]
        [Description("Requires IF_DATA defined as XCPplus")]
        public float CPU_LOAD_MAX { get { return CpuLoadMaxField; } set { CpuLoadMaxField = value; } }

        /// <summary>
        /// Tokens are read from startIndex with no bounds check on the eight required positionals,
        /// so a list with fewer than eight tokens from there throws from the List indexer.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var index = startIndex;
            NameLong = parameterList[index++]; // --> NAME_LONG
            NameShort = parameterList[index++]; // --> NAME_SHORT
            Id = (ushort)bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]); // --> EVENT_ID
            // DAQListType is read by enum name, whereas TimeUnit below is read by number.
            DAQListType = bravelia.ASAP2.Helpers.Extensions.parseEnum<XCP_DAQ_LIST_TYPE>(parameterList[index++], parser, this, false);
            // Byte-sized values are clamped at 255 before the cast so an oversized number
            // saturates instead of wrapping: MAX_DAQ_LIST 300 becomes 255, not 44.
            MaxDAQList = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L); // --> MAX_DAQ_LIST
            TimeCycle = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
            // The enum cast accepts any byte, whether or not it names a defined
            // XCP_TIMESTAMP_RESOLUTION member.
            TimeUnit = (XCP_TIMESTAMP_RESOLUTION)(byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
            Priority = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L); 
            // The remaining tokens are optional keywords in any order; a repeated keyword
            // overwrites the earlier value, and a token that matches no case is skipped.
            while (index < parameterList.Count)
            {
                // index moves past the keyword here; cases that carry a value advance it again to
                // consume the next token, e.g. CONSISTENCY followed by its mode.
                switch (parameterList[index++])
                {
                    case A2LC_COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER:
                        // Channel numbers clamp at 65535, which is also the absent marker, so an
                        // input of 70000 ends up treated as unset on write.
                        COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER = (ushort)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 65535L);
                        break;
                    case A2LC_CONSISTENCY:
                        Consistency = bravelia.ASAP2.Helpers.Extensions.parseEnum<XCP_ADDRESS_MODE>(parameterList[index++], parser, this, false);
                        break;
                    case A2LC_EVENT_COUNTER_PRESENT:
                        // Presence alone sets the flag; this and the other flag keywords take no
                        // value token.
                        EVENT_COUNTER_PRESENT = true;
                        break;
                    case A2LC_RELATED_EVENT_CHANNEL_NUMBER:
                        RELATED_EVENT_CHANNEL_NUMBER = (ushort)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 65535L);
                        break;
                    case A2LC_RELATED_EVENT_CHANNEL_NUMBER_FIXED:
                        RELATED_EVENT_CHANNEL_NUMBER_FIXED = true;
                        break;
                    case A2LC_DTO_CTR_DAQ_MODE:
                        this.DTO_CTR_DAQ_MODE = bravelia.ASAP2.Helpers.Extensions.parseEnum<DTO_CTR_DAQ_MODE>(parameterList[index++], parser, this, false);
                        break;
                    case A2LC_DTO_CTR_DAQ_MODE_FIXED:
                        this.DTO_CTR_DAQ_MODE_FIXED = true;
                        break;
                    case A2LC_DTO_CTR_STIM_MODE:
                        this.DTO_CTR_STIM_MODE = bravelia.ASAP2.Helpers.Extensions.parseEnum<DTO_CTR_STIM_MODE>(parameterList[index++], parser, this, false);
                        break;
                    case A2LC_DTO_CTR_STIM_MODE_FIXED:
                        this.DTO_CTR_STIM_MODE_FIXED = true;
                        break;
                    case A2LC_STIM_DTO_CTR_COPY_PRESENT:
                        this.STIM_DTO_CTR_COPY_PRESENT = true;
                        break;
                    case A2LC_CPU_LOAD_MAX:
                        // Read as a single-precision float with no clamping.
                        CPU_LOAD_MAX = bravelia.Helpers.Extensions.parse2SingleVal(parameterList[index++]);
                        break;
                }
            }
            // Always returns true; nothing in this method reports failure.
            return true;
        }
    }
}
