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
    /// Specifies the properties of an A2L XCP node.
    /// </summary>
    public sealed class A2LXCP_EVENT_CAN_ID_LIST : A2LXCP_NODE
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_EVENT_CAN_ID_LIST"/> class.
        /// </summary>
        public A2LXCP_EVENT_CAN_ID_LIST()
        {
            Type = A2LType.EVENT_CAN_ID_LIST;
        }

        /// <summary>
        /// <see cref="A2LNODE.writeToA2L(StreamWriter, int, int, HashSet{string})"/>
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, tab, null, EvtNo.ToString());
            // A null or empty list writes no FIXED lines, only the event number.
            if (FixedCANIds?.Length > 0)
            {
                foreach (var item in FixedCANIds)
                {
                    // Writes one FIXED line per CAN identifier, in hex.
                    wr.WriteLine(tab + "FIXED " + toHex(item));
                }
            }

            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_EVENT_CAN_ID_LIST"/> class.
        /// </summary>
        internal A2LXCP_EVENT_CAN_ID_LIST(int startLine) : base(startLine)
        { }

        ushort ev = 0;
        /// <summary>
        /// Event No.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public ushort EvtNo
        {
            get { return ev; }
            set { ev = value; }
        }

        /// <summary>
        /// CAN Identifier for each eventList.
        /// </summary>
        [Category("Data")]
        public uint[] FixedCANIds { get; set; }

        /// <summary>
        /// <see cref="A2LNODE.parseNode(A2LParser, ref List{string}, int)"/>
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            EvtNo = (ushort)parameterList[idx++].parse2IntVal();

            // The set drops duplicates, so two FIXED 0x100 entries yield one identifier. The array
            // order follows the set's enumeration, not necessarily the file order.
            HashSet<uint> canids = new HashSet<uint>();
            // A FIXED keyword needs one value token, so the last token is not examined.
            while (idx < parameterList.Count - 1)
            {
                switch (parameterList[idx++])
                {
                    case A2LC_FIXED:
                        canids.Add((uint)parameterList[idx++].parse2IntVal());
                        break;
                }
            }

            // Without any FIXED entry, the array is left as it was (null on a new node) rather
            // than set to empty.
            if (canids.Count > 0)
            {
                FixedCANIds = new uint[canids.Count];
                canids.CopyTo(FixedCANIds);
            }

            return true;
        }
    }
}
