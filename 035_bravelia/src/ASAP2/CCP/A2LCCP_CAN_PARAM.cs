/*
 * Holds a CCP CAN_PARAM entry as three numbers, a frequency and the two bit-timing registers BTR0
 * and BTR1. It reads them from a parsed parameter list and writes them back as one hex-formatted
 * line. Both constructors set nothing beyond the node type or start line.
 */
using bravelia.Helpers;
using System;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    public sealed class A2LCCP_CAN_PARAM : A2LCCP_NODE
    {
        public A2LCCP_CAN_PARAM()
        {
            base.Type = A2LType.CAN_PARAM;
        }

        /// <summary>
        /// The values are written as Frequency, BTR0 and BTR1, in that order and separated by
        /// spaces, on a new indented line. Any failure is wrapped in a WriterException for this
        /// node. The finally block still runs the base writer, even when the line fails.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string ind = getContextIndent(this, true);
                wr.WriteLine();
                writeValue(wr, ind, null, toHex(Frequency) + " " + toHex(BTR0) + " " + toHex(BTR1));
            }
            catch (Exception ex)
            {
                throw new WriterException(this, String.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_CAN_PARAM(int startLine) :
            base(startLine)
        {
            
        }

        [TypeConverterAttribute(typeof(TCHexType)), Category("Data"), XmlAttribute()]
        public ushort Frequency
        { get; set; }

        [Category("Data"), TypeConverterAttribute(typeof(TCHexType)), XmlAttribute()]
        public byte BTR0
        { get; set; }

        [Category("Data"), TypeConverterAttribute(typeof(TCHexType)), XmlAttribute()]
        public byte BTR1
        { get; set; }

        /// <summary>
        /// This expects at least three entries from startIndex, taken as Frequency, BTR0 and BTR1.
        /// Each value is capped at its type's maximum before the cast, so 70000 becomes 65535 and
        /// 300 becomes 255.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            long a = parameterList[idx++].parse2IntVal();
            Frequency = (ushort)Math.Min(a, UInt16.MaxValue);
            a = parameterList[idx++].parse2IntVal();
            BTR0 = (byte)Math.Min(a, Byte.MaxValue);
            a = parameterList[idx++].parse2IntVal();
            BTR1 = (byte)Math.Min(a, Byte.MaxValue);
            return true;

        }
    }
}
