/*
 * Reads and writes the timestamp characterization block: a tick count, a resolution unit and a
 * native timestamp size. Parsing strips the UNIT and SIZE_ prefixes from the tokens so that only
 * the enum name remains, and writing adds the same prefixes back, so a parsed block is written in
 * the form it was read. The three values are taken in that fixed order, with nothing optional
 * after them.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// block node A2LXCP_TIMESTAMP_CHARACTERIZATION
    /// </summary>
    public sealed class A2LXCP_TIMESTAMP_CHARACTERIZATION : A2LXCP_NODE
    {
#pragma warning disable 1591
        uint timestampTicks;
        XCP_TIMESTAMP_RESOLUTION resolution;
        XCP_NATIVE_TIMESTAMP_SIZE natSize;
#pragma warning restore 1591
        /// <summary>
        /// Class Constructor for A2LXCP_TIMESTAMP_CHARACTERIZATION.
        /// </summary>
        public A2LXCP_TIMESTAMP_CHARACTERIZATION()
        {
            Type = A2LType.TIMESTAMP_CHARACTERIZATION;
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string spaces = getContextIndent(this, true);
            wr.WriteLine();
            // The tick count is written in decimal, unlike most numeric fields in these blocks,
            // which are written in hex.
            writeValue(wr, spaces, null, TimestampTicks.ToString());
            writeValue(wr, spaces, null, "UNIT" + Resolution.ToString());
            writeValue(wr, spaces, null, "SIZE_" + Size.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }
        internal A2LXCP_TIMESTAMP_CHARACTERIZATION(int startLine) : base(startLine) { }
        [XmlAttribute]
        [Category("Data")]
        public uint TimestampTicks { get => timestampTicks; set => timestampTicks = value; }
        [Category("Data")]
        [XmlAttribute]
        public XCP_TIMESTAMP_RESOLUTION Resolution { get => resolution; set => resolution = value; }
        [Description("Native timestamp size")]
        [XmlAttribute]
        [Category("Data")]
        public XCP_NATIVE_TIMESTAMP_SIZE Size { get => natSize; set => natSize = value; }
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // The mask keeps the low 32 bits of the parsed value, so it fits the unsigned 32-bit
            // field.
            TimestampTicks = (uint)(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]) & 0xFFFFFFFF);
            // Removes the four-character UNIT prefix, which matches the UNIT prefix added in
            // writeNode.
            Resolution = parameterList[index++].Substring(4).parseEnum<XCP_TIMESTAMP_RESOLUTION>(parser, this, false);
            // Removes the five-character SIZE_ prefix, which matches the SIZE_ prefix added in
            // writeNode.
            Size = parameterList[index++].Substring(5).parseEnum<XCP_NATIVE_TIMESTAMP_SIZE>(parser, this, false);
            return true;
        }
    }
}
