using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms.Design;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// Specifies the properties of an A2L XCP node.
    /// </summary>
    public sealed class A2LXCP_DAQ_LIST_CAN_ID : A2LXCP_NODE
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_DAQ_LIST_CAN_ID"/> class.
        /// </summary>
        public A2LXCP_DAQ_LIST_CAN_ID()
        {
            Type = A2LType.DAQ_LIST_CAN_ID;
        }

        /// <summary>
        /// <see cref="A2LNODE.writeToA2L(StreamWriter, int, int, HashSet{string})"/>
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            // The DAQ list number is written first and without a keyword, because the parser takes
            // the first token as that number.
            writeValue(wr, tab, null, DAQNo.ToString());
            // With NotSet neither VARIABLE nor FIXED is written. CANId is written only together
            // with FIXED.
            switch (DAQListType)
            {
                case XCP_DAQ_LIST_CAN_TYPE.VARIABLE:
                    writeValue(wr, tab, null, A2LC_VARIABLE);
                    break;
                case XCP_DAQ_LIST_CAN_TYPE.FIXED:
                    write(wr, tab, false, A2LC_FIXED, toHex(CANId));
                    break;
            }

            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_DAQ_LIST_CAN_ID"/> class.
        /// </summary>
        internal A2LXCP_DAQ_LIST_CAN_ID(int startLine) : base(startLine)
        { }

        ushort daq = 0;
        /// <summary>
        /// DAQ LABEL: DAQ list number identifier: SHORT [uint16].
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        public ushort DAQNo
        {
            get { return daq; }
            set { daq = value; }
        }

        XCP_DAQ_LIST_CAN_TYPE type = XCP_DAQ_LIST_CAN_TYPE.NotSet;
        /// <summary>
        /// DAQ list format: choice(VARIABLE|FIXED) : Describes the contents of the PDO independently for Master and Slave.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(XCP_DAQ_LIST_CAN_TYPE.NotSet)]
        public XCP_DAQ_LIST_CAN_TYPE DAQListType
        {
            get { return type; }
            set { type = value; }
        }

        uint id = 0;
        /// <summary>
        /// CAN identifier of Slave to Master DAQ List messages: ULONG [canid] (DAQ_LIST_TYPE == FIXED only).
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANId
        {
            get { return id; }
            set { id = value; }
        }

        /// <summary>
        /// <see cref="A2LNODE.parseNode(A2LParser, ref List{string}, int)"/>
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // The first token is always the DAQ number; the cast keeps its low 16 bits.
            DAQNo = (ushort)parameterList[idx++].parse2IntVal();
            while (idx < parameterList.Count)
            {
                switch (parameterList[idx++])
                {
                    // If both VARIABLE and FIXED appear, the last one decides the type. A CANId
                    // read earlier stays set but is not written for VARIABLE.
                    case A2LC_VARIABLE:
                        DAQListType = XCP_DAQ_LIST_CAN_TYPE.VARIABLE;
                        break;
                    case A2LC_FIXED:
                        DAQListType = XCP_DAQ_LIST_CAN_TYPE.FIXED;
                        // FIXED always takes the next token as the CAN identifier.
                        CANId = (uint)parameterList[idx++].parse2IntVal();
                        break;
                }
            }
            return true;
        }
    }
}
