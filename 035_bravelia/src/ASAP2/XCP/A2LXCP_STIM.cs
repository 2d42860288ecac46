/*
 * Holds the STIM settings of an XCP description and converts them between A2L tokens and
 * properties: the ODT entry granularity, the maximum ODT entry size, and optional bit-stimulation
 * and minimum separation time. parseParameterList reads the granularity keyword and maximum size
 * by position, then scans for two optional keywords. writeNode rebuilds the same tokens, writing
 * the optional ones only when set, before handing over to the base writer.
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
    public sealed class A2LXCP_STIM : A2LXCP_NODE
    {
        private XCP_ODT_ENTRY_SIZE ODTEntrySizeField;
        private byte MaxODTEntrySizeField;
        private bool BitSTIMSupportedField;
        private byte MinSTSTIMField;

        /// <summary>
        ///		Constructs new instance of the A2LXCP_STIM class.
        /// </summary>
        public A2LXCP_STIM()
        {
            // 0xFF is both the starting maximum entry size and the property's DefaultValue, so
            // XmlSerializer omits MaxODTEntrySize until it changes.
            this.MaxODTEntrySize = 0xFF;
            Type = A2LType.STIM;
        }

        internal override void writeNode(StreamWriter wr, int  major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            // The granularity keyword is rebuilt by appending the enum name to a fixed prefix. The
            // reader recovers the name as the text after the last underscore, so this round-trips
            // only for member names without underscores.
            writeValue(wr, indent, null, "GRANULARITY_ODT_ENTRY_SIZE_STIM_" + ODTEntrySize);
            // Written through toHex, while MinSTSTIM below is written in decimal.
            writeValue(wr, indent, null, toHex(MaxODTEntrySize));
            if (BitSTIMSupported)
                writeValue(wr, indent, null, A2LC_BIT_STIM_SUPPORTED);
            // Zero, the default, means absent, so MIN_ST_STIM 0 read from input is not written
            // back.
            if (MinSTSTIM > 0)
            {
                writeValue(wr, indent, A2LC_MIN_ST_STIM, MinSTSTIM.ToString());
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        ///		Constructs a new instance of the A2LXCP_STIM class with the specified input
        /// file line number.
        /// </summary>
        /// <param name="startLine">
        ///     The input file line number where the node begins. This is primarily
        ///     used for validation error reporting.
        /// </param>
        internal A2LXCP_STIM(int startLine) : base(startLine)
        {
            // Sets the backing field directly to the same 0xFF default as the public constructor.
            this.MaxODTEntrySizeField = 0xFF;
        }
        
        [XmlAttribute]
        [Category("Data")]
        public XCP_ODT_ENTRY_SIZE ODTEntrySize { get { return ODTEntrySizeField; } set { ODTEntrySizeField = value; } }

        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute()]
        [Category("Data")]
        [DefaultValue(typeof(byte), "0xFF")]
        public byte MaxODTEntrySize { get { return MaxODTEntrySizeField; } set { MaxODTEntrySizeField = value; } }
        
        [Category("Data.XCPpLus")]
        [Description("bitwise stimulation supported.")]
        [DefaultValue(false)]
        [XmlAttribute()]
        public bool BitSTIMSupported { get { return BitSTIMSupportedField; } set { BitSTIMSupportedField = value; } }

        [Category("Data.XCPpLus")]
        [Description("Separation time between DTOs time in units of 100 microseconds.")]
        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute()]
        public byte MinSTSTIM { get { return MinSTSTIMField; } set { MinSTSTIMField = value; } }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var index = startIndex;
            // For GRANULARITY_ODT_ENTRY_SIZE_STIM_WORD this finds the last underscore, and the
            // following Substring yields WORD for parseEnum to match against XCP_ODT_ENTRY_SIZE.
            var listOffsetIndex = parameterList[index].LastIndexOf('_');
            ODTEntrySize = bravelia.ASAP2.Helpers.Extensions.parseEnum<XCP_ODT_ENTRY_SIZE>(parameterList[index++].Substring(listOffsetIndex + 1), parser, this, false);
            
            // Clamped at 255 before the byte cast, so 300 becomes 255 instead of wrapping to 44.
            MaxODTEntrySize = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
            // --> MAX_ODT_ENTRY_SIZE
            while (index < parameterList.Count)
            {
                // Unknown tokens are skipped; MIN_ST_STIM consumes the next token as its value,
                // while BIT_STIM_SUPPORTED takes none.
                switch (parameterList[index++])
                {
                   case A2LC_BIT_STIM_SUPPORTED:
                    BitSTIMSupported = true;
                    break;
                case A2LC_MIN_ST_STIM:
                    MinSTSTIM = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
                    break;
                }
            }
            // Always returns true; nothing here reports failure.
            return true;
        }
    }
}
