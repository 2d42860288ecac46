using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// Minimum cycle time of an event: a cycle count followed by a numeric unit, both positional
    /// and both required.
    /// </summary>
    public sealed class A2LXCP_EVENT_MIN_CYCLE_TIME : A2LXCP_NODE
    {
        private byte TimeCycleField;
        private XCP_TIMESTAMP_RESOLUTION TimeUnitField;

        /// <summary>
        ///		Constructs new instance of the A2LXCP_EVENT_MIN_CYCLE_TIME class.
        /// </summary>
        public A2LXCP_EVENT_MIN_CYCLE_TIME()
        {
        }

        internal override void writeNode(StreamWriter wr, int  major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, indent, null, TimeCycle.ToString());
            // The unit is written as its number so that ParseContent can read it back with the
            // same cast it uses for the cycle.
            writeValue(wr, indent, null, ((byte)TimeUnit).ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        ///		Constructs a new instance of the A2LXCP_EVENT_MIN_CYCLE_TIME class with the specified input
        /// file line number.
        /// </summary>
        /// <param name="startLine">
        ///     The input file line number where the node begins. This is primarily
        ///     used for validation error reporting.
        /// </param>
        internal A2LXCP_EVENT_MIN_CYCLE_TIME(int startLine) : base(startLine)
        {
        }

        [XmlAttribute()]
        [Category("Data")]
        public byte TimeCycle { get { return TimeCycleField; } set { TimeCycleField = value; } }

        [Category("Data")]
        [XmlAttribute()]
        public XCP_TIMESTAMP_RESOLUTION TimeUnit { get { return TimeUnitField; } set { TimeUnitField = value; } }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var index = startIndex;
            // Both values are required. A list shorter than two tokens from startIndex throws when
            // indexed.
            var value = bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]);
            // Clamped to the byte range. For example, 400 becomes 255 rather than wrapping to 144.
            TimeCycle = (byte)Math.Min(value, 255L);
            value = bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]);
            // The clamped number is cast directly to the enum, so values outside its members are
            // kept without an error.
            TimeUnit = (XCP_TIMESTAMP_RESOLUTION)(byte)Math.Min(value, 255L);
            return true;
        }
    }
}
