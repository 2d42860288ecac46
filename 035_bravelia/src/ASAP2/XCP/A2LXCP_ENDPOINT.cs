/*
 * Base for the XCP endpoint blocks: it holds the endpoint number, transfer type, maximum packet
 * size, poll interval, message packing and alignment, plus an optional recommended host buffer
 * size. parseParameterList reads the six fixed values in order and then scans the remaining tokens
 * for the host buffer keyword. writeNode writes them back in the same order, adding back the
 * prefixes that parsing strips. A host buffer size of 65535 is treated as absent and is not
 * written.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// XCP endpoint definition
    /// </summary>
    public abstract class A2LXCP_ENDPOINT : A2LXCP_NODE
    {
#pragma warning disable 1591
        private byte EPNumber;
        private XCP_TRANSFER transferType;
        private ushort maxPacketSize;
        private byte pollInterval;
        private XCP_MESSAGE_PACKING outMsgPacking;
        private XCP_ALIGNMENT alignment;
        private ushort hostBufSize;
#pragma warning restore 1591
        /// <summary>
        /// Defaults to 8-bit alignment and a host buffer size of 255, matching the DefaultValue
        /// attributes on Alignment and HostBufferSize.
        /// </summary>
        protected A2LXCP_ENDPOINT()
        {
            alignment = XCP_ALIGNMENT._8_BIT;
            hostBufSize = 255;
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string spaces = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, spaces, null, toHex(EPNo));
            writeValue(wr, spaces, null, TransferType.ToString());
            writeValue(wr, spaces, null, toHex(MaxPktSize));
            writeValue(wr, spaces, null, EPPollInterval.ToString());
            writeValue(wr, spaces, null, "MESSAGE_PACKING_" + Packing.ToString());
            // No underscore is added because the enum name supplies it: _8_BIT is written as
            // ALIGNMENT_8_BIT.
            writeValue(wr, spaces, null, "ALIGNMENT" + Alignment.ToString());
            // 65535 acts as the not-given marker; any other size, including the public
            // constructor's 255, is written with its keyword.
            if (HostBufferSize != 65535)
                writeValue(wr, spaces, A2LC_RECOMMENDED_HOST_BUFSIZE, toHex(HostBufferSize));
            base.writeNode(wr, major, minor, filteredNodes);
        }
        /// <summary>
        /// Sets 255 first and then overrides it with 65535, so a parsed endpoint without the host
        /// buffer keyword keeps the not-given marker and writes no host buffer line.
        /// </summary>
        internal A2LXCP_ENDPOINT(int startLine) : base(startLine)
        {
            this.alignment = XCP_ALIGNMENT._8_BIT;
            this.hostBufSize = 255;
            HostBufferSize = 65535;
        }

        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        public byte EPNo { get => EPNumber; set => EPNumber = value; }
        [XmlAttribute]
        [Category("Data")]
        public XCP_TRANSFER TransferType { get => transferType; set => transferType = value; }
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        public ushort MaxPktSize { get => maxPacketSize; set => maxPacketSize = value; }
        [Category("Data")]
        [XmlAttribute]
        public byte EPPollInterval { get => pollInterval; set => pollInterval = value; }
        [XmlAttribute]
        [Category("Data")]
        public XCP_MESSAGE_PACKING Packing { get => outMsgPacking; set => outMsgPacking = value; }
        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(XCP_ALIGNMENT._8_BIT)]
        public XCP_ALIGNMENT Alignment { get => alignment; set => alignment = value; }
        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(ushort), "0xFF")]
        public ushort HostBufferSize { get => hostBufSize; set => hostBufSize = value; }
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Numeric fields are capped at the top of their range rather than wrapped; for
            // example, 300 becomes 255 here.
            EPNo = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
            TransferType = parameterList[index++].parseEnum<XCP_TRANSFER>(parser, this, false);
            MaxPktSize = (ushort)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 65535L);
            EPPollInterval = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
            // Removes the 16-character MESSAGE_PACKING_ prefix so only the enum name is left to
            // parse.
            Packing = parameterList[index++].Substring(16).parseEnum<XCP_MESSAGE_PACKING>(parser, this, false);
            // Removes the 9-character ALIGNMENT prefix; ALIGNMENT_8_BIT leaves _8_BIT, which is
            // the enum's name.
            Alignment = parameterList[index++].Substring(9).parseEnum<XCP_ALIGNMENT>(parser, this, false);
            // Entries that are not the host buffer keyword are stepped over one at a time.
            while (index < parameterList.Count - 1)
            {
                switch (parameterList[index++])
                {
                    case A2LC_RECOMMENDED_HOST_BUFSIZE:
                        // Unlike the fixed fields, this value is masked to 16 bits instead of
                        // capped, so 0x10001 becomes 1.
                        HostBufferSize = (ushort)(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]) & 0xFFFF);
                        break;
                }
            }
            return true;
        }
    }
}
