/*
 * Represents an ASAP2 MODULE node and derives data from its children: memory ranges of
 * characteristics, initial memory segments, and XCP or CCP interface nodes. initModPar sets the
 * MOD_PAR, MOD_COMMON and VARIANT_CODING references during parsing, creating a default MOD_COMMON
 * child when none exists. createInitialMemorySegments and the XCP helpers read MOD_PAR through
 * that reference. Segments come first from MEMORY_SEGMENT and MEMORY_LAYOUT entries, then from CCP
 * pages, and lastly from characteristic addresses. Each source is used only if the earlier ones
 * gave no range.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.IO;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;
using bravelia.ASAP2.CCP;
using System.Linq;
using System.Xml.Serialization;
using bravelia.ASAP2.Properties;

namespace bravelia.ASAP2
{
    /// <summary>
    ///  MODULE keyword definition
    /// </summary>
    public sealed class A2LMODULE : A2LNAMEDNODE, IA2LDescription
    {
        #region Members

        private A2LMOD_PAR refModPar;
        private A2LMOD_COMMON refModCommon;
        private A2LVARIANT_CODING refVariantCoding;
        private string description;

        #endregion Members
        #region Constructor

        public A2LMODULE()
        {
            Type = A2LType.MODULE;
        }

        /// <summary>
        /// Copy constructor. Can be used for deep copy
        /// </summary>
        /// <param name="node"></param>
        public A2LMODULE(A2LMODULE node, A2LNODE parent) : base(node, parent)
        {
        }

        /// <summary>
        /// Writes the escaped description after a blank line. base.writeNode in finally still runs
        /// when that fails, before the WriterException propagates.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            { 
                var lineIndent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, lineIndent, true, null, escapeStr(Description));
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

        internal A2LMODULE(int startLine) : base(startLine)
        {
        }

        #endregion Constructor
        #region Properties

        [XmlAttribute]
        [Category("Data")]
		[Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        public A2LMOD_PAR RefModPar
        { get { return refModPar; } }

        public A2LMOD_COMMON RefModCommon
        { get { return refModCommon; } }

        public A2LVARIANT_CODING RefVariantCoding
        { get { return refVariantCoding; } }

        #endregion Properties
        #region Methods
        
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            Name = parameterList[startIndex];
            // The name is the first token and the description the second, unescaped here and
            // escaped again by writeNode; any further tokens are ignored.
            Description = parameterList[startIndex + 1].unescapeStr();
            return true;
        }

        public MemoryRangeList getMemoryRanges()
        {
            return getMemoryRanges(getNodeList<A2LRECORD_LAYOUT_REF>(false));
        }

        public static MemoryRangeList getMemoryRanges(List<A2LRECORD_LAYOUT_REF> characteristics)
        {
            // Sorts the given list in place by address, so a single pass only ever needs to
            // compare a record with the last range built.
            characteristics.Sort(sortByAddress);
            MemoryRangeList memRanges = new MemoryRangeList();
            for (int i = 0; i < characteristics.Count; i++)
            {
                var curRecord = characteristics[i];
                var curStart = curRecord.Address;
                var curNext = curStart + (uint)curRecord.getSize();
                if (memRanges.Count > 0)
                {
                    var lastMemRange = memRanges[memRanges.Count - 1];
                    // A record starting at or before the exclusive end of the last range is merged
                    // into it, so overlapping and touching records share one range. Example:
                    // records at 0x100 with size 4 and at 0x104 with size 2 give [0x100, 0x106). A
                    // record at 0x200 then starts a new range.
                    if (curStart <= lastMemRange.Next)
                    {
                        // Because the list is sorted, Min keeps the existing start; Max keeps the
                        // old end when a record lies fully inside the range.
                        lastMemRange.Start = Math.Min(curStart, lastMemRange.Start);
                        lastMemRange.Next = Math.Max(curNext, lastMemRange.Next);
                        continue;
                    }
                }
                memRanges.Add(new MemoryRange(curStart, curNext));
            }
            return memRanges;
        }

        public MemorySegmentList createInitialMemorySegments(bool excludeRAM)
        {
            // Maps each range's start address to its program type. A later entry with the same
            // start overwrites an earlier one, and the merge below looks up types by start.
            var memoryTypeDict = new Dictionary<uint, MEMORYPRG_TYPE>();
            var memoryRanges = new MemoryRangeList();

            var memSegments = RefModPar?.getNodeList<A2LMEMORY_SEGMENT>(false);
            if (memSegments != null)
            {
                foreach (var ms in memSegments)
                {
                    // Zero-size entries are skipped. With excludeRAM, DATA segments in RAM or
                    // REGISTER memory are left out as well.
                    if (ms.Size == 0) continue;

                    if (excludeRAM && ms.PrgType == MEMORYPRG_TYPE.DATA)
                    {
                        switch (ms.MemoryType)
                        {
                            case MEMORY_TYPE.RAM: 
                            case MEMORY_TYPE.REGISTER: continue;
                        }
                    }

                    memoryTypeDict[ms.Address] = ms.PrgType;
                    memoryRanges.Add(new MemoryRange(ms.Address, ms.Address + ms.Size));
                }
            }

            var memLayouts = RefModPar?.getNodeList<A2LMEMORY_LAYOUT>(false);
            if (memLayouts != null)
            {
                foreach (var ml in memLayouts)
                {
                    if (ml.Size == 0) continue;

                    memoryTypeDict[ml.Address] = convPrgType(ml.PrgType);
                    memoryRanges.Add(new MemoryRange(ml.Address, ml.Address + ml.Size));
                }
            }

            // CCP DEFINED_PAGES inside IF_DATA nodes are used only when MOD_PAR gave no usable
            // range. Zero-length pages are skipped, and so are pages with the RAM flag when
            // excludeRAM is set.
            if (memoryRanges.Count == 0)
            {
                var nodesToRemove = new List<A2LNODE>(
                    getNodeList<A2LIF_DATA>(false).ToArray());
                foreach (var ifData in nodesToRemove)
                {
                    var ccpNodes = ifData.enumChildNodes<CCP.A2LCCP_DEFINED_PAGES>();
                    foreach (var ccpPage in ccpNodes)
                    {
                        if (ccpPage.Length == 0) continue;
                        if (excludeRAM && ((ccpPage.PageType & CCP_MEMORY_PAGE_TYPE.RAM) > 0))
                            continue;
                        memoryTypeDict[ccpPage.Address] = convPrgType(ccpPage.PageType);
                        memoryRanges.Add(new MemoryRange(ccpPage.Address, ccpPage.Address + ccpPage.Length));
                    }
                }
            }

            memoryRanges.Sort((x, y) => x.Start.CompareTo(y.Start));
            // Walks backwards so RemoveAt(i) only shifts ranges already handled. A grown r0
            // becomes r1 in the next pass, so chains of neighbours collapse into one range.
            for (var i = memoryRanges.Count - 1; i >= 1; i--)
            {
                var r1 = memoryRanges[i];
                var r0 = memoryRanges[i - 1];
                // Neighbours merge only if they overlap or touch and have the same program type.
                // r0 keeps its start, so its dictionary entry stays valid. Example:
                // [0x1000,0x2000) CODE and [0x1800,0x3000) CODE become [0x1000,0x3000), while a
                // touching DATA range stays separate.
                if (r0.Next >= r1.Start && memoryTypeDict[r0.Start] == memoryTypeDict[r1.Start])
                {
                    r0.Start = Math.Min(r0.Start, r1.Start);
                    r0.Next = Math.Max(r0.Next, r1.Next);
                    memoryRanges.RemoveAt(i);
                }
            }

            // The last fallback takes ranges from the EPK string at its address and from every
            // characteristic in the project's CharDict. It also adds each address of a variant
            // coding criterion, sized by the characteristic with the same name. None of these
            // ranges get a type entry.
            if (memoryRanges.Count == 0)
            {
                if (!string.IsNullOrEmpty(RefModPar?.EPK))
                {
                    memoryRanges.Add(new MemoryRange(RefModPar.EPKAddress, RefModPar.EPKAddress + (uint)RefModPar.EPK.Length));
                }

                var prj = getParent<A2LPROJECT>();
                foreach (var recordRef in prj.CharDict.Values)
                {
                    memoryRanges.Add(new MemoryRange(recordRef.Address, (uint)(recordRef.Address + recordRef.getSize())));
                }

                var variantCodings = RefVariantCoding;
                if (variantCodings != null)
                {
                    foreach (var criterion in variantCodings.enumChildNodes<A2LVAR_CHARACTERISTIC>())
                    {
                        if (prj.CharDict.TryGetValue(criterion.Name, out A2LRECORD_LAYOUT_REF recordRef))
                        {
                            var variantSize = recordRef.getSize();
                            var addressListNode = criterion.getNode<A2LVAR_ADDRESS>(false);
                            if (addressListNode != null)
                            {
                                foreach (var curAddress in addressListNode.Addresses)
                                {
                                    memoryRanges.Add(new MemoryRange(curAddress, (uint)(curAddress + variantSize)));
                                }
                            }
                        }
                    }
                }

                // These ranges are added unsorted and unmerged before reduce(8, 0) is applied to
                // the list.
                memoryRanges.reduce(8, 0);
            }

            // Null rather than an empty list signals that no source gave any memory.
            if (memoryRanges.Count == 0) return null;

            var segmentList = new List<MemorySegment>();
            foreach (var memoryRange in memoryRanges)
            {
                // Ranges without a recorded type leave TryGetValue's default enum value, and
                // UNKNOWN is reported as DATA. The segment size is the exclusive end minus the
                // start.
                memoryTypeDict.TryGetValue(memoryRange.Start, out MEMORYPRG_TYPE memoryType);
                var prgType = (memoryType == MEMORYPRG_TYPE.UNKNOWN) ? MEMORYPRG_TYPE.DATA : memoryType;
                segmentList.Add(new MemorySegment(memoryRange.Start, memoryRange.Next - memoryRange.Start, prgType));
            }
            return new MemorySegmentList(segmentList);
        }

        /// <summary>
        /// Any PRG_TYPE other than the three listed throws NotSupportedException, which propagates
        /// out of createInitialMemorySegments.
        /// </summary>
        static MEMORYPRG_TYPE convPrgType(PRG_TYPE prgType)
        {
            switch (prgType)
            {
                case PRG_TYPE.PRG_CODE: return MEMORYPRG_TYPE.CODE;
                case PRG_TYPE.PRG_DATA: return MEMORYPRG_TYPE.DATA;
                case PRG_TYPE.PRG_RESERVED: return MEMORYPRG_TYPE.RESERVED;
                default: throw new NotSupportedException(prgType.ToString());
            }
        }

        /// <summary>
        /// A page with the ROM flag counts as CODE even if other flags are set; every other page is
        /// DATA.
        /// </summary>
        static MEMORYPRG_TYPE convPrgType(CCP_MEMORY_PAGE_TYPE pageType)
        {
            if ((pageType & CCP_MEMORY_PAGE_TYPE.ROM) > 0)
                return MEMORYPRG_TYPE.CODE;
            return MEMORYPRG_TYPE.DATA;
        }

        public IList<XCP.A2LXCP_MEDIA> getXCPInterfaces()
        {
            // Takes every IF_DATA whose name starts with XCP and flattens their XCP_MEDIA children
            // into one list.
            return getNodeList<A2LIF_DATA>(false).Where(x => x.Name.StartsWith("XCP"))
                .SelectMany(x => x.getNodeList<A2LXCP_MEDIA>(false)).ToList();
        }

		[Obsolete("This is the legacy method, use the getXCPInterfaces method")]
        public bool getXCPSettings(
            ref List<XCP.A2LXCP_MEDIA> xcpMediaList,
            out XCP.A2LXCP_PROTOCOL_LAYER xcpProtocolLayer,
            out XCP.A2LXCP_CHECKSUM xcpChecksum,
            out XCP.A2LXCP_PAG xcpPAG,
            out XCP.A2LXCP_DAQ xcpDAQ,
            out XCP.A2LXCP_PGM xcpPGM)
        {
            xcpProtocolLayer = null;
            xcpPAG = null;
            xcpDAQ = null;
            xcpPGM = null;
            // Only the first IF_DATA holding a PROTOCOL_LAYER supplies PAG, DAQ, PGM and the media
            // appended to the caller's list; later ones are not read.
            foreach (var ifData in getNodeList<A2LIF_DATA>(false))
            {
                xcpProtocolLayer = ifData.getNode<XCP.A2LXCP_PROTOCOL_LAYER>(false);
                if (xcpProtocolLayer != null)
                {
                    xcpPAG = ifData.getNode<XCP.A2LXCP_PAG>(false);
                    xcpDAQ = ifData.getNode<XCP.A2LXCP_DAQ>(false);
                    xcpPGM = ifData.getNode<XCP.A2LXCP_PGM>(false);
                    xcpMediaList.AddRange(ifData.getNodeList<XCP.A2LXCP_MEDIA>(false));
                    break;
                }
            }
            xcpChecksum = null;
            // The checksum comes from the XCP_SEGMENT under MOD_PAR rather than from the IF_DATA
            // found above. It stays null when there is no MOD_PAR.
            var segment = RefModPar?.getNode<XCP.A2LXCP_SEGMENT>(true);
            if (segment != null)
            {
                xcpChecksum = segment.getNode<XCP.A2LXCP_CHECKSUM>(true);
            }
            // The count also includes entries that were already in the list before the call.
            return xcpMediaList != null && xcpMediaList.Count > 0 && xcpProtocolLayer != null;
        }

        /// <summary>
        /// Returns the first CCP interface or null if no CCP interface exists
        /// </summary>
        /// <returns></returns>
        public A2LCCP_TP_BLOB getCCPInterface()
        {
            A2LCCP_TP_BLOB tpBlob = null;
            foreach (var ifData in getNodeList<A2LIF_DATA>(false))
            {
                // The assignment inside the test stops the loop at the first IF_DATA that has a
                // TP_BLOB.
                if ((tpBlob = ifData.getNode<A2LCCP_TP_BLOB>(false)) != null)
                    break;
            }
            return tpBlob;
        }

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }

        /// <summary>
        /// Called with the nodes found while parsing. Without a MOD_PAR it only posts a warning and
        /// leaves RefModPar null, which the memory and XCP helpers reach through null-conditional
        /// access.
        /// </summary>
        internal void initModPar(
            A2LParser parser, 
            A2LMOD_PAR modParBO, 
            A2LMOD_COMMON modCommonBO,
            A2LVARIANT_CODING variantCodingBO)
        {
            refModPar = modParBO;
            if (refModPar == null)
            {
                parser.onParserMessage(
                    new ParserEventArgs(
                        this,
                        MessageType.Warning,
                        string.Format(Resources.strPrjMissingModPar, bravelia.Helpers.Extensions.AppName)));
            }
            refVariantCoding = variantCodingBO;

            refModCommon = modCommonBO;
            // When there is no MOD_COMMON, a default is created with its byte order taken from the
            // application settings. It is added as a child and reported as info, so RefModCommon
            // is non-null after this call.
            if (refModCommon == null)
            {
                refModCommon = A2LMOD_COMMON.createDefault(Settings.Default.ModCommonBO);
                addChild(refModCommon, true);
                parser.onParserMessage(
                    new ParserEventArgs(
                        refModCommon,
                        MessageType.Info,
                        string.Format(Resources.strModCommonCreated, Settings.Default.ModCommonBO)));
            }
        }

        #endregion
    }
}
