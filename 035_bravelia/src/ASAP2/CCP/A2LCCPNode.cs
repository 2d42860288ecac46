/*
 * Models the CCP-related nodes of an ASAP2 description: the transport-layer blob with its CAN
 * settings, the defined memory pages, checksum settings and seed-key library names. Each class
 * reads its values from a token list in parseParameterList, positional values first and
 * keyword/value pairs after, and writeNode writes them back in the same order. Every writeNode
 * wraps any failure in a WriterException naming the node, and calls base.writeNode from a finally
 * block. The transport blob also links DAQ numbers to source/raster pairs found through its
 * parent, and maps ECU addresses between Flash and RAM pages through its child page nodes.
 */
namespace bravelia.ASAP2.CCP {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;
    using System.Xml.Serialization;
    using System.ComponentModel;

    using bravelia.Comm.CAN;
    using bravelia.Helpers;
    using bravelia.ASAP2.Helpers;

    /// <summary>
    /// Holds the station's transport settings. The buildRefs hook runs fill, and SourceAndRasterMap
    /// stays empty until that call. The page lookups below search this node's DEFINED_PAGES
    /// children.
    /// </summary>
    public sealed class A2LCCP_TP_BLOB : A2LCCP_NODE, ParserInterfaces.IA2LRefBuilder
    {
        #region Data
        #region Private Fields

        private ushort _version;
        private ushort _blobVersion;
        private uint _canCRO;
        private uint _canDTO;
        private ushort _stationAddress;
        private BYTEORDER_TYPE _byteOrder;
        private CCP_DAQ_MODE _daqMode;
        private CCP_ADDRESS_MODE _consistenceMode;
        private CCP_ADDRESS_MODE _addressMode;
        /// <summary>
        /// A set, so an optional command listed twice is stored once.
        /// </summary>
        private HashSet<byte> _optionalCommands;
        private uint _baudrate;
        /// <summary>
        /// Keyed by DAQ number, so the map enumerates in ascending DAQ order.
        /// </summary>
        private SortedDictionary<ushort, SourceAndRaster> _sourceAndRasterMap;

        #endregion

        #region Constructors

        /// <summary>
        /// The public constructor sets Type to TP_BLOB. The startLine constructor below only
        /// creates the collections.
        /// </summary>
        public A2LCCP_TP_BLOB() : base()
        {
            this.OptionalCmds = new HashSet<byte>();
            this.SourceAndRasterMap = new SortedDictionary<ushort, SourceAndRaster>();
            this.Type = A2LType.TP_BLOB;
        }

        /// <summary>
        /// The six positional values go out first, in the order parseParameterList reads them back.
        /// Optional keyword pairs follow only when they differ from their unset value.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string spaces = getContextIndent(this, true);
                wr.WriteLine();
                writeValue(wr, spaces, null, toHex(Version));
                writeValue(wr, spaces, null, toHex(BlobVersion));
                writeValue(wr, spaces, null, toHex(CANIDCmd));
                writeValue(wr, spaces, null, toHex(CANIDResp));
                writeValue(wr, spaces, null, toHex(StationAddress));
                // ByteOrder is written as its numeric value, which matches the integer parse of
                // that token.
                writeValue(wr, spaces, null, ((byte)ByteOrder).ToString());
                // A baudrate of 0 means none was given, so no keyword is written.
                if (Baudrate > 0)
                    writeValue(wr, spaces, A2LC_BAUDRATE, Baudrate.ToString());
                if (DAQMode != CCP_DAQ_MODE.NotSet)
                    writeValue(wr, spaces, A2LC_DAQ_MODE, DAQMode.ToString());
                if (Consistency != CCP_ADDRESS_MODE.NotSet)
                    writeValue(wr, spaces, A2LC_CONSISTENCY, Consistency.ToString());
                if (AddressExt != CCP_ADDRESS_MODE.NotSet)
                    writeValue(wr, spaces, A2LC_AdrExt, AddressExt.ToString());
                // Commands come out in the set's enumeration order, which need not be the order
                // they were parsed in.
                foreach (byte cmd in OptionalCmds)
                    writeValue(wr, spaces, A2LC_OPTIONAL_CMD, toHex(cmd));
            }
            catch (Exception ex)
            {
                // Exceptions are wrapped with this node as context. The finally block still hands
                // writing on to the base class.
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_TP_BLOB(int startLine)
            : base(startLine)
        {
            // Both collections are created here so that parsing can Add to OptionalCmds right
            // away.
            this.OptionalCmds = new HashSet<byte>();
            this.SourceAndRasterMap = new SortedDictionary<ushort, SourceAndRaster>();
        }

        #endregion
        #region Properties

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public ushort Version
        {
            get => _version;
            set => _version = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public ushort BlobVersion
        {
            get => _blobVersion;
            set => _blobVersion = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDCmd
        {
            get => _canCRO;
            set => _canCRO = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDResp
        {
            get => _canDTO;
            set => _canDTO = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public ushort StationAddress
        {
            get => _stationAddress;
            set => _stationAddress = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCByteOrder))]
        public BYTEORDER_TYPE ByteOrder
        {
            get => _byteOrder;
            set => _byteOrder = value;
        }

        /// <summary>
        /// NotSet is the default. writeNode leaves the keyword out for this value, and for
        /// Consistency and AddressExt as well.
        /// </summary>
        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [DefaultValue(CCP_DAQ_MODE.NotSet)]
        public CCP_DAQ_MODE DAQMode
        {
            get => _daqMode;
            set => _daqMode = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [DefaultValue(CCP_ADDRESS_MODE.NotSet)]
        public CCP_ADDRESS_MODE Consistency
        {
            get => _consistenceMode;
            set => _consistenceMode = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [DefaultValue(CCP_ADDRESS_MODE.NotSet)]
        public CCP_ADDRESS_MODE AddressExt
        {
            get => _addressMode;
            set => _addressMode = value;
        }

        [Category(nameof(Constants.CATData))]
        public HashSet<byte> OptionalCmds
        {
            get => _optionalCommands;
            set => _optionalCommands = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [DefaultValue(0u)]
        public uint Baudrate
        {
            get => _baudrate;
            set => _baudrate = value;
        }

        /// <summary>
        /// Left out of XML and the property grid. It is derived from other nodes in fill, not
        /// parsed.
        /// </summary>
        [XmlIgnore]
        [Browsable(false)]
        public SortedDictionary<ushort, SourceAndRaster> SourceAndRasterMap
        {
            get => _sourceAndRasterMap;
            private set => _sourceAndRasterMap = value;
        }

        #endregion
        #endregion

        #region Methods

        /// <summary>
        /// The first six tokens are positional and required; a shorter list throws when indexed.
        /// After them, the loop consumes keyword/value pairs. For example, from startIndex 0 the
        /// index is 6 after the positional reads, an OPTIONAL_CMD keyword at 6 moves it to 7, and
        /// its value at 7 moves it to 8.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            Version = (ushort)parameterList[index++].parse2IntVal();
            BlobVersion = (ushort)parameterList[index++].parse2IntVal();
            CANIDCmd = (uint)parameterList[index++].parse2IntVal();
            CANIDResp = (uint)parameterList[index++].parse2IntVal();
            StationAddress = (ushort)parameterList[index++].parse2IntVal();
            ByteOrder = (BYTEORDER_TYPE)parameterList[index++].parse2IntVal();

            while (index < parameterList.Count)
            {
                // A token that matches no keyword is skipped on its own, and the loop goes on with
                // the next token.
                switch (parameterList[index++])
                {
                    // A keyword that is the last token makes the value read run past the end of
                    // the list and throw.
                    case A2LC_DAQ_MODE:
                        DAQMode = parameterList[index++].parseEnum<CCP_DAQ_MODE>(parser, this);
                        break;
                    case A2LC_CONSISTENCY:
                        Consistency = parameterList[index++].parseEnum<CCP_ADDRESS_MODE>(parser, this);
                        break;
                    case A2LC_AdrExt:
                        AddressExt = parameterList[index++].parseEnum<CCP_ADDRESS_MODE>(parser, this);
                        break;
                    case A2LC_OPTIONAL_CMD:
                        OptionalCmds.Add((byte)parameterList[index++].parse2IntVal());
                        break;
                    case A2LC_BAUDRATE:
                        Baudrate = (uint)parameterList[index++].parse2IntVal();
                        break;
                }
            }
            return true;
        }

        #region Internal Mechanics

        /// <summary>
        /// For each SOURCE found through Parent that has a QP_BLOB, this finds the first RASTER
        /// whose EvtChnNo equals the queue's Raster, and stores the pair under the queue's DAQNo.
        /// If two sources share a DAQNo, the later one overwrites the earlier.
        /// </summary>
        private void fill()
        {
            List<A2LCCP_SOURCE> sources = Parent.getNodeList<A2LCCP_SOURCE>();
            List<A2LCCP_RASTER> rasters = Parent.getNodeList<A2LCCP_RASTER>();
            foreach (A2LCCP_SOURCE source in sources)
            {
                A2LCCP_QP_BLOB queue = source.getNode<A2LCCP_QP_BLOB>();
                // Sources without a queue blob have no DAQ number, so they are left out of the
                // map.
                if (queue == null)
                    continue;
                bool succeess = false;
                foreach (A2LCCP_RASTER raster in rasters)
                {
                    if (raster.EvtChnNo == queue.Raster)
                    {
                        SourceAndRasterMap[queue.DAQNo] = new SourceAndRaster(source, raster);
                        succeess = true;
                        break;
                    }
                }

                // With no match, the raster is chosen by position and clamped to the last one. For
                // example, DAQNo 5 with 3 rasters takes rasters[2], while DAQNo 0 takes
                // rasters[0]. With no rasters at all, the source stays unmapped.
                if (!succeess && rasters.Count > 0)
                {
                    // fallback if no raster matches the queue's event channel
                    SourceAndRasterMap[queue.DAQNo] = new SourceAndRaster(source, rasters[Math.Min(queue.DAQNo, rasters.Count - 1)]);
                }
            }
        }

        /// <summary>
        /// Keeps the child pages whose PageType shares at least one flag with pageType. A combined
        /// mask such as RAM|FLASH therefore keeps pages of either kind.
        /// </summary>
        public List<A2LCCP_DEFINED_PAGES> getPages(CCP_MEMORY_PAGE_TYPE pageType)
        {
            List<A2LCCP_DEFINED_PAGES> pages = getNodeList<A2LCCP_DEFINED_PAGES>();
            // The loop runs backwards so that RemoveAt does not shift pages that have not been
            // checked yet.
            for (int i = pages.Count - 1; i >= 0; --i)
            {
                var page = pages[i];
                if ((pageType & page.PageType) <= 0)
                    pages.RemoveAt(i);
            }
            return pages;
        }

        public A2LCCP_DEFINED_PAGES findPage(byte addressExtension, uint address)
        {
            // Returns the first child page, in enumeration order, whose address extension matches
            // and whose range holds the address. When pages overlap, the earlier one wins.
            foreach (A2LCCP_DEFINED_PAGES page in enumChildNodes<A2LCCP_DEFINED_PAGES>())
            {
                if (page.AddressExt == addressExtension && page.contains(address))
                    return page;
            }
            return null;
        }

        /// <summary>
        /// Loops thru all defined CAL-Pages and returns a page with specified type containing the offset
        /// </summary>
        /// <param name="offset">offset relative to the page start</param>    
        /// <returns>the page found or null</returns>
        private A2LCCP_DEFINED_PAGES getTargetPage(uint offset, ECUPage targettype)
        {
            // Picks the first child page of the wanted kind that is long enough to hold the
            // offset. For Flash, a page qualifies when it lacks the RAM flag; for RAM, when it has
            // it. The address extension is not compared here.
            foreach (A2LCCP_DEFINED_PAGES page in enumChildNodes<A2LCCP_DEFINED_PAGES>())
            {
                switch (targettype)
                {
                    case ECUPage.Flash:
                        if ((page.PageType & CCP_MEMORY_PAGE_TYPE.RAM) == 0)
                        {
                            // Adding the page's own Address and then calling contains amounts to
                            // checking offset < Length, as long as the sum does not wrap. For
                            // example, offset 0x100 fits a page of length 0x1000.
                            if (page.contains(page.Address + offset))
                                return page;
                        }
                        break;
                    case ECUPage.RAM:
                        if ((page.PageType & CCP_MEMORY_PAGE_TYPE.RAM) > 0)
                        {
                            if (page.contains(page.Address + offset))
                                return page;
                        }
                        break;
                    // Because this throw sits inside the loop, an unsupported type raises only
                    // when at least one page exists. With no pages the method returns null.
                    default:
                        throw new NotSupportedException(page.ToString());
                }
            }
            return null;
        }

        /// <summary>
        /// Loops thru all defined CAL-Pages on address and returns the page of the target type and the offset
        /// </summary>
        /// <param name="address">ECU-address</param>
        /// <returns>target page or null</returns>
        public A2LCCP_DEFINED_PAGES findCALPage(byte addressExtension, uint address, ECUPage targetPage, out uint offset)
        {
            // Set first so that offset is 0 on every early null return.
            offset = 0;

            A2LCCP_DEFINED_PAGES page = findPage(addressExtension, address);
            if (page == null)
                return null;
            // The offset is relative to the page found. For example, address 0x80001234 on a page
            // at 0x80000000 gives 0x1234.
            offset = address - page.Address;

            // If the found page is already of the wanted kind, it is returned as is. Otherwise the
            // counterpart page holding the same offset is looked up. For Flash, a ROM or FLASH
            // flag counts as a match.
            switch (targetPage)
            {
                case ECUPage.Flash:
                    if ((page.PageType & (CCP_MEMORY_PAGE_TYPE.ROM | CCP_MEMORY_PAGE_TYPE.FLASH)) == 0)
                    {
                        page = getTargetPage(offset, targetPage);
                    }
                    break;
                case ECUPage.RAM:
                    if ((page.PageType & CCP_MEMORY_PAGE_TYPE.RAM) == 0)
                    {
                        page = getTargetPage(offset, targetPage);
                    }
                    break;
                default:
                    // Reached only after findPage succeeded. An address on no page returns null
                    // before this check.
                    throw new NotSupportedException(targetPage.ToString());
            }
            return page;
        }

        /// <summary>
        /// uint.MaxValue serves as the "no address" value: it is passed straight through on input
        /// and returned when no page resolves. Example: 0x80001234 lies on a FLASH page at
        /// 0x80000000. With target RAM and a RAM page at 0xD0000000 longer than 0x1234, the result
        /// is 0xD0001234.
        /// </summary>
        public uint computeAddress(byte addressExtension, uint address, ECUPage targetPage)
        {
            if (address == uint.MaxValue)
                return address;

            A2LCCP_DEFINED_PAGES page = findCALPage(addressExtension, address, targetPage, out uint offset);
            if (page == null)
                return uint.MaxValue;

            return page.Address + offset;
        }

        public override string ToString()
        {
            // The station address is shown as four hex digits and the CAN IDs as a pair. The
            // baudrate is appended only when it is nonzero.
            return $"CCP Station {StationAddress:X4}, IDs[{CANProvider.toCANIDPairString(CANIDCmd, CANIDResp)}]{(Baudrate > 0 ? $", {Baudrate} Bit/s" : string.Empty)}";
        }

        #endregion

        #endregion

        #region IAfterParserHook
        /// <summary>
        /// Explicit interface implementation, so fill runs only when called through an
        /// IA2LRefBuilder reference.
        /// </summary>
        void ParserInterfaces.IA2LRefBuilder.buildRefs(A2LParser parser) => fill();
        #endregion
    }

    /// <summary>
    /// One memory page: number, name, address extension, base address, length and a combination of
    /// type flags.
    /// </summary>
    public sealed class A2LCCP_DEFINED_PAGES : A2LCCP_NODE
    {
        #region Data

        #region Private Fields

        private ushort _pageNo;
        private string _pageName;
        private uint _baseAddress;
        private byte _addressExt;
        private uint _length;
        private CCP_MEMORY_PAGE_TYPE _pageType;

        #endregion
        #region Constructors

        public A2LCCP_DEFINED_PAGES() : base()
        {
            Type = A2LType.DEFINED_PAGES;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // Fields are written in the order parseParameterList reads them, with the name
                // written through the string writer.
                string spaces = getContextIndent(this, true);
                wr.WriteLine();
                writeValue(wr, spaces, null, toHex(No));
                write(wr, spaces, true, null, PageName);
                writeValue(wr, spaces, null, toHex(AddressExt));
                writeValue(wr, spaces, null, toHex(Address));
                writeValue(wr, spaces, null, toHex(Length));
                // i takes the nine single-bit values 1, 2, 4 … 256, and each set flag is written
                // as its own token. A PageType with the bits 1 and 4 set gives two tokens. Bits at
                // 512 and above are not written.
                for (int i = 1; i < 512; i <<= 1)
                {
                    if ((i & (int)PageType) > 0)
                        writeValue(wr, spaces, null, ((CCP_MEMORY_PAGE_TYPE)i).ToString());
                }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_DEFINED_PAGES(int startLine)
            : base(startLine)
        {
        }

        #endregion
        #region Properties

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public ushort No
        {
            get => _pageNo;
            set => _pageNo = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public string PageName
        {
            get => _pageName;
            set => _pageName = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public uint Address
        {
            get => _baseAddress;
            set => _baseAddress = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public byte AddressExt
        {
            get => _addressExt;
            set => _addressExt = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public uint Length
        {
            get => _length;
            set => _length = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public CCP_MEMORY_PAGE_TYPE PageType
        {
            get => _pageType;
            set => _pageType = value;
        }

        #endregion
        #endregion

        #region Methods

        /// <summary>
        /// No and AddressExt are clamped rather than wrapped: a page number of 70000 becomes 65535,
        /// and an extension of 300 becomes 255.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            var pageNo = parameterList[index++].parse2IntVal();
            No = (ushort)Math.Min(pageNo, ushort.MaxValue);
            PageName = parameterList[index++];
            var addressExt = parameterList[index++].parse2IntVal();
            AddressExt = (byte)Math.Min(addressExt, byte.MaxValue);
            Address = (uint)parameterList[index++].parse2IntVal();
            Length = (uint)parameterList[index++].parse2IntVal();
            // Every remaining token is parsed as a page type flag and ORed in. A repeated flag
            // therefore changes nothing, and the tokens may come in any order.
            while (index < parameterList.Count)
                PageType |= parameterList[index++].parseEnum<CCP_MEMORY_PAGE_TYPE>(parser, this);
            return true;
        }

        #region Internal Mechanics

        /// <summary>
        /// Returns true if specified address is on this memory page
        /// </summary>
        public bool contains(uint address)
        {
            // Uses a half-open range [Address, Address + Length). Comparing the difference avoids
            // the overflow of Address + Length near the top of the range. For example, Address
            // 0xFFFFF000 with Length 0x1000 contains 0xFFFFFFFF (difference 0xFFF), even though
            // the sum would wrap to 0. A Length of 0 contains nothing.
            return address >= Address && address - Address < Length;
        }

        public override string ToString()
        {
            // Eight hex digits each for the base address and the length.
            return $"{PageType}: {Address:X8}({Length:X8})";
        }
        #endregion

        #endregion
    }

    /// <summary>
    /// Holds one optional string parameter for checksum handling.
    /// </summary>
    public sealed class A2LCCP_CHECKSUM : A2LCCP_NODE
    {
        #region Data

        #region Private Fields

        private string _dll;

        #endregion
        #region Constructors

        public A2LCCP_CHECKSUM() : base()
        {
            Type = A2LType.CHECKSUM;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string spaces = getContextIndent(this, true);
                wr.WriteLine();
                // A null Dll writes nothing after the blank line, so a node parsed without a
                // parameter is written back the same way.
                if (Dll != null)
                    write(wr, spaces, true, null, Dll);
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_CHECKSUM(int startLine)
            : base(startLine)
        {
        }

        #endregion
        #region Properties

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public string Dll
        {
            get => _dll;
            set => _dll = value;
        }

        #endregion
        #endregion

        #region Methods
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // With no token left, Dll stays null.
            if (startIndex < parameterList.Count)
                Dll = parameterList[startIndex++];
            return true;
        }

        #endregion
    }

    /// <summary>
    /// Holds the checksum procedure code, a limit, and an optional calculation type.
    /// </summary>
    public sealed class A2LCCP_CHECKSUM_PARAM : A2LCCP_NODE
    {
        #region Data

        #region Private Fields

        private ushort _procedure;
        private uint _limit;
        private CCP_CHECKSUM_CALC_TYPE _calcType;

        #endregion
        #region Constructors

        public A2LCCP_CHECKSUM_PARAM() : base()
        {
            Type = A2LType.CHECKSUM_PARAM;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string spaces = getContextIndent(this, true);
                wr.WriteLine();
                // Procedure and Limit are positional and written in hex.
                writeValue(wr, spaces, null, toHex(Procedure));
                writeValue(wr, spaces, null, toHex(Limit));
                // The calculation type is written as a keyword followed by its value, the pair
                // that parseParameterList skips and reads.
                if (CalcType != CCP_CHECKSUM_CALC_TYPE.NotSet)
                    writeValue(wr, spaces, "CHECKSUM_CALCULATION", CalcType.ToString());
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_CHECKSUM_PARAM(int startLine)
            : base(startLine)
        {
        }

        #endregion
        #region Properties

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public ushort Procedure
        {
            get => _procedure;
            set => _procedure = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [TypeConverter(typeof(TCHexType))]
        public uint Limit
        {
            get => _limit;
            set => _limit = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [DefaultValue(CCP_CHECKSUM_CALC_TYPE.NotSet)]
        public CCP_CHECKSUM_CALC_TYPE CalcType
        {
            get => _calcType;
            set => _calcType = value;
        }

        /// <summary>
        /// Read-only and derived from Procedure alone: 0x9001 gives CRC_16_CITT and every other
        /// code gives ADD_12, so it never yields NotSet.
        /// </summary>
        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        [DefaultValue(ChecksumType.NotSet)]
        public ChecksumType ChecksumType
        {
            get
            {
                var type = ChecksumType.ADD_12;
                if (Procedure == 0x9001)
                    type = ChecksumType.CRC_16_CITT;
                return type;
            }
        }

        #endregion
        #endregion

        #region Methods

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Two positional values, required; a shorter list throws when indexed.
            Procedure = (ushort)parameterList[index++].parse2IntVal();
            Limit = (uint)parameterList[index++].parse2IntVal();
            // The pair is read only when at least two tokens remain. The keyword token is skipped
            // without being checked, and the one after it is parsed as CalcType. From startIndex
            // 0, a list of 4 skips token 2 and parses token 3; a list of 3 reads nothing more.
            if (parameterList.Count - 1 > index)
            {
                index++;
                CalcType = parameterList[index++].parseEnum<CCP_CHECKSUM_CALC_TYPE>(parser, this);
            }
            return true;
        }

        #endregion
    }

    /// <summary>
    /// Holds up to three library names, in a fixed order: calibration, DAQ, then programming.
    /// </summary>
    public sealed class A2LCCP_SEED_KEY : A2LCCP_NODE
    {
        #region Data

        #region Private Fields

        private string _calDll;
        private string _daqDll;
        private string _pgmDll;

        #endregion
        #region Constructors

        public A2LCCP_SEED_KEY() : base()
        {
            Type = A2LType.SEED_KEY;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string spaces = getContextIndent(this, true);
                wr.WriteLine();
                // Each name is written only when it is set, in the same order the parser assigns
                // them.
                if (CalDll != null)
                    write(wr, spaces, true, null, CalDll);
                if (DaqDll != null)
                    write(wr, spaces, true, null, DaqDll);
                if (PgmDll != null)
                    write(wr, spaces, true, null, PgmDll);
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_SEED_KEY(int startLine)
            : base(startLine)
        {
        }

        #endregion
        #region Properties

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public string CalDll
        {
            get => _calDll;
            set => _calDll = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public string DaqDll
        {
            get => _daqDll;
            set => _daqDll = value;
        }

        [XmlAttribute]
        [Category(nameof(Constants.CATData))]
        public string PgmDll
        {
            get => _pgmDll;
            set => _pgmDll = value;
        }

        #endregion
        #endregion

        #region Methods

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Names are assigned positionally, each only while tokens remain. A list with one
            // token sets only CalDll and leaves the other two null.
            if (startIndex < parameterList.Count)
                CalDll = parameterList[startIndex++];
            if (startIndex < parameterList.Count)
                DaqDll = parameterList[startIndex++];
            if (startIndex < parameterList.Count)
                PgmDll = parameterList[startIndex++];
            return true;
        }

        #endregion
    }
}
