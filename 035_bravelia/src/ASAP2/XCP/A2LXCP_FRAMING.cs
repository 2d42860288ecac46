/*
 * Reads and writes the framing block, which holds two single-byte values, SYNC and ESC. Parsing
 * takes them in that order from the token list, and writing outputs both in hex in the same order
 * before the base node content.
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
    /// block node A2LXCP_FRAMING
    /// </summary>
    public sealed class A2LXCP_FRAMING : A2LXCP_NODE
    {
#pragma warning disable 1591
        byte sync;
        byte esc;
#pragma warning restore 1591
        /// <summary>
        /// Class Constructor for A2LXCP_FRAMING.
        /// </summary>
        public A2LXCP_FRAMING()
        {
            Type = A2LType.FRAMING;
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string spaces = getContextIndent(this, true);
            wr.WriteLine();
            // Both bytes are always written, even when they are zero, because they have no not-set
            // marker.
            writeValue(wr, spaces, null, toHex(SYNC));
            writeValue(wr, spaces, null, toHex(ESC));
            base.writeNode(wr, major, minor, filteredNodes);
        }
        [XmlAttribute]
        [Category("Data")]
        public byte SYNC { get => sync; set => sync = value; }
        [Category("Data")]
        [XmlAttribute]
        public byte ESC { get => esc; set => esc = value; }
        internal A2LXCP_FRAMING(int startLine) : base(startLine)
        {
        }
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Masking keeps only the low byte, so 0x1F0 becomes 0xF0.
            SYNC = (byte)(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]) & 0xFF);
            ESC = (byte)(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]) & 0xFF);
            return true;
        }
    }
}
