/*
 * Reads and writes an A2L block that ties a DAQ list number to a fixed USB endpoint. The DAQ
 * number is always present; an optional FIXED_IN or FIXED_OUT keyword gives the endpoint direction
 * and number. parseParameterList fills the properties from the parser's token list, and writeNode
 * emits them in the same order before handing off to the base node writer. An endpoint number of
 * 255 marks the endpoint as not set.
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
    /// block node A2LXCP_DAQ_LIST_USB_ENDPOINT
    /// </summary>
    public sealed class A2LXCP_DAQ_LIST_USB_ENDPOINT : A2LXCP_NODE
    {
#pragma warning disable 1591
        ushort daqNo;
        byte endpointNo;
        XCP_ENDPOINT endpointType;
#pragma warning restore 1591
        /// <summary>
        /// Class Constructor for A2LXCP_DAQ_LIST_USB_ENDPOINT.
        /// </summary>
        public A2LXCP_DAQ_LIST_USB_ENDPOINT()
        {
            endpointNo = byte.MaxValue; // not set
            Type = A2LType.DAQ_LIST_USB_ENDPOINT;
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string spaces = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, spaces, null, toHex(DAQNo));
            // Only IN and OUT produce an endpoint line, so any other EPType value, such as NotSet,
            // writes the DAQ number alone.
            switch (EPType)
            {
                case XCP_ENDPOINT.IN:
                    writeValue(wr, spaces, null, string.Format("FIXED_IN {0}", EPNo));
                    break;
                case XCP_ENDPOINT.OUT:
                    writeValue(wr, spaces, null, string.Format("FIXED_OUT {0}", EPNo));
                    break;
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }
        /// <summary>
        /// Constructor used when parsing from a file; unlike the public constructor it does not
        /// assign Type here.
        /// </summary>
        internal A2LXCP_DAQ_LIST_USB_ENDPOINT(int startLine) : base(startLine)
        {
            endpointNo = byte.MaxValue; // not set
        }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public ushort DAQNo { get => daqNo; set => daqNo = value; }
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(byte), "0xFF")]// not set
        [XmlAttribute]
        [Category("Data")]
        public byte EPNo { get => endpointNo; set => endpointNo = value; }
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(XCP_ENDPOINT.NotSet)]
        public XCP_ENDPOINT EPType { get => endpointType; set => endpointType = value; }
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Only the low 16 bits are kept, so a parsed 0x12345 becomes 0x2345.
            DAQNo = (ushort)(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]) & 0xFFFF);
            // Stops one short of the list end, so a keyword is only read when at least one entry
            // follows it.
            while (index < parameterList.Count - 1)
            {
                // Tokens shorter than six characters are passed over, and the loop moves on to the
                // next entry.
                if (parameterList[index++].Length >= 6)
                {
                    // Strips the six-character prefix, so FIXED_IN becomes IN and FIXED_OUT
                    // becomes OUT before the enum lookup.
                    EPType = parameterList[index - 1].Substring(6).parseEnum<XCP_ENDPOINT>(parser, this, false);
                    switch (EPType)
                    {
                        case XCP_ENDPOINT.IN:
                        case XCP_ENDPOINT.OUT:
                            // Consumes the token after the direction keyword; numbers above 255
                            // are capped at 255.
                            EPNo = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
                            break;
                    }
                }
            }
            return true;
        }
    }
}
