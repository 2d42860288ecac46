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
    /// <summary>
    /// Specifies the properties of an A2L XCP node.
    /// </summary>
    public sealed class A2LXCP_SEGMENT : A2LXCP_NODE
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_SEGMENT"/> class.
        /// </summary>
        public A2LXCP_SEGMENT()
        {
            Type = A2LType.SEGMENT;
        }

        /// <summary>
        /// <see cref="A2LNODE.writeToA2L(StreamWriter, int, int, HashSet{string})"/>
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            // The five leading values have no keywords and must stay in this order, because the
            // parser reads them positionally. All five are written in hex.
            writeValue(wr, tab, null, toHex(SegmentNo));
            writeValue(wr, tab, null, toHex(NoOfPages));
            writeValue(wr, tab, null, toHex(AddressExtension));
            writeValue(wr, tab, null, toHex(CompressionMethod));
            writeValue(wr, tab, null, toHex(EncryptionMethod));
            // PGM_VERIFY 0 means verification is left to the master, so the value is written only
            // when nonzero.
            if (PgmVerify > 0)
                writeValue(wr, tab, A2LC_PGM_VERIFY, toHex(PgmVerify));
            // 0xFF means no default page, so the value is written only when another page is set.
            // Unlike the hex values above, the page is written in decimal.
            if (DefaultPageNumber != 0xFF)
                writeValue(wr, tab, A2LC_DEFAULT_PAGE_NUMBER, DefaultPageNumber.ToString());

            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_SEGMENT"/> class.
        /// </summary>
        internal A2LXCP_SEGMENT(int startLine) : base(startLine)
        { }

        byte segcode = 0;
        /// <summary>
        /// The Segment number: UBYTE.
        /// </summary>
        [Description("The Segment number.")]
        [XmlAttribute]
        [Category("Data")]
        public byte SegmentNo
        {
            get { return segcode; }
            set { segcode = value; }
        }

        uint no = 0;
        /// <summary>
        /// The number of pages: UBYTE.
        /// </summary>
        [Description("The number of pages.")]
        [Category("Data")]
        [XmlAttribute]
        public byte NoOfPages
        {
            get { return (byte)no; }
            set { no = value; }
        }

        byte adrext = 0;
        /// <summary>
        /// The Address extension of the segment: UBYTE.
        /// </summary>
        [Category("Data")]
        [Description("The Address extension of the segment.")]
        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute]
        public byte AddressExtension
        {
            get { return adrext; }
            set { adrext = value; }
        }

        byte mapencompress = 0;
        /// <summary>
        /// the compression method: UBYTE.
        /// </summary>
        [Category("Data")]
        [Description("The compression method")]
        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute]
        public byte CompressionMethod
        {
            get { return mapencompress; }
            set { mapencompress = value; }
        }

        byte ecmap = 0;
        /// <summary>
        /// the encryption method: UBYTE.
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [Description("The encryption method")]
        [DefaultValue(typeof(byte), "0")]
        public byte EncryptionMethod
        {
            get { return ecmap; }
            set { ecmap = value; }
        }

        uint pgmverify = 0;
        /// <summary>
        /// The verification value for PGM: LONG - Default: 0 (Verification to be done by Master / no verification should be performed by Slave if PGM_VERIFY = 0).
        /// </summary>
        [DefaultValue(typeof(uint), "0")]
        [Category("Data.XCPpLus")]
        [Description("The verification value for PGM")]
        [XmlAttribute]
        public uint PgmVerify
        {
            get { return pgmverify; }
            set { pgmverify = value; }
        }

        /// <summary>
        /// 0xFF marks the default page as not specified.
        /// </summary>
        byte defaultPageNo = 0xFF;
        /// <summary>
        /// Number of pages to which the master has to switch in OFF state :UBYTE (Calibration segment only, default = 255 = 0xFF: Not specified).
        /// </summary>
        [XmlAttribute]
        [Category("Data.XCPpLus")]
        [DefaultValue(typeof(byte), "255")]
        [Description("Number of the default page")]
        public byte DefaultPageNumber
        {
            get { return defaultPageNo; }
            set { defaultPageNo = value; }
        }

        /// <summary>
        /// <see cref="A2LNODE.parseNode(A2LParser, ref List{string}, int)"/>
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // Positional values are clamped to 255 before the byte cast, so 300 becomes 255 rather
            // than 44.
            SegmentNo = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            NoOfPages = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            AddressExtension = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            CompressionMethod = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            EncryptionMethod = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            // Each optional keyword needs one value token, so the last token is not examined. A
            // repeated keyword overwrites the earlier value.
            while (idx < parameterList.Count - 1)
            {
                switch (parameterList[idx++])
                {
                    case A2LC_PGM_VERIFY:
                        PgmVerify = (uint)parameterList[idx++].parse2IntVal();
                        break;
                    case A2LC_DEFAULT_PAGE_NUMBER:
                        // Cast without clamping, so 256 becomes 0. A parsed 255 leaves the page
                        // unspecified, and it is not written back.
                        DefaultPageNumber = (byte)parameterList[idx++].parse2IntVal();
                        break;
                }
            }
            return true;
        }
    }
}
