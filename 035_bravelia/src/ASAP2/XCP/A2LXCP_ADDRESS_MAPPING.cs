/*
 * Models a node holding three unsigned 32-bit values, a source address, a destination address and
 * a length, which are read from and written to description text in that fixed order.
 * parseParameterList takes them as three positional tokens starting at startIndex. writeNode emits
 * them as hex on one line before handing off to the base writer, so the two methods must keep the
 * same order.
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
    public sealed class A2LXCP_ADDRESS_MAPPING : A2LXCP_NODE
    {
        private uint srcAddress;

        private uint dstAddress;

        private uint length;

        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        [XmlAttribute]
        public uint SrcAddress
        {
            get
            {
                return srcAddress;
            }
            set
            {
                srcAddress = value;
            }
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint DstAddress
        {
            get
            {
                return dstAddress;
            }
            set
            {
                dstAddress = value;
            }
        }

        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        public uint Length
        {
            get
            {
                return length;
            }
            set
            {
                length = value;
            }
        }

        /// <summary>
        /// Public constructor for building the node in code. Unlike the parser constructor below,
        /// it sets Type itself.
        /// </summary>
        public A2LXCP_ADDRESS_MAPPING()
        {
            Startup.Initializer.Initialize();
            Type = A2LType.ADDRESS_MAPPING;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            // All three values go on one space-separated line in the order source, destination,
            // length. For example, 0x1000, 0x8000 and 0x200 give three hex tokens in that order,
            // and toHex decides their exact form.
            writeValue(wr, indent, null, toHex(SrcAddress) + " " + toHex(DstAddress) + " " + toHex(Length));
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_ADDRESS_MAPPING(int startLine) : base(startLine)
        {
            Startup.Initializer.Initialize();
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // There are no keywords here, so the values are taken by position. A list with fewer
            // than three tokens after startIndex makes the List indexer throw.
            int index = startIndex;
            SrcAddress = (uint)parameterList[index++].parse2IntVal();
            DstAddress = (uint)parameterList[index++].parse2IntVal();
            Length = (uint)parameterList[index++].parse2IntVal();
            return true;
        }
    }
}
