/*
 * Holds XCP timestamp support settings and converts them between A2L tokens and properties: the
 * tick count, timestamp size, resolution unit and fixed flag. Size and unit are stored as enum
 * members but appear in A2L with a SIZE_ or UNIT prefix. writeNode adds these prefixes and
 * parseParameterList strips them by fixed character counts, so both methods must agree on them.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_TIMESTAMP_SUPPORTED : A2LXCP_NODE
    {
        private ushort TicksField;
        private XCP_TIMESTAMP_SIZE SizeField;
        private XCP_TIMESTAMP_RESOLUTION ResolutionField;
        private bool IsFixedField;

        /// <summary>
        ///		Constructs new instance of the A2LXCP_TIMESTAMP_SUPPORTED class.
        /// </summary>
        public A2LXCP_TIMESTAMP_SUPPORTED()
        {
            Type = A2LType.TIMESTAMP_SUPPORTED;
        }

        internal override void writeNode(StreamWriter wr, int  major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, indent, null, toHex(Ticks));
            // The size enum's zero value stands for no timestamp: it is written as NO_TIME_STAMP,
            // and the reader leaves Size at zero when it sees a NO_ token.
            if(Size != 0)
                writeValue(wr, indent, null, "SIZE_" + Size);
            else writeValue(wr, indent, null, "NO_TIME_STAMP");
            // No separator is added, so the enum member name must carry whatever follows UNIT; the
            // reader strips exactly four characters to get it back.
            writeValue(wr, indent, null, "UNIT" + Resolution);
            if (IsFixed)
                writeValue(wr, indent, null, A2LC_TIMESTAMP_FIXED);

            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        ///		Constructs a new instance of the A2LXCP_TIMESTAMP_SUPPORTED class with the specified input
        /// file line number.
        /// </summary>
        /// <param name="startLine">
        ///     The input file line number where the node begins. This is primarily
        ///     used for validation error reporting.
        /// </param>
        internal A2LXCP_TIMESTAMP_SUPPORTED(int startLine) : base(startLine)
        {
        }
        
        [XmlAttribute]
        [Category("Data")]
        public ushort Ticks { get { return TicksField; } set { TicksField = value; } }

        [XmlAttribute]
        [Category("Data")]
        public XCP_TIMESTAMP_SIZE Size { get { return SizeField; } set { SizeField = value; } }

        [Category("Data")]
        [XmlAttribute()]
        public XCP_TIMESTAMP_RESOLUTION Resolution { get { return ResolutionField; } set { ResolutionField = value; } }

        [Category("Data")]
        [Description("Indicates if the timestamps are fixed.")]
        [DefaultValue(false)]
        [XmlAttribute()]
        public bool IsFixed { get { return IsFixedField; } set { IsFixedField = value; } }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var index = startIndex;
            // Ticks is written in hex by writeNode and read back here through parse2IntVal.
            Ticks = (ushort)bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]); // --> TICKS
            var size = parameterList[index++];
            if (!size.StartsWith("NO_"))
                Size = bravelia.ASAP2.Helpers.Extensions.parseEnum<XCP_TIMESTAMP_SIZE>(size.Substring(5), parser, this, false);
            Resolution = bravelia.ASAP2.Helpers.Extensions.parseEnum<XCP_TIMESTAMP_RESOLUTION>(parameterList[index++].Substring(4), parser, this, false);
            // The fixed flag is optional: a fourth token sets IsFixed only if it equals the fixed
            // keyword, and any other fourth token leaves it false.
            if (parameterList.Count > index)
                IsFixed = parameterList[index++] == A2LC_TIMESTAMP_FIXED;

            return true;
        }
    }
}
