/*
 * Reads and writes the XCP on USB media block. Version, vendor ID, product ID, interface count and
 * header length are fixed positional values; alternate setting, interface string descriptor and
 * any number of optional transport-layer sub-commands follow as keywords. writeNode writes the
 * fixed values first and includes each optional item only when it holds a value, using 255 as the
 * alternate-setting not-set marker. A copy constructor duplicates the USB-specific values, and
 * ToString gives a short label for display.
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
    /// block node A2LXCP_ON_USB
    /// </summary>
    public sealed class A2LXCP_ON_USB : A2LXCP_MEDIA
    {
#pragma warning disable 1591
        ushort vendorID;
        ushort productID;
        byte numberOfIF;
        XCP_HEADER_LEN headerLength;
        byte alternateSettingNo;
        string interfaceDescriptor;
#pragma warning restore 1591
        /// <summary>
        /// Class Constructor for A2LXCP_ON_USB.
        /// </summary>
        public A2LXCP_ON_USB()
        {
            alternateSettingNo = byte.MaxValue; // not set
            Type = A2LType.XCP_ON_USB;
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string spaces = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, spaces, null, toHex(Version));
            writeValue(wr, spaces, null, toHex(VendorID));
            writeValue(wr, spaces, null, toHex(ProductID));
            writeValue(wr, spaces, null, NumberOfIF.ToString());
            writeValue(wr, spaces, null, A2LC_HEADER_LEN_ + HeaderLen.ToString());
            // 255 is the not-set marker, so an alternate setting only appears in the output when
            // it has been given a value.
            if (AlternateSettingNo != 255)
                writeValue(wr, spaces, A2LC_ALTERNATE_SETTING_NO, AlternateSettingNo.ToString());
            // The descriptor is escaped and placed in quotes, and null and empty both mean that no
            // line is written.
            if (!string.IsNullOrEmpty(InterfaceDescriptor))
                writeValue(wr, spaces, A2LC_INTERFACE_STRING_DESCRIPTOR, "\"" + escapeStr(InterfaceDescriptor) + "\"");
            // Only written when the inherited transport layer instance holds text.
            if (!string.IsNullOrEmpty(TransportLayerInstance))
                write(wr, spaces, true, A2LC_TRANSPORT_LAYER_INSTANCE, TransportLayerInstance);
            // Writes one keyword line for each stored sub-command, in list order, so repeated
            // sub-commands are kept.
            foreach (string tlsubCmd in OptionalTLCmds)
                writeValue(wr, spaces, A2LC_OPTIONAL_TL_SUBCMD, tlsubCmd);
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_ON_USB(int startLine) : base(startLine)
        {
            alternateSettingNo = byte.MaxValue; // not set
        }
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="src">instance to copy</param>
        public A2LXCP_ON_USB(A2LXCP_ON_USB src) : base(src)
        {
            // Starts from the not-set marker, which is then replaced by the source value a few
            // lines below.
            alternateSettingNo = byte.MaxValue; // not set
            Version = src.Version;
            vendorID = src.VendorID;
            productID = src.ProductID;
            HeaderLen = src.HeaderLen;
            NumberOfIF = src.NumberOfIF;
            AlternateSettingNo = src.AlternateSettingNo;
            InterfaceDescriptor = src.InterfaceDescriptor;
        }
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [Category("Data")]
        public ushort VendorID { get => vendorID; set => vendorID = value; }
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public ushort ProductID { get => productID; set => productID = value; }
        [XmlAttribute]
        [Category("Data")]
        public byte NumberOfIF { get => numberOfIF; set => numberOfIF = value; }
        [Category("Data")]
        [XmlAttribute]
        public XCP_HEADER_LEN HeaderLen { get => headerLength; set => headerLength = value; }
        [DefaultValue(typeof(byte), "0xFF")] // 255 = not set
        [Category("Data")]
        [XmlAttribute]
        public byte AlternateSettingNo { get => alternateSettingNo; set => alternateSettingNo = value; }
        [XmlAttribute]
        [Category("Data")]
        public string InterfaceDescriptor { get => interfaceDescriptor; set => interfaceDescriptor = value; }
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // The 16-bit fields are capped at 65535 rather than wrapped.
            Version = (ushort)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 65535L);
            VendorID = (ushort)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 65535L);
            ProductID = (ushort)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 65535L);
            NumberOfIF = (byte)Math.Min(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]), 255L);
            // Strips the 11-character HEADER_LEN_ prefix before the enum lookup; writeNode puts
            // the prefix back through A2LC_HEADER_LEN_.
            HeaderLen = parameterList[index++].Substring(11).parseEnum<XCP_HEADER_LEN>(parser, this, false); 
            // Each known keyword consumes the token after it, and unknown tokens are skipped one
            // at a time.
            while (index < parameterList.Count - 1)
            {
                switch (parameterList[index++])
                {
                    // Can occur more than once; each occurrence is appended to the list.
                    case A2LC_OPTIONAL_TL_SUBCMD:
                        OptionalTLCmds.Add(parameterList[index++]);
                        break;
                    case A2LC_ALTERNATE_SETTING_NO:
                        // Masked to the low byte, so 0x1FF becomes 0xFF, which is the not-set
                        // marker.
                        AlternateSettingNo = (byte)(bravelia.Helpers.Extensions.parse2IntVal(parameterList[index++]) & 0xFF);
                        break;
                    case A2LC_INTERFACE_STRING_DESCRIPTOR:
                        InterfaceDescriptor = parameterList[index++];
                        break;
                }
            }
            return true;
        }
        public override string ToString()
        {
            // Falls back to unknown when no descriptor was given, and the label always carries a
            // second line saying the media is not supported.
            return string.Format("XCPonUSB, ({0})\n(currently not supported)", string.IsNullOrEmpty(InterfaceDescriptor) ? "unknown" : InterfaceDescriptor);
        }
    }
}
