/*
 * Holds one page of a segment: its number and three access modes, for ECU access, reading and
 * writing. All four values are positional and appear in that order. Each access mode is written as
 * a fixed prefix plus the enum name, and parseParameterList removes exactly that many leading
 * characters. So the prefix text in writeNode and the offsets in parseParameterList must change
 * together.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_PAGE : A2LXCP_NODE
    {
        private byte pageNo;

        private XCP_ECU_ACCESS accessECU;

        private XCP_READ_WRITE_ACCESS accessRead;

        private XCP_READ_WRITE_ACCESS accessWrite;

        [Description("Page number for this segment.")]
        [Category("Data")]
        [XmlAttribute]
        public byte PageNo
        {
            get
            {
                return pageNo;
            }
            set
            {
                pageNo = value;
            }
        }

        [Category("Data")]
        [Description("ECU Access type.")]
        [TypeConverter(typeof(EnumConverter))]
        [XmlAttribute]
        public XCP_ECU_ACCESS AccessECU
        {
            get
            {
                return accessECU;
            }
            set
            {
                accessECU = value;
            }
        }

        [Category("Data")]
        [Description("Read Access type.")]
        [TypeConverter(typeof(EnumConverter))]
        [XmlAttribute]
        public XCP_READ_WRITE_ACCESS AccessRead
        {
            get
            {
                return accessRead;
            }
            set
            {
                accessRead = value;
            }
        }

        [TypeConverter(typeof(EnumConverter))]
        [Category("Data")]
        [XmlAttribute]
        [Description("Write Access type.")]
        public XCP_READ_WRITE_ACCESS AccessWrite
        {
            get
            {
                return accessWrite;
            }
            set
            {
                accessWrite = value;
            }
        }

        public A2LXCP_PAGE()
        {
            Startup.Initializer.Initialize();
            Type = A2LType.PAGE;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            // The page number goes out in hex via toHex, and the parser reads it back with
            // parse2IntVal.
            writeValue(wr, indent, null, toHex(PageNo));
            // The prefix lengths here are what the Substring offsets in parseParameterList depend
            // on.
            writeValue(wr, indent, null, "ECU_ACCESS_" + AccessECU);
            writeValue(wr, indent, null, "XCP_READ_ACCESS_" + AccessRead);
            writeValue(wr, indent, null, "XCP_WRITE_ACCESS_" + AccessWrite);
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_PAGE(int startLine) : base(startLine)
        {
            Startup.Initializer.Initialize();
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Values above 255 are clamped before the byte cast, so 300 becomes page 255.
            PageNo = (byte)Math.Min(parameterList[index++].parse2IntVal(), 255);
            // Offsets 11, 16 and 17 are the lengths of "ECU_ACCESS_", "XCP_READ_ACCESS_" and
            // "XCP_WRITE_ACCESS_". For example, "XCP_READ_ACCESS_" followed by a name leaves just
            // the name for parseEnum.
            AccessECU = parameterList[index++].Substring(11).parseEnum<XCP_ECU_ACCESS>(parser, this, false);
            AccessRead = parameterList[index++].Substring(16).parseEnum<XCP_READ_WRITE_ACCESS>(parser, this, false);
            AccessWrite = parameterList[index++].Substring(17).parseEnum<XCP_READ_WRITE_ACCESS>(parser, this, false);
            return true;
        }
    }
}
