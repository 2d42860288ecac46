/*
 * Extracts global and static variables from the DWARF debug information of an ELF file, and for
 * one named variable also its address and the bytes stored there, read as text. Analyze finds the
 * debug sections, copies the whole file into one MemoryStream, and every later step seeks inside
 * that stream by absolute file offset. GetAbbreviations2 builds the abbreviation tables first.
 * exploreCUs then reads every unit header and walks each unit's DIE tree through
 * eddieDieAttributes, whose tag handlers follow type references down to base, pointer and
 * enumeration types, where AddDie records one entry with its dotted, indexed name, address and
 * size. The entries are filtered, matched to functions and returned as an ElfObjectType_ECT array,
 * and all per-call collections are then dropped.
 */
using TALDARIO.ELF;
using TALDARIO.ELF.Sections;
using ECTSCUILibraryAC;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace TALDARIO.ELF {
    /**
     * Dwarf analyzer
     **/
    public class Dwarf_analyzer {
        /// <summary>
        /// Index of the unit whose DIEs are being walked. Both passes of exploreCUs advance it once
        /// per unit header, and the leaf handlers use it as an index into _UnitInfo to fill
        /// moduleName and UnitIndex.
        /// </summary>
        private int unitDepth;
        /// <summary>
        /// Position, in the current unit's unitDependentDies, of the function enclosing the DIEs
        /// now being read, or -1 when there is none. ReadSubprogram sets it. It is reset at each
        /// unit start, after a function's children, and at once for a childless function.
        /// </summary>
        private int unit_module;
        /// <summary>
        /// Inclusive address windows. With _useIncludedAddressRangesList set, an entry is kept only
        /// if its whole span fits inside one of them.
        /// </summary>
        private List<AddressRange> includedAddressesRange;
        private readonly bool _useIncludedAddressRangesList;
        /// <summary>
        /// Names starting with any of these prefixes are dropped in ReadVariable and in
        /// updListOfVarArrays_IfIsSymbolicArray.
        /// </summary>
        private List<string> _excludedPrefixesList;
        /// <summary>
        /// Length of the in-memory copy of the file. GetStringValue stops reading at it, and
        /// ReadVariable rejects type references that point beyond it.
        /// </summary>
        private long _ELFLength;
        /// <summary>
        /// Scratch buffer for GetStringValue. It is reused across calls and doubled whenever a
        /// string fills it.
        /// </summary>
        private byte[] _auxNameArray;
        /// <summary>
        /// Cache from a stream position to the index of the unit that contains it. GetUnitInfo
        /// fills it, and Analyze creates it anew for each call.
        /// </summary>
        private Dictionary<long, int> unit_GetUnitIndexFromDieAddress;
        /// <summary>
        /// Counter for NextPlaceholder. It is never reset, so each array type read by this instance
        /// gets a distinct placeholder.
        /// </summary>
        private int _placeholderCounter;
        /// <summary>
        /// Index in _DiesInfo of the first accepted entry whose name equals _varName, or -1 while
        /// none has been found; Analyze reads the variable's address from it.
        /// </summary>
        private int _dieIndex;
        private string _varName;
        /// <summary>
        /// Maximum number of bytes Analyze reads as the value of _varName; -1 means read until a
        /// control byte. Only updListOfVarArrays_IfIsSymbolicArray sets it, to the total byte size
        /// of a matching array.
        /// </summary>
        private int _varValueLength;
        /// <summary>
        /// Entries collected for the current Analyze call. Every entry is added through AddDie;
        /// later passes adjust addresses, remove templates and mark entries unlisted.
        /// </summary>
        private List<DieInfo> _DiesInfo;
        /// <summary>
        /// Upper bound on _DiesInfo.Count. Its starting value 0 means no limit; AddDie sets it to
        /// the current count once an Add throws.
        /// </summary>
        private int _maxDiesCount;
        /// <summary>
        /// A second entry list, handled alongside _DiesInfo in ReadMember, exploreCUs and Analyze.
        /// In the returned array its entries come after those of _DiesInfo of the same kind.
        /// </summary>
        private List<DieInfo> _globalDiesInfo;
        /// <summary>
        /// Headers of all units in .debug_info in file order, so a unit's position in this list
        /// equals its UnitIndex.
        /// </summary>
        private List<UnitInfo> _UnitInfo;
        /// <summary>
        /// Abbreviation tables keyed by their byte offset from the start of .debug_abbrev, which is
        /// the same value a unit header stores as AbbrevOffset.
        /// </summary>
        private Dictionary<long, AbbreviationInfo> _AbbreviationEntries;
        /// <summary>
        /// Address size from the most recently read unit header. It sizes DW_FORM_addr values,
        /// location list bounds and pointer entries.
        /// </summary>
        private uint _addressSize;
        private string _FileName;
        private IELF _elf;
        /// <summary>
        /// File offset and size of each debug section, set by the section scan in Analyze. A size
        /// of 0 means the section was not found.
        /// </summary>
        private TempSectionInfo _debug_abbrev_section;
        private TempSectionInfo _debug_info_section;
        private TempSectionInfo _debug_info_section_copy;
        private TempSectionInfo _debug_str_section;
        private TempSectionInfo _debug_loc_section;
        private TempSectionInfo _debug_section;

        /// <summary>
        /// Returns the next byte. At the end of the stream ReadByte returns -1, which the cast
        /// turns into 255.
        /// </summary>
        public byte Assignement_byte(MemoryStream reader) {
            byte o = (byte)reader.ReadByte();
            return o;
        }

        /// <summary>
        /// Reads len bytes as an unsigned integer in the file's byte order. For an LSB file the
        /// bytes are reversed first, so src[0] is always the most significant byte, and each byte
        /// is then shifted into place. For example, len 3 with stored bytes 01 02 03 in an LSB file
        /// becomes 03 02 01 and gives 0x030201.
        /// </summary>
        public ulong EndianessAwareAssignement_UIntX(MemoryStream reader, int len) {
            var src = new byte[len];
            reader.Read(src, 0, len);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                Array.Reverse(src);
            }

            ulong o = 0;
            for (int i = 0; i < len; i++) {
                o |= (UInt32)(src[i] << (len - (i + 1)) * 8);
            }

            return o;
        }

        /// <summary>
        /// BitConverter reads in host byte order, so the bytes are handed to it as stored for an
        /// LSB file and reversed for any other. If fewer than 8 bytes remain, Read fills only part
        /// of the array and the rest stays zero.
        /// </summary>
        public UInt64 EndianessAwareAssignement_UInt64(MemoryStream reader) {
            byte[] o = new byte[8];
            reader.Read(o, 0, 8);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                return BitConverter.ToUInt64(o, 0);
            } else {
                Array.Reverse(o);
                return BitConverter.ToUInt64(o, 0);
            }
        }

        /// <summary>
        /// Same scheme for 4 bytes. An MSB file storing 12 34 56 78 is reversed to 78 56 34 12,
        /// which a little-endian host reads as 0x12345678.
        /// </summary>
        public UInt32 EndianessAwareAssignement_UInt32(MemoryStream reader) {
            byte[] o = new byte[4];
            reader.Read(o, 0, 4);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                return BitConverter.ToUInt32(o, 0);
            } else {
                Array.Reverse(o);
                return BitConverter.ToUInt32(o, 0);
            }
        }

        /// <summary>
        /// Same scheme for 2 bytes. For an MSB file, stored 12 34 becomes 34 12 before conversion.
        /// </summary>
        public UInt16 EndianessAwareAssignement_UInt16(MemoryStream reader) {
            byte[] o = new byte[2];
            reader.Read(o, 0, 2);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                return BitConverter.ToUInt16(o, 0);
            } else {
                Array.Reverse(o);
                return BitConverter.ToUInt16(o, 0);
            }
        }

        /// <summary>
        /// Signed variants follow the same byte handling; the sign comes from the top bit of the
        /// value once it is in host order.
        /// </summary>
        public Int64 EndianessAwareAssignement_Int64(MemoryStream reader) {
            byte[] o = new byte[8];
            reader.Read(o, 0, 8);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                return BitConverter.ToInt64(o, 0);
            } else {
                Array.Reverse(o);
                return BitConverter.ToInt64(o, 0);
            }
        }

        public Int32 EndianessAwareAssignement_Int32(MemoryStream reader) {
            byte[] o = new byte[4];
            reader.Read(o, 0, 4);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                return BitConverter.ToInt32(o, 0);
            } else {
                Array.Reverse(o);
                return BitConverter.ToInt32(o, 0);
            }
        }

        public Int16 EndianessAwareAssignement_Int16(MemoryStream reader) {
            byte[] o = new byte[2];
            reader.Read(o, 0, 2);
            if (_elf.Endianess == TorriRix.ECTSharedEnumAndTypes.Endian_ECT.LSB) {
                return BitConverter.ToInt16(o, 0);
            } else {
                Array.Reverse(o);
                return BitConverter.ToInt16(o, 0);
            }
        }

        /// <summary>
        /// Header of one unit in .debug_info. UnitOffset is the absolute position of the unit's
        /// length field, and UnitLength excludes those 4 bytes, so the unit ends at UnitOffset +
        /// UnitLength + 4. Because this is a struct, a changed name only takes effect once the copy
        /// is written back into _UnitInfo. unitDependentDies is a shared list reference, so an Add
        /// through any copy reaches the stored unit.
        /// </summary>
        private struct UnitInfo {
            public int UnitIndex;
            public Int64 UnitOffset;
            public UInt32 UnitLength;
            public UInt16 Version;
            public UInt32 AbbrevOffset;
            public byte AddressSize;

            public string name;
            /// <summary>
            /// Named functions of this unit with a known declaration file and line, in reading
            /// order. Static variables are matched against them by decl_file and decl_line.
            /// </summary>
            public List<DieInfo> unitDependentDies;
        }

        /// <summary>
        /// One abbreviation table, mapping an abbreviation code to its entry. A missing code yields
        /// a default entry whose dictionary is null, and callers test that null instead of the
        /// TryGetValue result.
        /// </summary>
        private struct AbbreviationInfo {
            public Dictionary<UInt32, AbbreviationAttributes> abbrevDef;
        }

        /// <summary>
        /// One abbreviation entry. The dictionary maps attribute name to form. Vendor attributes
        /// repeated within an entry are stored under substitute keys from 16384 up, so each repeat
        /// keeps its own form.
        /// </summary>
        private struct AbbreviationAttributes {
            public UInt32 declarationTag;
            public bool hasChildren;
            public Dictionary<UInt32, UInt32> attributeNamesAttributeFormsDictionary;
        }

        /// <summary>
        /// Inclusive address window; endAddress is the last byte allowed.
        /// </summary>
        public struct AddressRange {
            public uint startAddress;
            public uint endAddress;
        }

        /// <summary>
        /// Result of resolving an attribute to an address or a stream position; Value is only
        /// meaningful when IsValid is true. New instances start valid, and readers clear IsValid on
        /// forms or opcodes they cannot resolve.
        /// </summary>
        private class AddressResult {
            public long Value;
            public bool IsValid;

            public AddressResult() {
                Value = 0;
                IsValid = true;
            }
        }

        /// <summary>
        /// Same shape as AddressResult, used for the byte offset of a structure member.
        /// </summary>
        private class ValueResult {
            public long Value;
            public bool IsValid;

            public ValueResult() {
                Value = 0;
                IsValid = true;
            }
        }

        /// <summary>
        /// Everything gathered for one listed entry while a type chain is walked. The struct is
        /// copied as it is passed down, and only leaf handlers store it, so each stored entry keeps
        /// the name, address and flags its own path had built by then.
        /// </summary>
        private struct DieInfo {
            public TorriRix.ECTSharedEnumAndTypes.ElfObjectType_ECT elfobjecttype;
            public int UnitIndex;
            /// <summary>
            /// One element count per array dimension, outermost first, appended by ReadSubrange.
            /// </summary>
            public UInt32[] varArraySizes;
            public UInt32 ordering;
            /// <summary>
            /// declFile and declLine pair a static variable with the function in unitDependentDies
            /// that has the same values; -1 means the attribute was not given.
            /// </summary>
            public Int32 declFile;
            public Int32 declLine;
            public Int32 inlineValue;
            /// <summary>
            /// Cleared by the post-passes in exploreCUs to keep an entry out of the returned array
            /// without removing it, so stored indices stay valid.
            /// </summary>
            public bool isListed;

            /// <summary>
            /// Puts the entry into its neutral state. flagStatic starts at 1, so a variable without
            /// DW_AT_external is treated as static. Array.Resize on a null array creates an empty
            /// one, so this also works on a default(DieInfo) whose array is null.
            /// </summary>
            public void Reset() {
                this.elfobjecttype.DaDll.Name = "";
                this.elfobjecttype.DaDll.Address = 0;
                this.elfobjecttype.DaDll.byteSize = 0;
                this.elfobjecttype.DaDll.bitOffset = 0;
                this.elfobjecttype.DaDll.bitSize = 0;
                this.elfobjecttype.DaDll.flagBitValue = 0;
                this.elfobjecttype.DaDll.flagELFVarType = 0;
                this.elfobjecttype.DaDll.flagStatic = 1;
                this.elfobjecttype.DaDll.moduleName = "";
                this.elfobjecttype.DaDll.functionName = "";
                this.elfobjecttype.MyCleanName = "";
                this.elfobjecttype.AddressIsValid = false;
                this.elfobjecttype.StructuredVarArray = false;

                this.UnitIndex = 0;
                Array.Resize(ref this.varArraySizes, 0);
                this.ordering = 1;
                this.declFile = -1;
                this.declLine = -1;
                this.inlineValue = 0;
                this.isListed = true;
            }
        }

        /// <summary>
        /// File offset and size of one section, as given by the section headers.
        /// </summary>
        private struct TempSectionInfo {
            public long SectionOffset;
            public long SectionSize;

            public void Reset() {
                this.SectionOffset = 0;
                this.SectionSize = 0;
            }
        }

        /**
         * Constructor
         **/
        public Dwarf_analyzer(string _FileName_in, IELF _v_in, List<string> ExcludedPrefixesList_in, bool useIncludedAddressRangesList_in, List<AddressRange> IncludedAddressRangesList_in) {
            // Initial capacity only; GetStringValue doubles the buffer whenever a string is
            // longer.
            _auxNameArray = new byte[2000];

            _FileName = _FileName_in;
            _elf = _v_in;

            // The exclusion list and the range settings are kept for ReadVariable and
            // updListOfVarArrays_IfIsSymbolicArray; all other collections are built during
            // Analyze.
            _excludedPrefixesList = ExcludedPrefixesList_in;
            _useIncludedAddressRangesList = useIncludedAddressRangesList_in;
            includedAddressesRange = IncludedAddressRangesList_in;
            _DiesInfo?.Clear();
            _globalDiesInfo?.Clear();
            if (_UnitInfo != null) {
                foreach (UnitInfo unitInfo in _UnitInfo) {
                    unitInfo.unitDependentDies.Clear();
                }

                _UnitInfo.Clear();
            }

            if (_AbbreviationEntries != null) {
                foreach (KeyValuePair<long, AbbreviationInfo> p in _AbbreviationEntries) {
                    Dictionary<UInt32, AbbreviationAttributes> a = p.Value.abbrevDef;
                    foreach (KeyValuePair<uint, AbbreviationAttributes> p1 in a) {
                        p1.Value.attributeNamesAttributeFormsDictionary.Clear();
                    }

                    a.Clear();
                }

                _AbbreviationEntries.Clear();
            }

            var syms = ((ISymbolTable)_v_in.GetSection(".symtab")).Entries.Where(x => x.Type == TALDARIO.ELF.Sections.SymbolType.Object);
        }

        /**
         * Analyze
         **/
        public Consts.DWARF_ANALYSIS_RESULTCODE Analyze(string NomeVariabile, ref long Indirizzovariabile, ref string ValoreVariabile, ref string errordetail, ref TorriRix.ECTSharedEnumAndTypes.ElfObjectType_ECT[] ELFItem, bool showProgress = true) {
            var sw = new System.Diagnostics.Stopwatch();
            sw.Start();
            // The progress form exists only when showProgress is set. Both the file-copy failure
            // path and the normal end close and dispose it.
            CircularProgressForm cpf = null;
            if (showProgress) {
                cpf = new CircularProgressForm();
                cpf.SetMaximum(100);
                cpf.SetValue(0);
                cpf.Show();
            }

            // Outputs are reset first, so a failure leaves address 0 and empty strings. result
            // stays UNHANDLED_ERROR unless a later step overwrites it.
            this._varName = NomeVariabile;
            Indirizzovariabile = 0;
            ValoreVariabile = "";
            errordetail = "";

            var result = Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR;

            System.Collections.IEnumerator sectionEnumerator = this._elf.Sections.GetEnumerator();

            // These struct fields keep their values from a previous call, so they are reset before
            // the scan; otherwise a section missing from this file would keep an old offset.
            _debug_abbrev_section.Reset();
            _debug_info_section.Reset();
            _debug_info_section_copy.Reset();
            _debug_str_section.Reset();
            _debug_loc_section.Reset();
            _debug_section.Reset();
            while (sectionEnumerator.MoveNext()) {
                ISection section = (ISection)sectionEnumerator.Current;

                // Each wanted section is matched by exact name. If a name occurs twice, the later
                // section wins.
                if (section.Name.Equals(".debug_abbrev")) {
                    this._debug_abbrev_section.SectionOffset = section.SectionOffset;
                    this._debug_abbrev_section.SectionSize = section.SectionSize;
                }

                if (section.Name.Equals(".debug_info")) {
                    this._debug_info_section.SectionOffset = section.SectionOffset;
                    this._debug_info_section.SectionSize = section.SectionSize;
                    this._debug_info_section_copy.SectionOffset = section.SectionOffset;
                    this._debug_info_section_copy.SectionSize = section.SectionSize;

                    // Publish the start of .debug_info
                    _UnitInfo_GetUnitIndexFromAddress.globalDwarfInfoSectionLocationStart = this._debug_info_section.SectionOffset;
                }

                if (section.Name.Equals(".debug_str")) {
                    this._debug_str_section.SectionOffset = section.SectionOffset;
                    this._debug_str_section.SectionSize = section.SectionSize;
                }

                if (section.Name.Equals(".debug_loc")) {
                    this._debug_loc_section.SectionOffset = section.SectionOffset;
                    this._debug_loc_section.SectionSize = section.SectionSize;
                }

                if (section.Name == ".debug") {
                    this._debug_section.SectionOffset = section.SectionOffset;
                    this._debug_section.SectionSize = section.SectionSize;
                }
            }

            // Only .debug_abbrev and .debug_info must be non-empty; the other sections are
            // optional at this point.
            if ((this._debug_abbrev_section.SectionSize > 0L) && (this._debug_info_section.SectionSize > 0L)) {
                // The whole file is copied into memory because DIE references, strings and
                // location lists are reached by seeking to absolute file offsets. If the copy
                // fails, the progress form is closed and the exception is rethrown to the caller.
                var buffer = new MemoryStream();
                try {
                    using (var fileStream = File.Open(this._FileName, FileMode.Open, FileAccess.Read, FileShare.Read)) {
                        fileStream.CopyTo(buffer);
                    }
                } catch {
                    if (cpf != null) {
                        cpf.Close();
                        cpf.Dispose();
                    }

                    throw;
                }

                using (buffer) {
                    try {
                        // The position-to-unit cache is rebuilt for each call, because positions
                        // cached for another file would map to the wrong units.
                        unit_GetUnitIndexFromDieAddress = new Dictionary<long, int>();
                        this._ELFLength = buffer.Length;
                        // Abbreviations must be parsed before any DIE is read, since each DIE
                        // starts with a code that only has meaning through its unit's table.
                        result = GetAbbreviations2(buffer, ref errordetail);
                        if (result == Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS) {
                            // Both start at -1; exploreCUs and
                            // updListOfVarArrays_IfIsSymbolicArray set them when they meet
                            // _varName.
                            this._dieIndex = -1;
                            this._varValueLength = -1;
                            result = exploreCUs(buffer, cpf, ref errordetail);
                            if (result == Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS) {
                                // Runs only when the named variable was found. Its address is cast
                                // to uint, and the loaded section containing that address locates
                                // the bytes in the file.
                                if (this._dieIndex >= 0) {
                                    Indirizzovariabile = (uint)this._DiesInfo[this._dieIndex].elfobjecttype.DaDll.Address;
                                    sectionEnumerator.Reset();
                                    int index = 0;
                                    while (sectionEnumerator.MoveNext()) {
                                        ISection section = (ISection)sectionEnumerator.Current;
                                        // Both bounds and varAddress add SectionOffset, so the
                                        // test is equivalent to LoadAddress <= address <=
                                        // LoadAddress + Size - 1. The file position is then
                                        // SectionOffset + (address - LoadAddress). For example,
                                        // load 0x1000, offset 0x200, size 0x100 and address 0x1010
                                        // pass the test and give position 0x210.
                                        if (section.Type == SectionType.ProgBits && section.SectionSize > 0) {
                                            long sectionFileOffset = (long)section.SectionLoadAddress + section.SectionOffset;
                                            long sectionEndFileAddress = (long)section.SectionLoadAddress + section.SectionOffset + section.SectionSize - 1;
                                            long varAddress = Indirizzovariabile + section.SectionOffset;
                                            if ((varAddress >= sectionFileOffset) && (varAddress <= sectionEndFileAddress)) {
                                                long spos = section.SectionOffset + (Indirizzovariabile - (long)section.SectionLoadAddress);
                                                // SeekTo refuses a position outside 0 to
                                                // int.MaxValue, which leaves the value empty.
                                                if (!SeekTo(buffer, spos)) {
                                                    break;
                                                }

                                                // With _varValueLength at -1 the read continues
                                                // until a byte below 32. For a matched array it is
                                                // limited to the array's byte size.
                                                ValoreVariabile = this.GetStringValue(buffer, this._varValueLength);
                                                break;
                                            }
                                        }

                                        index++;
                                    }
                                }

                                // The array is first sized to the total count of both lists. A DIE
                                // has a single flagStatic value, so it can pass at most one of the
                                // four loops below, and the final resize trims the unused tail.
                                Array.Resize(ref ELFItem, this._globalDiesInfo.Count + this._DiesInfo.Count);
                                int elfItem_idx = -1;
                                Dictionary<string, long> hash = new Dictionary<string, long>();
                                hash.Clear();
                                // Externally visible entries (flagStatic 0) come first, from
                                // _DiesInfo and then _globalDiesInfo. A name already taken is
                                // skipped, so the first entry with a given name wins. functionName
                                // is cleared, and MyCleanName holds the plain name.
                                for (int i = 0; i < this._DiesInfo.Count; i++) {
                                    if (this._DiesInfo[i].elfobjecttype.DaDll.flagStatic == 0 && this._DiesInfo[i].isListed && !hash.ContainsKey(this._DiesInfo[i].elfobjecttype.DaDll.Name)) {
                                        elfItem_idx++;
                                        ELFItem[elfItem_idx] = this._DiesInfo[i].elfobjecttype;
                                        ELFItem[elfItem_idx].DaDll.functionName = "";
                                        ELFItem[elfItem_idx].MyCleanName = this._DiesInfo[i].elfobjecttype.DaDll.Name;
                                        hash.Add(this._DiesInfo[i].elfobjecttype.DaDll.Name, 0);
                                    }
                                }

                                for (int i = 0; i < this._globalDiesInfo.Count; i++) {
                                    if (this._globalDiesInfo[i].elfobjecttype.DaDll.flagStatic == 0 && this._globalDiesInfo[i].isListed && !hash.ContainsKey(this._globalDiesInfo[i].elfobjecttype.DaDll.Name)) {
                                        elfItem_idx++;
                                        ELFItem[elfItem_idx] = this._globalDiesInfo[i].elfobjecttype;
                                        ELFItem[elfItem_idx].DaDll.functionName = "";
                                        ELFItem[elfItem_idx].MyCleanName = this._globalDiesInfo[i].elfobjecttype.DaDll.Name;
                                        hash.Add(this._globalDiesInfo[i].elfobjecttype.DaDll.Name, 0);
                                    }
                                }

                                // Static entries are renamed STATIC_unit.function.name, leaving
                                // out any part that is empty. For example, variable cnt in
                                // function tick of unit main_c becomes STATIC_main_c.tick.cnt.
                                // MyCleanName keeps cnt, and the same hash stops a second entry
                                // with the same composed name.
                                for (int i = 0; i < this._DiesInfo.Count; i++) {
                                    if (this._DiesInfo[i].elfobjecttype.DaDll.flagStatic == 1 && this._DiesInfo[i].isListed) {
                                        StringBuilder s = new StringBuilder();
                                        s.Append("STATIC_");
                                        if (_UnitInfo[this._DiesInfo[i].UnitIndex].name != "") {
                                            s.Append(_UnitInfo[this._DiesInfo[i].UnitIndex].name);
                                            s.Append(".");
                                        }

                                        if (this._DiesInfo[i].elfobjecttype.DaDll.functionName != "") {
                                            s.Append(this._DiesInfo[i].elfobjecttype.DaDll.functionName);
                                            s.Append(".");
                                        }

                                        s.Append(this._DiesInfo[i].elfobjecttype.DaDll.Name);

                                        if (!hash.ContainsKey(s.ToString())) {
                                            elfItem_idx++;
                                            ELFItem[elfItem_idx] = this._DiesInfo[i].elfobjecttype;
                                            ELFItem[elfItem_idx].MyCleanName = this._DiesInfo[i].elfobjecttype.DaDll.Name;
                                            ELFItem[elfItem_idx].DaDll.Name = s.ToString();
                                            hash.Add(s.ToString(), 0);
                                        }
                                    }
                                }

                                // Static entries of _globalDiesInfo get the same composed names
                                // and share the hash, so a name already taken by _DiesInfo is not
                                // repeated.
                                for (int i = 0; i < this._globalDiesInfo.Count; i++) {
                                    if (this._globalDiesInfo[i].elfobjecttype.DaDll.flagStatic == 1 && this._globalDiesInfo[i].isListed) {
                                        StringBuilder s = new StringBuilder();
                                        s.Append("STATIC_");
                                        if (_UnitInfo[this._globalDiesInfo[i].UnitIndex].name != "") {
                                            s.Append(_UnitInfo[this._globalDiesInfo[i].UnitIndex].name);
                                            s.Append(".");
                                        }

                                        if (this._globalDiesInfo[i].elfobjecttype.DaDll.functionName != "") {
                                            s.Append(this._globalDiesInfo[i].elfobjecttype.DaDll.functionName);
                                            s.Append(".");
                                        }

                                        s.Append(this._globalDiesInfo[i].elfobjecttype.DaDll.Name);

                                        if (!hash.ContainsKey(s.ToString())) {
                                            elfItem_idx++;
                                            ELFItem[elfItem_idx] = this._globalDiesInfo[i].elfobjecttype;
                                            ELFItem[elfItem_idx].MyCleanName = this._globalDiesInfo[i].elfobjecttype.DaDll.Name;
                                            ELFItem[elfItem_idx].DaDll.Name = s.ToString();
                                            hash.Add(s.ToString(), 0);
                                        }
                                    }
                                }

                                // elfItem_idx is the last filled slot, so the array ends with
                                // exactly the accepted entries; with none accepted it becomes
                                // empty.
                                Array.Resize(ref ELFItem, elfItem_idx + 1);
                            }
                        }
                    } catch (Exception e) {
                        // Any exception during parsing is reported as UNHANDLED_ERROR with its
                        // message, and the cleanup below still runs.
                        errordetail = e.Message;
                        result = Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR;
                    }
                }
            } else {
                // Without both required sections, no parsing is attempted.
                errordetail = "";
                result = Consts.DWARF_ANALYSIS_RESULTCODE.CannotFindInfoOrAbbrevSections;
            }

            // All per-call collections are emptied and set to null, so a later call starts from
            // empty state and the memory can be reclaimed.
            if (this._DiesInfo != null) {
                this._DiesInfo.Clear();
                this._DiesInfo = null;
            }

            if (this._globalDiesInfo != null) {
                this._globalDiesInfo.Clear();
                this._globalDiesInfo = null;
            }

            if (this._UnitInfo != null) {
                foreach (UnitInfo unitInfo in _UnitInfo) {
                    unitInfo.unitDependentDies.Clear();
                }

                this._UnitInfo.Clear();
                this._UnitInfo = null;
            }

            if (this._AbbreviationEntries != null) {
                // Nested abbreviation dictionaries are emptied table by table before the outer
                // dictionary is dropped.
                foreach (KeyValuePair<long, AbbreviationInfo> p in _AbbreviationEntries) {
                    Dictionary<UInt32, AbbreviationAttributes> a = p.Value.abbrevDef;
                    foreach (KeyValuePair<uint, AbbreviationAttributes> p1 in a) {
                        AbbreviationAttributes value = p1.Value;
                        value.attributeNamesAttributeFormsDictionary.Clear();
                        value.attributeNamesAttributeFormsDictionary = null;
                    }

                    a.Clear();
                }

                this._AbbreviationEntries.Clear();
                this._AbbreviationEntries = null;
            }

            if (cpf != null) {
                cpf.Close();
                cpf.Dispose();
            }

            return result;
        }

        /**
         * exploreCUs
         **/
        private Consts.DWARF_ANALYSIS_RESULTCODE exploreCUs(MemoryStream buffer, ECTSCUILibraryAC.CircularProgressForm cpf, ref string errordetail) {
            //Seek to offset of debug_info section
            buffer.Seek(this._debug_info_section.SectionOffset, SeekOrigin.Begin);

            //STEP 1
            //read the header of every compilation unit
            this._UnitInfo = new List<UnitInfo>();
            // Reads every unit in two passes, then filters what was collected. unitDepth counts
            // units from 0 in both passes, so the index a unit gets in step 1 is the same one step
            // 2 uses.
            this.unitDepth = -1;

            // New lists are created for each call; Analyze sets them to null at its end.
            this._DiesInfo = new List<DieInfo>();
            this._globalDiesInfo = new List<DieInfo>();

            int lastProgress = 0;
            do {
                this.unitDepth++;

                // The header read here is a 4-byte unit length, a 2-byte version, a 4-byte
                // abbreviation offset and a 1-byte address size, 11 bytes in all.
                long UnitOffset = buffer.Position;
                UnitInfo unitInfo = new UnitInfo() {
                    unitDependentDies = new List<DieInfo>(),
                    UnitIndex = this.unitDepth,
                    name = "?",
                    UnitOffset = buffer.Position,
                    UnitLength = this.EndianessAwareAssignement_UInt32(buffer),
                    Version = this.EndianessAwareAssignement_UInt16(buffer)
                };

                UInt16 ComputedVersion = unitInfo.Version;
                // Only versions 2, 3 and 4 are accepted. Any other version aborts the whole
                // analysis and reports the version number in errordetail.
                switch (ComputedVersion) {
                case 2:
                case 3:
                case 4:
                    break;
                default:
                    errordetail = Convert.ToString(unitInfo.Version);
                    return Consts.DWARF_ANALYSIS_RESULTCODE.ELF_VERSION_UNMANAGED_ERROR;
                }

                unitInfo.AbbrevOffset = this.EndianessAwareAssignement_UInt32(buffer);
                unitInfo.AddressSize = this.Assignement_byte(buffer);
                _addressSize = unitInfo.AddressSize;

                // All headers are stored before any DIE is read, because GetUnitInfo must resolve
                // references into units not walked yet. The next header starts at UnitOffset +
                // UnitLength + 4, since the length excludes its own 4 bytes; for example, a unit
                // at 0x100 with length 0x50 is followed by one at 0x154.
                this._UnitInfo.Add(unitInfo);

                //Jump
                buffer.Seek((long)(UnitOffset + unitInfo.UnitLength + 4), SeekOrigin.Begin);
            } while (!(buffer.Position >= this._debug_info_section.SectionOffset + this._debug_info_section.SectionSize));

            //STEP 2
            //now exploring DIEs
            buffer.Seek(this._debug_info_section.SectionOffset, SeekOrigin.Begin);
            // Step 2 reads the same headers again. The UnitInfo built here is local, and
            // exploreDies takes only its offsets and abbreviation offset.
            this.unitDepth = -1;
            do {
                this.unitDepth++;

                UnitInfo unitInfo = new UnitInfo() {
                    unitDependentDies = new List<DieInfo>(),
                    UnitIndex = this.unitDepth,
                    name = "?",
                    UnitOffset = buffer.Position,
                    UnitLength = this.EndianessAwareAssignement_UInt32(buffer),
                    Version = this.EndianessAwareAssignement_UInt16(buffer)
                };

                // No function encloses the first DIEs of a new unit.
                this.unit_module = -1;

                UInt16 ComputedVersion = unitInfo.Version;
                switch (ComputedVersion) {
                case 2:
                case 3:
                case 4:
                    break;
                default:
                    errordetail = Convert.ToString(unitInfo.Version);
                    return Consts.DWARF_ANALYSIS_RESULTCODE.ELF_VERSION_UNMANAGED_ERROR;
                }

                unitInfo.AbbrevOffset = this.EndianessAwareAssignement_UInt32(buffer);
                unitInfo.AddressSize = this.Assignement_byte(buffer);
                _addressSize = unitInfo.AddressSize;

                // A failure inside any unit stops the whole walk with that unit's result code.
                Consts.DWARF_ANALYSIS_RESULTCODE exploreResultCode = exploreDies(buffer, unitInfo, cpf, ref lastProgress, ref errordetail);
                if (exploreResultCode != Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS) {
                    return exploreResultCode;
                }
            } while (!(buffer.Position >= this._debug_info_section.SectionOffset + this._debug_info_section.SectionSize));

            if (cpf != null) {
                lastProgress = 100;
                cpf.SetValue(lastProgress);
            }

            // The hash is shared by both post-passes and keyed by module.function.name, so a
            // static entry in _DiesInfo whose key was already seen in _globalDiesInfo is unlisted
            // too.
            Dictionary<string, int> hash = new Dictionary<string, int>();
            //Riesco a trovare corrispondenza tra static variable index e Unit File
            for (int i = 0; i < _globalDiesInfo.Count; i++) {
                if (_globalDiesInfo[i].elfobjecttype.DaDll.byteSize == 0 || !_globalDiesInfo[i].elfobjecttype.AddressIsValid) {
                    DieInfo die = _globalDiesInfo[i];
                    die.isListed = false;
                    _globalDiesInfo[i] = die;
                } else if (_globalDiesInfo[i].elfobjecttype.DaDll.flagStatic == 1) {
                    for (int j = 0; j < this._UnitInfo[_globalDiesInfo[i].UnitIndex].unitDependentDies.Count; j++) {
                        //symbol matching
                        if (_globalDiesInfo[i].declFile == this._UnitInfo[_globalDiesInfo[i].UnitIndex].unitDependentDies[j].declFile &&
                           _globalDiesInfo[i].declLine == this._UnitInfo[_globalDiesInfo[i].UnitIndex].unitDependentDies[j].declLine) {
                            DieInfo die = _globalDiesInfo[i];
                            die.elfobjecttype.DaDll.functionName = this._UnitInfo[_globalDiesInfo[i].UnitIndex].unitDependentDies[j].elfobjecttype.DaDll.Name;
                            _globalDiesInfo[i] = die;
                            break;
                        }
                    }

                    // Duplicates by module, function and name are unlisted after the first, so the
                    // lowest index is kept.
                    string s = _globalDiesInfo[i].elfobjecttype.DaDll.moduleName + "." + _globalDiesInfo[i].elfobjecttype.DaDll.functionName + "." + _globalDiesInfo[i].elfobjecttype.DaDll.Name;
                    if (hash.ContainsKey(s)) {
                        DieInfo die = _globalDiesInfo[i];
                        die.isListed = false;
                        _globalDiesInfo[i] = die;
                    } else {
                        hash.Add(s, i);
                    }
                }
            }

            //Riesco a trovare corrispondenza tra module index e Unit File
            for (int i = 0; i < this._DiesInfo.Count; i++) {
                // byte size 0, 8 byte floats or missing address are not listed
                if (_DiesInfo[i].elfobjecttype.DaDll.byteSize == 0 || (_DiesInfo[i].elfobjecttype.DaDll.byteSize == 8 && _DiesInfo[i].elfobjecttype.DaDll.flagELFVarType == 3) || !_DiesInfo[i].elfobjecttype.AddressIsValid) {
                    DieInfo die = _DiesInfo[i];
                    die.isListed = false;
                    _DiesInfo[i] = die;
                } else {
                    // Only entries that pass the size, float and address test can become the
                    // looked-up variable, and the first match in list order wins.
                    if (_dieIndex == -1 && _DiesInfo[i].elfobjecttype.DaDll.Name == _varName) {
                        _dieIndex = i;
                    }

                    // Static entries here follow the same function matching and duplicate rule as
                    // those of _globalDiesInfo.
                    if (_DiesInfo[i].elfobjecttype.DaDll.flagStatic == 1) {
                        for (int j = 0; j < this._UnitInfo[_DiesInfo[i].UnitIndex].unitDependentDies.Count; j++) {
                            if (_DiesInfo[i].declFile == this._UnitInfo[_DiesInfo[i].UnitIndex].unitDependentDies[j].declFile &&
                                _DiesInfo[i].declLine == this._UnitInfo[_DiesInfo[i].UnitIndex].unitDependentDies[j].declLine) {
                                DieInfo die = _DiesInfo[i];
                                die.elfobjecttype.DaDll.functionName = this._UnitInfo[_DiesInfo[i].UnitIndex].unitDependentDies[j].elfobjecttype.DaDll.Name;
                                _DiesInfo[i] = die;
                                break;
                            }
                        }

                        string s = _DiesInfo[i].elfobjecttype.DaDll.moduleName + "." + _DiesInfo[i].elfobjecttype.DaDll.functionName + "." + _DiesInfo[i].elfobjecttype.DaDll.Name;
                        if (hash.ContainsKey(s)) {
                            DieInfo die = _DiesInfo[i];
                            die.isListed = false;
                            _DiesInfo[i] = die;
                        } else {
                            hash.Add(s, i);
                        }
                    }
                }
            }

            return Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS;
        }

        /**
         * exploreDies
         **/
        private Consts.DWARF_ANALYSIS_RESULTCODE exploreDies(MemoryStream buffer, UnitInfo unitInfo, ECTSCUILibraryAC.CircularProgressForm cpf, ref int lastProgress, ref string errordetail) {
            // Walks the top-level DIEs of one unit using the table at the unit's abbreviation
            // offset. A missing table ends the analysis with UNHANDLED_ERROR.
            Consts.DWARF_ANALYSIS_RESULTCODE result = Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS;

            AbbreviationInfo temp;
            // For an unknown offset, TryGetValue leaves a default struct whose abbrevDef is null;
            // the null is tested below.
            this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out temp);
            var abbrevDef = temp.abbrevDef;

            if (abbrevDef == null) {
                errordetail = " Abbreviation dictionary is null";
                return Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR;
            }

            do {
                // Code 0 is a null entry and is passed over. Every top-level DIE starts from a
                // reset DieInfo, so nothing built for one variable carries into the next.
                uint CompCode = this.Unsigned_LEB128(buffer);
                if (CompCode > 0) {
                    abbrevDef.TryGetValue(CompCode, out AbbreviationAttributes abbreviationAttributes);
                    if (abbreviationAttributes.attributeNamesAttributeFormsDictionary != null) {
                        int treeLevel = 0;
                        DieInfo dieInfo = default(DieInfo);
                        dieInfo.Reset();
                        dieInfo.UnitIndex = _UnitInfo[this.unitDepth].UnitIndex;
                        eddieDieAttributes(buffer, abbreviationAttributes, true, ref dieInfo, ref treeLevel);
                    } else {
                        TMPRINTLN("abbrev.AbbreviationAttributeDictionary == null");
                    }
                }
            } while (buffer.Position < unitInfo.UnitOffset + unitInfo.UnitLength);

            if (cpf != null) {
                // Progress is rounded down to tens of percent of .debug_info consumed and only
                // moves forward. For example, 37 percent gives 10 * (int)3.7 = 30.
                int progress = 10 * (int)(10.0 * ((double)(buffer.Position - this._debug_info_section.SectionOffset) / (double)this._debug_info_section.SectionSize));
                if (progress > lastProgress) {
                    lastProgress = progress;
                    cpf.SetValue(lastProgress);
                }
            }

            // The loop stops at UnitOffset + UnitLength, 4 bytes short of the unit's real end.
            // This seek places the stream on the next header, whatever the DIE walk consumed.
            SeekTo(buffer, unitInfo.UnitOffset + unitInfo.UnitLength + 4);

            return result;
        }

        /**
         * exploreMembersSibilings
         **/
        private void exploreMembersSibilings(MemoryStream buffer, AbbreviationAttributes abbrevAttribute) {
            // Skips one DIE whose code has already been read: every attribute value by its form,
            // then any children. Nothing is recorded, so tags without a handler cost only the
            // reads needed to stay aligned. A null dictionary, which comes from an unknown code,
            // skips nothing.
            if (abbrevAttribute.attributeNamesAttributeFormsDictionary != null) {
                UInt32[] AttrArray = abbrevAttribute.attributeNamesAttributeFormsDictionary.Keys.ToArray();
                UInt32[] FormArray = abbrevAttribute.attributeNamesAttributeFormsDictionary.Values.ToArray();
                for (int i = 0; i < AttrArray.Length; i++) {
                    skipFormValue(buffer, FormArray[i]);
                }

                skipnested(buffer, abbrevAttribute);
            }
        }

        /**
         * skipnested
         **/
        private void skipnested(MemoryStream o, AbbreviationAttributes abbrevAttribute) {
            // Children are a sequence of DIEs ended by code 0. Each is skipped with
            // exploreMembersSibilings, which recurses into grandchildren, so the stream ends just
            // past the closing 0. The table comes from the unit that contains the current
            // position.
            if (abbrevAttribute.hasChildren) {
                UnitInfo unitInfo = GetUnitInfo(o.Position);
                AbbreviationInfo abb;
                this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                if (abb.abbrevDef != null) {
                    uint code;
                    while ((code = Unsigned_LEB128(o)) != 0) {
                        abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes childAbbrev);
                        exploreMembersSibilings(o, childAbbrev);
                    }
                }
            }
        }

        /**
         * DW_AT_Name
         **/
        private string DW_AT_Name(MemoryStream o, uint form) {
            // Inline strings are read in place. A strp form holds a 4-byte offset into .debug_str,
            // which DW_GetName reads without moving the stream. Any other form returns an empty
            // name and reads nothing.
            string esitoDW_AT_Name = "";
            switch (form) {
            case 8: // DW_FORM_string
                esitoDW_AT_Name = GetStringValue(o, 0);
                break;
            case 14: // DW_FORM_strp
                uint temp_idx = EndianessAwareAssignement_UInt32(o);
                esitoDW_AT_Name = DW_GetName(o, temp_idx);
                break;
            }

            return esitoDW_AT_Name;
        }

        /**
         * DW_AT_DataMemberLocation
         **/
        private ValueResult DW_AT_DataMemberLocation(MemoryStream o, uint form) {
            // Constant forms give the member's byte offset directly, and block forms hold an
            // expression evaluated by EvaluateMemberLocation. Any other form returns IsValid false
            // without reading its value.
            ValueResult result = new ValueResult {
                Value = 0,
                IsValid = true
            };
            switch (form) {
            case 11: // DW_FORM_data1
                result.Value = Assignement_byte(o);
                return result;
            case 5: // DW_FORM_data2
                result.Value = EndianessAwareAssignement_UInt16(o);
                return result;
            case 6: // DW_FORM_data4
                result.Value = EndianessAwareAssignement_UInt32(o);
                return result;
            case 7: // DW_FORM_data8
                result.Value = (long)EndianessAwareAssignement_UInt64(o);
                return result;
            case 13: // DW_FORM_sdata
                result.Value = Signed_LEB128(o);
                return result;
            case 15: // DW_FORM_udata
                result.Value = Unsigned_LEB128(o);
                return result;
            // A block form is a length followed by that many expression bytes. For example, block1
            // bytes 02 23 08 give length 2 and DW_OP_plus_uconst 8, so the member sits at offset
            // 8.
            case 10: // DW_FORM_block1
                byte blockLength1 = Assignement_byte(o);
                result = EvaluateMemberLocation(o, blockLength1);
                return result;
            case 3: // DW_FORM_block2
                ushort blockLength2 = EndianessAwareAssignement_UInt16(o);
                result = EvaluateMemberLocation(o, blockLength2);
                return result;
            case 4: // DW_FORM_block4
                uint blockLength4 = EndianessAwareAssignement_UInt32(o);
                result = EvaluateMemberLocation(o, blockLength4);
                return result;
            case 9: // DW_FORM_block
                uint blockLength = Unsigned_LEB128(o);
                result = EvaluateMemberLocation(o, blockLength);
                return result;
            default:
                result.IsValid = false;
                return result;
            }
        }

        /**
         * DW_AT_Address
         **/
        private AddressResult DW_AT_Address(MemoryStream o, uint form) {
            // Resolves DW_AT_location or DW_AT_abstract_origin values to a number. Reference forms
            // become absolute stream positions, DW_FORM_addr gives a target address, constant
            // forms are offsets into .debug_loc, and block forms are location expressions. Each
            // path clears IsValid when it cannot produce a value.
            AddressResult result = new AddressResult {
                Value = 0,
                IsValid = true
            };
            switch (form) {
            // Unit-relative references are added to the UnitOffset of the unit containing the
            // current position. For example, ref4 value 0x2A in a unit at 0x1000 resolves to
            // 0x102A.
            case 17: // DW_FORM_ref1
                try {
                    result.Value = GetUnitInfo(o.Position).UnitOffset + Assignement_byte(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 18: // DW_FORM_ref2
                try {
                    result.Value = GetUnitInfo(o.Position).UnitOffset + EndianessAwareAssignement_UInt16(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 19: // DW_FORM_ref4
                try {
                    result.Value = GetUnitInfo(o.Position).UnitOffset + EndianessAwareAssignement_UInt32(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 20: // DW_FORM_ref8
                try {
                    result.Value = GetUnitInfo(o.Position).UnitOffset + (long)EndianessAwareAssignement_UInt64(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 21: // DW_FORM_ref_udata
                uint referenceOffset = Unsigned_LEB128(o);
                try {
                    result.Value = GetUnitInfo(o.Position).UnitOffset + referenceOffset;
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 1: // DW_FORM_addr
                // DW_FORM_addr has the size given in the unit header. Sizes other than 2, 4 or 8
                // are not read.
                switch (_addressSize) {
                case 2:
                    result.Value = EndianessAwareAssignement_UInt16(o);
                    return result;
                case 4:
                    result.Value = EndianessAwareAssignement_UInt32(o);
                    return result;
                case 8:
                    try {
                        result.Value = (long)EndianessAwareAssignement_UInt64(o);
                    } catch {
                        result.IsValid = false;
                    }

                    return result;
                default:
                    result.IsValid = false;
                    return result;
                }
            case 16: // DW_FORM_ref_addr
                // DW_FORM_ref_addr is an offset from the start of .debug_info. It is address-sized
                // in version 2 units and 4 bytes in later versions.
                switch (GetUnitInfo(o.Position).Version <= 2 ? _addressSize : 4u) {
                case 2:
                    try {
                        result.Value = _debug_info_section.SectionOffset + EndianessAwareAssignement_UInt16(o);
                    } catch {
                        result.IsValid = false;
                    }

                    return result;
                case 4:
                    try {
                        result.Value = _debug_info_section.SectionOffset + EndianessAwareAssignement_UInt32(o);
                    } catch {
                        result.IsValid = false;
                    }

                    return result;
                case 8:
                    try {
                        result.Value = _debug_info_section.SectionOffset + (long)EndianessAwareAssignement_UInt64(o);
                    } catch {
                        result.IsValid = false;
                    }

                    return result;
                default:
                    result.IsValid = false;
                    return result;
                }
            // location list offsets
            case 11: // DW_FORM_data1
                // A constant form on a location attribute points into .debug_loc, and only the
                // first entry there is used.
                return ReadFromLocationList(o, Assignement_byte(o));
            case 5: // DW_FORM_data2
                return ReadFromLocationList(o, EndianessAwareAssignement_UInt16(o));
            case 6: // DW_FORM_data4
                return ReadFromLocationList(o, EndianessAwareAssignement_UInt32(o));
            case 7: // DW_FORM_data8
                return ReadFromLocationList(o, EndianessAwareAssignement_UInt64(o));
            case 13: // DW_FORM_sdata
                return ReadFromLocationList(o, (ulong)Signed_LEB128(o));
            case 15: // DW_FORM_udata
                return ReadFromLocationList(o, Unsigned_LEB128(o));
            // location expressions
            case 9: // DW_FORM_block
                uint blockLength = Unsigned_LEB128(o);
                return EvaluateExpression(o, blockLength);
            case 10: // DW_FORM_block1
                byte blockLength1 = Assignement_byte(o);
                return EvaluateExpression(o, blockLength1);
            case 3: // DW_FORM_block2
                ushort blockLength2 = EndianessAwareAssignement_UInt16(o);
                return EvaluateExpression(o, blockLength2);
            case 4: // DW_FORM_block4
                uint blockLength4 = EndianessAwareAssignement_UInt32(o);
                return EvaluateExpression(o, blockLength4);
            // A section offset, the .debug_loc pointer form from version 4, is consumed without
            // being resolved.
            case 23: // DW_FORM_sec_offset
                EndianessAwareAssignement_UInt32(o);

                result.IsValid = false;
                return result;
            case 24: // DW_FORM_exprloc
                uint expressionLength = Unsigned_LEB128(o);
                return EvaluateExpression(o, expressionLength);
            // A type signature cannot be resolved here, so its 8 bytes are passed over.
            case 32: // DW_FORM_ref_sig8
                o.Position += 8;
                result.IsValid = false;
                return result;
            default:
                result.IsValid = false;
                return result;
            }
        }

        private AddressResult ReadFromLocationList(MemoryStream o, ulong locationOffset) {
            AddressResult result = new AddressResult {
                Value = 0,
                IsValid = true
            };
            // The position is saved and restored so the caller continues right after the attribute
            // value. For example, offset 0x30 with .debug_loc at file offset 0x5000 reads the
            // entry at 0x5030. A target outside SeekTo's range yields IsValid false.
            long position = o.Position;
            if (SeekTo(o, _debug_loc_section.SectionOffset + (long)locationOffset)) {
                result = ReadLocationListEntry(o);
            } else {
                result.IsValid = false;
            }

            o.Position = position;
            return result;
        }

        private bool isInteger(long x) {
            // Accepts only positions that fit a non-negative int, 0 to 0x7fffffff; SeekTo refuses
            // the rest.
            if (x < 0 || x > 0x7fffffff) return false;
            return true;
        }

        private AddressResult ReadLocationListEntry(MemoryStream buffer) {
            AddressResult result = new AddressResult {
                Value = 0,
                IsValid = true
            };
            // The begin and end addresses of the entry are read only to skip them, each of address
            // size, so the first range's expression is used whatever range it covers. For example,
            // 4-byte addresses skip 8 bytes before the 2-byte expression length.
            switch (_addressSize) {
            case 2:
                EndianessAwareAssignement_UInt16(buffer);
                EndianessAwareAssignement_UInt16(buffer);
                break;
            case 4:
                EndianessAwareAssignement_UInt32(buffer);
                EndianessAwareAssignement_UInt32(buffer);
                break;
            case 8:
                EndianessAwareAssignement_UInt64(buffer);
                EndianessAwareAssignement_UInt64(buffer);
                break;
            default:
                result.IsValid = false;
                return result;
            }

            ushort expressionLength = EndianessAwareAssignement_UInt16(buffer);
            result = EvaluateExpression(buffer, expressionLength);
            return result;
        }

        /**
         * EvaluateExpression
         *   Simplified evaluation of a location expression
         **/
        private AddressResult EvaluateExpression(MemoryStream o, uint length) {
            // Decodes a location expression of length bytes, starting at its opcode. Only the
            // first operation is decoded, and its operand gives the value.
            AddressResult result = new AddressResult {
                Value = 0,
                IsValid = true
            };
            // startPosition is the opcode's own position, so startPosition + length is the end of
            // the block; every path that gives up seeks there.
            long startPosition = o.Position;
            byte opcode = Assignement_byte(o);
            switch (opcode) {
            case 3: // DW_OP_addr
                // The operand size is the block length minus the opcode byte, capped at the
                // address size. With address size 4, length 5 reads a 4-byte address. Length 6
                // reads it, consumes one extra byte and marks the result invalid. Length 7 or more
                // skips the whole block as invalid. A smaller operand, such as 2 bytes, is read at
                // its own size.
                uint operandSize = length - 1;
                uint extraBytes = 0;
                if (operandSize > _addressSize) {
                    extraBytes = operandSize - _addressSize;
                    operandSize = _addressSize;
                }

                if (extraBytes > 1) {
                    SeekTo(o, startPosition + length);
                    result.IsValid = false;
                    return result;
                }

                switch (operandSize) {
                case 1:
                    result.Value = Assignement_byte(o);
                    break;
                case 2:
                    result.Value = EndianessAwareAssignement_UInt16(o);
                    break;
                case 4:
                    result.Value = EndianessAwareAssignement_UInt32(o);
                    break;
                case 8:
                    try {
                        result.Value = (long)EndianessAwareAssignement_UInt64(o);
                    } catch {
                        result.IsValid = false;
                    }

                    break;
                default:
                    SeekTo(o, startPosition + length);
                    result.IsValid = false;
                    return result;
                }

                if (extraBytes != 0) {
                    o.ReadByte();
                    result.IsValid = false;
                }

                return result;
            // Constant operations give their operand as the value. Signed forms are sign-extended,
            // so const1s 0xFF gives -1.
            case 8: // DW_OP_const1u
                result.Value = Assignement_byte(o);
                return result;
            case 9: // DW_OP_const1s
                result.Value = (sbyte)Assignement_byte(o);
                return result;
            case 10: // DW_OP_const2u
                result.Value = EndianessAwareAssignement_UInt16(o);
                return result;
            case 11: // DW_OP_const2s
                result.Value = EndianessAwareAssignement_Int16(o);
                return result;
            case 12: // DW_OP_const4u
                result.Value = EndianessAwareAssignement_UInt32(o);
                return result;
            case 13: // DW_OP_const4s
                result.Value = EndianessAwareAssignement_Int32(o);
                return result;
            case 14: // DW_OP_const8u
                try {
                    result.Value = (long)EndianessAwareAssignement_UInt64(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 15: // DW_OP_const8s
                result.Value = EndianessAwareAssignement_Int64(o);
                return result;
            case 17: // DW_OP_consts
                try {
                    result.Value = Signed_LEB128(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            case 16: // DW_OP_constu
                try {
                    result.Value = Unsigned_LEB128(o);
                } catch {
                    result.IsValid = false;
                }

                return result;
            // Frame-base and register-based locations depend on run-time registers, so they have
            // no fixed address and the block is skipped.
            case 145: // DW_OP_fbreg
                SeekTo(o, startPosition + length);
                result.IsValid = false;
                return result;
            case 146: // DW_OP_bregx
                SeekTo(o, startPosition + length);
                result.IsValid = false;
                return result;
            // plus_uconst yields its operand alone, with no stack value to add it to.
            case 35: // DW_OP_plus_uconst
                uint constant = Unsigned_LEB128(o);
                result.Value = constant;
                return result;
            case 158: // DW_OP_implicit_value
                // Subtracting 1 maps implicit_value lengths 1, 2, 4 and 8 to cases 0, 1, 3 and 7.
                // A length of 0 wraps to a large uint and falls to the default.
                long implicitLength = Unsigned_LEB128(o);
                switch ((uint)(implicitLength - 1)) {
                case 0:
                    result.Value = Assignement_byte(o);
                    return result;
                case 1:
                    result.Value = EndianessAwareAssignement_Int16(o);
                    return result;
                case 3:
                    result.Value = EndianessAwareAssignement_Int32(o);
                    return result;
                case 7:
                    result.Value = EndianessAwareAssignement_Int64(o);
                    return result;
                default:
                    SeekTo(o, startPosition + length);
                    result.IsValid = false;
                    return result;
                }
            // A computed stack value has no address, so the block is skipped.
            case 159: // DW_OP_stack_value
                SeekTo(o, startPosition + length);
                result.IsValid = false;
                return result;
            default:
                // DW_OP_breg0 - DW_OP_breg31 carry a signed offset
                if (112 <= opcode && opcode <= 143) {
                    Signed_LEB128(o);
                }

                SeekTo(o, startPosition + length);
                result.IsValid = false;
                return result;
            }
        }

        /// <summary>
        /// Moves the stream only when the target passes isInteger, and reports whether it moved.
        /// Callers that restore a saved position afterwards are not affected by a refused seek.
        /// </summary>
        private bool SeekTo(MemoryStream o, long position) {
            if (isInteger(position)) {
                o.Position = position;
                return true;
            } else {
                return false;
            }
        }

        /**
         * EvaluateMemberLocation
         **/
        private ValueResult EvaluateMemberLocation(MemoryStream o, uint length) {
            // Mirrors EvaluateExpression for DW_AT_data_member_location blocks, but every case
            // breaks to a single return. DW_OP_addr here takes length - 1 as the operand size and
            // accepts only 2, 4 or 8.
            ValueResult result = new ValueResult {
                Value = 0,
                IsValid = true
            };
            long startPosition = o.Position;
            byte opcode = Assignement_byte(o);

            switch (opcode) {
            case 3: // DW_OP_addr
                switch (length - 1) {
                case 2:
                    result.Value = EndianessAwareAssignement_UInt16(o);
                    break;
                case 4:
                    result.Value = EndianessAwareAssignement_UInt32(o);
                    break;
                case 8:
                    result.Value = (long)EndianessAwareAssignement_UInt64(o);
                    break;
                default:
                    result.IsValid = false;
                    break;
                }

                break;
            case 8: // DW_OP_const1u
                result.Value = Assignement_byte(o);
                break;
            case 9: // DW_OP_const1s
                result.Value = (sbyte)Assignement_byte(o);
                break;
            case 10: // DW_OP_const2u
                result.Value = EndianessAwareAssignement_UInt16(o);
                break;
            case 11: // DW_OP_const2s
                result.Value = EndianessAwareAssignement_Int16(o);
                break;
            case 12: // DW_OP_const4u
                result.Value = EndianessAwareAssignement_UInt32(o);
                break;
            case 13: // DW_OP_const4s
                result.Value = EndianessAwareAssignement_Int32(o);
                break;
            case 14: // DW_OP_const8u
                result.Value = (long)EndianessAwareAssignement_UInt64(o);
                break;
            case 15: // DW_OP_const8s
                result.Value = EndianessAwareAssignement_Int64(o);
                break;
            case 17: // DW_OP_consts
                result.Value = Signed_LEB128(o);
                break;
            case 16: // DW_OP_constu
                result.Value = Unsigned_LEB128(o);
                break;
            case 145: // DW_OP_fbreg
                SeekTo(o, startPosition + length);
                result.IsValid = false;
                break;
            case 146: // DW_OP_bregx
                SeekTo(o, startPosition + length);
                result.IsValid = false;
                break;
            // plus_uconst is the usual member-offset form; bytes 23 10 give offset 16.
            case 35: // DW_OP_plus_uconst
                uint constant = Unsigned_LEB128(o);
                result.Value = constant;
                break;
            default:
                // DW_OP_breg0 - DW_OP_breg31 carry a signed offset
                if (112 <= opcode && opcode <= 143) {
                    Signed_LEB128(o);
                }

                SeekTo(o, startPosition + length);
                result.IsValid = false;
                break;
            }

            return result;
        }

        /**
         * skipFormValue
         **/
        private void skipFormValue(MemoryStream o, uint form) {
            // Advances past one attribute value without interpreting it. DW_FORM_indirect stores
            // the real form as a ULEB128 before the value, so the loop reads that form and runs
            // again with it. Forms not listed here, such as flag_present, consume nothing.
            bool nextFormInDIE;
            do {
                nextFormInDIE = false;
                switch (form) {
                case 1: // DW_FORM_addr
                    o.Position += this._addressSize;
                    break;
                case 10: // DW_FORM_block1
                    byte blockLength1 = Assignement_byte(o);
                    o.Position += blockLength1;
                    break;
                case 3: // DW_FORM_block2
                    ushort blockLength2 = EndianessAwareAssignement_UInt16(o);
                    o.Position += blockLength2;
                    break;
                case 4: // DW_FORM_block4
                    uint blockLength4 = EndianessAwareAssignement_UInt32(o);
                    o.Position += blockLength4;
                    break;
                case 9: // DW_FORM_block
                    uint blockLength = Unsigned_LEB128(o);
                    o.Position += blockLength;
                    break;
                case 12: // DW_FORM_flag
                    o.Position += 1;
                    break;
                case 11: // DW_FORM_data1
                    o.Position += 1;
                    break;
                case 5: // DW_FORM_data2
                    o.Position += 2;
                    break;
                case 6: // DW_FORM_data4
                    o.Position += 4;
                    break;
                case 7: // DW_FORM_data8
                    o.Position += 8;
                    break;
                case 13: // DW_FORM_sdata
                    Signed_LEB128(o);
                    break;
                case 15: // DW_FORM_udata
                    Unsigned_LEB128(o);
                    break;
                case 17: // DW_FORM_ref1
                    o.Position += 1;
                    break;
                case 18: // DW_FORM_ref2
                    o.Position += 2;
                    break;
                case 19: // DW_FORM_ref4
                    o.Position += 4;
                    break;
                case 20: // DW_FORM_ref8
                    o.Position += 8;
                    break;
                case 21: // DW_FORM_ref_udata
                    Unsigned_LEB128(o);
                    break;
                case 16: // DW_FORM_ref_addr
                    // ref_addr is address-sized in version 2 units and 4 bytes in later ones,
                    // matching DW_AT_Address.
                    o.Position += GetUnitInfo(o.Position).Version <= 2 ? this._addressSize : 4u;
                    break;
                case 22: // DW_FORM_indirect
                    form = Unsigned_LEB128(o);
                    nextFormInDIE = true;
                    break;
                case 8: // DW_FORM_string
                    // Inline strings are skipped by reading them up to their terminator.
                    GetStringValue(o, 0);
                    break;
                case 14: // DW_FORM_strp
                    o.Position += 4;
                    break;
                case 23: // DW_FORM_sec_offset
                    o.Position += 4;
                    break;
                case 24: // DW_FORM_exprloc
                    uint expressionLength = Unsigned_LEB128(o);
                    o.Position += expressionLength;
                    break;
                case 32: // DW_FORM_ref_sig8
                    o.Position += 8;
                    break;
                }
            } while (nextFormInDIE);
        }

        /**
         * eddieDieAttributes
         **/
        private bool eddieDieAttributes(MemoryStream o, AbbreviationAttributes abbrev, bool followTypes, ref DieInfo die, ref int level) {
            // Handles one DIE, whose code has already been read, according to its tag. die is
            // passed by reference, so handlers can fill it in or copy it for children. level
            // counts the recursion depth and is restored on every exit. It returns false when the
            // abbreviation is unknown or a handler cleared isValid.
            level = level + 1;
            bool isFunction = false;
            bool childrenHandled = false;
            DieInfo temp_DieInfo;
            temp_DieInfo = default(DieInfo);
            temp_DieInfo.Reset();
            bool isValid = true;
            // A null attribute dictionary means the code was not in the table, and nothing is
            // read.
            if (abbrev.attributeNamesAttributeFormsDictionary == null) {
                level = level - 1;
                return false;
            }

            // The values in the DIE follow the abbreviation's attribute order, and the handlers
            // walk these arrays index by index as if they keep that order. Keys and Values
            // enumerate in matching order, so FormArray[i] is the form of AttrArray[i].
            UInt32[] AttrArray = abbrev.attributeNamesAttributeFormsDictionary.Keys.ToArray();
            UInt32[] FormArray = abbrev.attributeNamesAttributeFormsDictionary.Values.ToArray();

            // Handlers that walk children themselves set childrenHandled. The default case skips
            // the whole DIE, including its children.
            switch (abbrev.declarationTag) {
            case 17: // DW_TAG_compile_unit
                ReadCompileUnit(o, AttrArray, FormArray);
                break;
            case 11: // DW_TAG_lexical_block
                ReadLexicalBlock(o, abbrev, ref die, ref level);
                break;
            case 21: // DW_TAG_subroutine_type
            case 29: // DW_TAG_inlined_subroutine
            case 46: // DW_TAG_subprogram
                bool isAbstractOrInlined;
                ReadSubprogram(o, abbrev, ref die, ref level, out isFunction, out isAbstractOrInlined, AttrArray, FormArray);
                break;
            case 33: // DW_TAG_subrange_type
                // ReadSubrange and ReadEnumeration return the updated copy, which is written back
                // into die.
                die = ReadSubrange(o, ref die, AttrArray, FormArray);
                break;
            case 4: // DW_TAG_enumeration_type
                die = ReadEnumeration(o, followTypes, ref die, AttrArray, FormArray);
                break;
            case 1: // DW_TAG_array_type
                ReadArrayType(o, abbrev, followTypes, ref die, ref level, ref childrenHandled, ref temp_DieInfo, isValid, AttrArray, FormArray);
                break;
            case 22: // DW_TAG_typedef
            case 38: // DW_TAG_const_type
            case 53: // DW_TAG_volatile_type
                ReadTypeModifier(o, followTypes, ref die, ref level, isValid, AttrArray, FormArray);
                break;
            case 15: // DW_TAG_pointer_type
                ReadPointerType(o, followTypes, ref die, isValid, AttrArray, FormArray);
                break;
            case 36: // DW_TAG_base_type
                ReadBaseType(o, followTypes, ref die, AttrArray, FormArray);
                break;
            case 52: // DW_TAG_variable
                ReadVariable(o, followTypes, ref die, ref level, ref temp_DieInfo, ref isValid, AttrArray, FormArray);
                break;
            case 2: // DW_TAG_class_type
            case 19: // DW_TAG_structure_type
                ReadStructure(o, abbrev, followTypes, ref die, ref level, ref childrenHandled, ref temp_DieInfo, AttrArray, FormArray);
                break;
            case 23: // DW_TAG_union_type
                ReadUnion(o, abbrev, followTypes, ref die, ref level, ref childrenHandled, ref temp_DieInfo, AttrArray, FormArray);
                break;
            case 13: // DW_TAG_member
                ReadMember(o, followTypes, ref die, ref level, ref temp_DieInfo, ref isValid, AttrArray, FormArray);
                break;
            default:
                childrenHandled = true;
                exploreMembersSibilings(o, abbrev);
                break;
            }

            // Children not consumed by a handler are walked here, each with its own reset DieInfo.
            // A variable inside a function or block is therefore recorded under its own name, not
            // the parent's.
            if (abbrev.hasChildren && !childrenHandled) {
                UnitInfo unitInfo = GetUnitInfo(o.Position);
                AbbreviationInfo abb;
                this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                if (abb.abbrevDef != null) {
                    uint code;
                    while ((code = Unsigned_LEB128(o)) != 0) {
                        // A child code read within one byte of UnitOffset + UnitLength is taken as
                        // the end of the unit: the stream is set there and the walk stops.
                        if (o.Position >= unitInfo.UnitOffset + unitInfo.UnitLength - 1) {
                            o.Position = unitInfo.UnitOffset + unitInfo.UnitLength;
                            break;
                        }

                        abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes childAbbrev);
                        DieInfo childDie = default(DieInfo);
                        childDie.Reset();
                        eddieDieAttributes(o, childAbbrev, followTypes, ref childDie, ref level);
                    }
                }

                // After a function's children, later DIEs are no longer attributed to that
                // function.
                if (isFunction) {
                    this.unit_module = -1;
                }
            }

            level = level - 1;
            return isValid;
        }

        /// <summary>
        /// Handles one structure or union member; die is the parent's copy carrying the variable's
        /// name and address. The member name is appended after a dot, and the member type is walked
        /// so leaf entries get added. The member offset is then added to the address of every entry
        /// added during this call; s at 0x2000 with an int member b at offset 4 yields s.b at
        /// 0x2004. An invalid member has its new entries removed from _DiesInfo.
        /// </summary>
        private void ReadMember(MemoryStream o, bool followTypes, ref DieInfo die, ref int level, ref DieInfo temp_DieInfo, ref bool isValid, uint[] attributes, uint[] forms) {
            string memberName = "";
            ValueResult memberLocation = new ValueResult {
                Value = 0,
                IsValid = true
            };
            AddressResult typeReference = new AddressResult {
                IsValid = false
            };
            // Counts taken before any type walk mark where this member's entries start in each
            // list.
            int diesCount = _DiesInfo.Count - 1;
            int globalDiesCount = _globalDiesInfo.Count - 1;
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                case 3: // DW_AT_name
                    memberName = DW_AT_Name(o, form);
                    break;
                case 73: // DW_AT_type
                    if (!isValid) {
                        skipFormValue(o, form);
                        break;
                    }

                    typeReference = DW_AT_TypeAddress(o, form);
                    break;
                case 56: // DW_AT_data_member_location
                    memberLocation = DW_AT_DataMemberLocation(o, form);
                    if (!memberLocation.IsValid) {
                        TMPRINTLN("Invalid form of address " + die.elfobjecttype.DaDll.Name);
                        isValid = false;
                    }

                    break;
                // Bit fields are not listed. A nonzero bit offset, or a bit size that is not a
                // whole number of bytes, marks the member invalid.
                case 12: // DW_AT_bit_offset
                    if ((uint)GetFormValue(o, form) != 0) {
                        isValid = false;
                    }

                    break;
                case 13: // DW_AT_bit_size
                    if ((uint)GetFormValue(o, form) % 8 != 0) {
                        isValid = false;
                    }

                    break;
                case 11: // DW_AT_byte_size
                    if ((uint)GetFormValue(o, form) == 0) {
                        TMPRINTLN("Byte Size == 0 " + die.elfobjecttype.DaDll.Name);
                        isValid = false;
                    }

                    break;
                default:
                    skipFormValue(o, form);
                    break;
                }
            }

            // The type walk runs on temp_DieInfo, so the name extension stays with this member.
            // Only the resulting byte size is copied back; ReadStructure adds it up and ReadUnion
            // compares it.
            if (typeReference.IsValid) {
                long position = o.Position;
                if (SeekTo(o, typeReference.Value)) {
                    UnitInfo unitInfo = GetUnitInfo(o.Position);
                    AbbreviationInfo abb;
                    this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                    if (abb.abbrevDef != null) {
                        uint code = Unsigned_LEB128(o);
                        if (code > 0) {
                            abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes typeAbbrev);
                            temp_DieInfo = die;
                            if (memberName != "") {
                                temp_DieInfo.elfobjecttype.DaDll.Name = die.elfobjecttype.DaDll.Name + "." + memberName;
                            } else {
                                temp_DieInfo.elfobjecttype.DaDll.Name = die.elfobjecttype.DaDll.Name;
                            }

                            temp_DieInfo.elfobjecttype.DaDll.byteSize = 0;
                            eddieDieAttributes(o, typeAbbrev, followTypes, ref temp_DieInfo, ref level);
                            die.elfobjecttype.DaDll.byteSize = temp_DieInfo.elfobjecttype.DaDll.byteSize;
                        }
                    }
                }

                // The stream returns to just after the member's attributes, so the parent can read
                // the next sibling.
                o.Position = position;
            }

            if (isValid && memberLocation.IsValid) {
                for (int i = diesCount + 1; i < _DiesInfo.Count; i++) {
                    DieInfo memberDie = _DiesInfo[i];
                    memberDie.elfobjecttype.DaDll.Address += (uint)memberLocation.Value;
                    _DiesInfo[i] = memberDie;
                }

                for (int i = globalDiesCount + 1; i < _globalDiesInfo.Count; i++) {
                    DieInfo memberDie = _globalDiesInfo[i];
                    memberDie.elfobjecttype.DaDll.Address += (uint)memberLocation.Value;
                    _globalDiesInfo[i] = memberDie;
                }

                return;
            }

            // Removing from the end back to the saved count drops exactly the entries this member
            // added.
            for (int i = _DiesInfo.Count - 1; i > diesCount; i--) {
                _DiesInfo.RemoveAt(i);
            }
        }

        /// <summary>
        /// Handles a union. Every member is walked from the same starting copy of die, so all
        /// members share the union's address. The union's size becomes the largest of its declared
        /// byte_size and its members' sizes; declared 4 with members of 2 and 8 bytes gives 8.
        /// </summary>
        private void ReadUnion(MemoryStream o, AbbreviationAttributes abbrev, bool followTypes, ref DieInfo die, ref int level, ref bool childrenHandled, ref DieInfo temp_DieInfo, uint[] attributes, uint[] forms) {
            uint byteSize = 0;
            for (int i = 0; i < attributes.Length; i++) {
                if (attributes[i] == 11) { // DW_AT_byte_size
                    byteSize = (uint)GetFormValue(o, forms[i]);
                } else {
                    skipFormValue(o, forms[i]);
                }
            }

            die.elfobjecttype.DaDll.byteSize = byteSize;
            long firstMemberAddress = -1;
            if (abbrev.hasChildren) {
                childrenHandled = true;
                UnitInfo unitInfo = GetUnitInfo(o.Position);
                AbbreviationInfo abb;
                this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                uint code;
                while ((code = Unsigned_LEB128(o)) != 0) {
                    if (abb.abbrevDef != null) {
                        abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes memberAbbrev);
                        temp_DieInfo = die;
                        temp_DieInfo.elfobjecttype.DaDll.byteSize = 0;
                        // Only DW_TAG_member children follow types. Other children are still
                        // parsed to keep the stream aligned, but with followTypes false, so nested
                        // declarations add no entries.
                        bool followMember = followTypes && memberAbbrev.declarationTag == 13;
                        eddieDieAttributes(o, memberAbbrev, followMember, ref temp_DieInfo, ref level);
                        if (die.elfobjecttype.DaDll.byteSize < temp_DieInfo.elfobjecttype.DaDll.byteSize) {
                            die.elfobjecttype.DaDll.byteSize = temp_DieInfo.elfobjecttype.DaDll.byteSize;
                        }

                        if (firstMemberAddress < 0 && temp_DieInfo.elfobjecttype.AddressIsValid) {
                            firstMemberAddress = temp_DieInfo.elfobjecttype.DaDll.Address;
                        }
                    }
                }
            }

            // With a known size and a valid address, the union's address becomes that of the first
            // member with a valid address.
            if (followTypes && die.elfobjecttype.DaDll.byteSize > 0 && die.elfobjecttype.AddressIsValid && firstMemberAddress >= 0) {
                die.elfobjecttype.DaDll.Address = (uint)firstMemberAddress;
            }
        }

        /// <summary>
        /// Handles a structure or class. Each child is read from a fresh copy of die, and member
        /// sizes are summed into die. A declared byte_size replaces the sum when present; members
        /// of 1 and 4 bytes sum to 5, and a declared 8 that includes padding wins.
        /// </summary>
        private void ReadStructure(MemoryStream o, AbbreviationAttributes abbrev, bool followTypes, ref DieInfo die, ref int level, ref bool childrenHandled, ref DieInfo temp_DieInfo, uint[] attributes, uint[] forms) {
            uint declaredByteSize = 0;
            for (int i = 0; i < attributes.Length; i++) {
                if (attributes[i] == 11) { // DW_AT_byte_size
                    declaredByteSize = (uint)GetFormValue(o, forms[i]);
                } else {
                    skipFormValue(o, forms[i]);
                }
            }

            long firstMemberAddress = -1;
            if (abbrev.hasChildren) {
                childrenHandled = true;
                UnitInfo unitInfo = GetUnitInfo(o.Position);
                AbbreviationInfo abb;
                this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                uint code;
                while ((code = Unsigned_LEB128(o)) != 0) {
                    if (abb.abbrevDef != null) {
                        abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes memberAbbrev);
                        temp_DieInfo = die;
                        temp_DieInfo.elfobjecttype.DaDll.byteSize = 0;
                        // As in ReadUnion, only member children follow types.
                        bool followMember = followTypes && memberAbbrev.declarationTag == 13;
                        if (memberAbbrev.attributeNamesAttributeFormsDictionary != null) {
                            eddieDieAttributes(o, memberAbbrev, followMember, ref temp_DieInfo, ref level);
                        } else {
                            TMPRINTLN("abbrevStructChild.AbbreviationAttributeDictionary = null " + temp_DieInfo.elfobjecttype.DaDll.Name);
                        }

                        die.elfobjecttype.DaDll.byteSize += temp_DieInfo.elfobjecttype.DaDll.byteSize;
                        if (firstMemberAddress < 0 && temp_DieInfo.elfobjecttype.AddressIsValid) {
                            firstMemberAddress = temp_DieInfo.elfobjecttype.DaDll.Address;
                        }
                    }
                }
            }

            if (declaredByteSize > 0 && declaredByteSize != die.elfobjecttype.DaDll.byteSize) {
                die.elfobjecttype.DaDll.byteSize = declaredByteSize;
            }

            // The structure's address moves to its first member with a valid address only when a
            // size was declared and the structure itself has a valid address.
            if (followTypes && declaredByteSize > 0 && die.elfobjecttype.AddressIsValid && firstMemberAddress >= 0) {
                die.elfobjecttype.DaDll.Address = (uint)firstMemberAddress;
            }
        }

        /// <summary>
        /// Handles a variable DIE in two passes over its attributes. The first pass fills name,
        /// address, external flag, declaration flag and declaration position. The stream is then
        /// rewound to attributesStart, so the second pass can follow abstract_origin, type and
        /// specification with those values already in die. Each pass skips the attributes the other
        /// handles.
        /// </summary>
        private void ReadVariable(MemoryStream o, bool followTypes, ref DieInfo die, ref int level, ref DieInfo temp_DieInfo, ref bool isValid, uint[] attributes, uint[] forms) {
            // Entries added from here on belong to this variable and are either finalized or
            // removed at the end.
            int diesCount = _DiesInfo.Count - 1;
            bool isDefinition = true;
            die.elfobjecttype.TypeDefinedBeforeAddressAssignment = false;
            long attributesStart = o.Position;

            // first pass: name, location, linkage and declaration position
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                case 3: // DW_AT_name
                    die.elfobjecttype.DaDll.Name = DW_AT_Name(o, form);
                    break;
                case 2: // DW_AT_location
                    AddressResult location = DW_AT_Address(o, form);
                    die.elfobjecttype.AddressIsValid = location.IsValid;
                    if (location.IsValid) {
                        die.elfobjecttype.DaDll.Address = (uint)location.Value;
                    } else {
                        isValid = false;
                    }

                    break;
                // DW_AT_external makes flagStatic 0. Without the attribute it stays 1 from Reset,
                // so the variable counts as static.
                case 63: // DW_AT_external
                    if (GetFlagValue(o, form) != 0) {
                        die.elfobjecttype.DaDll.flagStatic = 0;
                    } else {
                        die.elfobjecttype.DaDll.flagStatic = 1;
                    }

                    break;
                // A declaration-only DIE has no storage of its own; its entries are neither
                // finalized nor removed at the end, and exploreCUs later unlists any without a
                // valid address.
                case 60: // DW_AT_declaration
                    if (GetFlagValue(o, form) != 0) {
                        isDefinition = false;
                    }

                    break;
                case 58: // DW_AT_decl_file
                    die.declFile = (int)GetFormValue(o, form);
                    break;
                case 59: // DW_AT_decl_line
                    die.declLine = (int)GetFormValue(o, form);
                    break;
                default:
                    skipFormValue(o, form);
                    break;
                }
            }

            o.Position = attributesStart;

            // second pass: origin, specification and type
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                // The abstract origin is read with followTypes true on die itself, so the origin's
                // name, location and type fill this variable. The saved position is restored
                // before the next attribute.
                case 49: { // DW_AT_abstract_origin
                    AddressResult origin = DW_AT_Address(o, form);
                    if (!origin.IsValid) {
                        break;
                    }

                    long originPosition = o.Position;
                    if (SeekTo(o, origin.Value)) {
                        UnitInfo unitInfo = GetUnitInfo(o.Position);
                        AbbreviationInfo abb;
                        this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                        if (abb.abbrevDef != null) {
                            uint code = Unsigned_LEB128(o);
                            if (code > 0) {
                                abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes originAbbrev);
                                eddieDieAttributes(o, originAbbrev, true, ref die, ref level);
                            }
                        }
                    }

                    o.Position = originPosition;
                    break;
                }
                // The type is walked on temp_DieInfo, a copy with byte size 0, so leaf entries
                // carry this variable's name and current address. If the address is not yet valid,
                // TypeDefinedBeforeAddressAssignment is set; the leaves then get addresses
                // relative to 0, which are shifted once the address is known.
                case 73: { // DW_AT_type
                    if (!isValid) {
                        skipFormValue(o, form);
                        break;
                    }

                    AddressResult typeReference = DW_AT_TypeAddress(o, form);
                    if (!typeReference.IsValid) {
                        break;
                    }

                    long typePosition = o.Position;
                    // A type reference beyond the file length marks the variable invalid instead
                    // of being followed.
                    if (typeReference.Value < _ELFLength) {
                        if (SeekTo(o, typeReference.Value)) {
                            UnitInfo unitInfo = GetUnitInfo(o.Position);
                            AbbreviationInfo abb;
                            this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                            if (abb.abbrevDef != null) {
                                uint code = Unsigned_LEB128(o);
                                if (code > 0) {
                                    abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes typeAbbrev);
                                    temp_DieInfo = die;
                                    temp_DieInfo.elfobjecttype.DaDll.byteSize = 0;
                                    if (!die.elfobjecttype.AddressIsValid) {
                                        die.elfobjecttype.TypeDefinedBeforeAddressAssignment = true;
                                    }

                                    if (!eddieDieAttributes(o, typeAbbrev, followTypes, ref temp_DieInfo, ref level)) {
                                        TMPRINTLN("Error while trying to explore type of " + die.elfobjecttype.DaDll.Name);
                                        isValid = false;
                                    }
                                }
                            }
                        }
                    } else {
                        TMPRINTLN("typeAddress " + typeReference.Value.ToString() + " is greater than buffer length " + _ELFLength.ToString());
                        isValid = false;
                    }

                    o.Position = typePosition;
                    break;
                }
                case 12: // DW_AT_bit_offset
                    if ((uint)GetFormValue(o, form) != 0) {
                        TMPRINTLN("Bit Offset != 0 " + die.elfobjecttype.DaDll.Name);
                        isValid = false;
                    }

                    break;
                case 13: // DW_AT_bit_size
                    if ((uint)GetFormValue(o, form) % 8 != 0) {
                        TMPRINTLN("Bit Size != 0 " + die.elfobjecttype.DaDll.Name);
                        isValid = false;
                    }

                    break;
                // A specification points to the declaring DIE. Reading it on die merges the
                // declaration's attributes, including its type, into this definition.
                case 71: { // DW_AT_specification
                    AddressResult specification = DW_AT_TypeAddress(o, form);
                    if (!specification.IsValid) {
                        break;
                    }

                    long specificationPosition = o.Position;
                    if (SeekTo(o, specification.Value)) {
                        UnitInfo unitInfo = GetUnitInfo(o.Position);
                        AbbreviationInfo abb;
                        this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                        if (abb.abbrevDef != null) {
                            uint code = Unsigned_LEB128(o);
                            if (code > 0) {
                                abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes specificationAbbrev);
                                eddieDieAttributes(o, specificationAbbrev, followTypes, ref die, ref level);
                            }
                        }
                    }

                    o.Position = specificationPosition;
                    break;
                }
                default:
                    skipFormValue(o, form);
                    break;
                }
            }

            // A definition with a name and a valid address can still be dropped by an excluded
            // prefix or by the address ranges.
            if (isDefinition) {
                string variableName = die.elfobjecttype.DaDll.Name;
                if (isValid && variableName != "" && die.elfobjecttype.AddressIsValid) {
                    if (isValid) {
                        foreach (string excludedPrefix in _excludedPrefixesList) {
                            if (die.elfobjecttype.DaDll.Name.StartsWith(excludedPrefix)) {
                                isValid = false;
                                break;
                            }
                        }

                        if (isValid && !IsInIncludedAddressRanges(die)) {
                            isValid = false;
                        }
                    }
                }

                // Kept entries are marked as having a valid address and take the variable's
                // flagStatic. If the type was walked before the address was known, the address is
                // added now; leaves at 0 and 4, with the variable later found at 0x2000, become
                // 0x2000 and 0x2004.
                if (isValid && die.elfobjecttype.AddressIsValid) {
                    for (int i = diesCount + 1; i < _DiesInfo.Count; i++) {
                        DieInfo childDie = _DiesInfo[i];
                        if (die.elfobjecttype.TypeDefinedBeforeAddressAssignment) {
                            childDie.elfobjecttype.DaDll.Address += die.elfobjecttype.DaDll.Address;
                        }

                        childDie.elfobjecttype.AddressIsValid = true;
                        childDie.elfobjecttype.DaDll.flagStatic = die.elfobjecttype.DaDll.flagStatic;
                        _DiesInfo[i] = childDie;
                    }

                    return;
                }

                // An invalid or excluded definition removes every entry its type walk added.
                for (int i = _DiesInfo.Count - 1; i > diesCount; i--) {
                    _DiesInfo.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Leaf handler for scalar types. It sets size and signedness on die and, when followTypes
        /// is set, records die with the current unit and enclosing function through AddDie. For
        /// example, int with encoding 5 and byte size 4 gives byteSize 4 and flagELFVarType 2.
        /// </summary>
        private void ReadBaseType(MemoryStream o, bool followTypes, ref DieInfo die, uint[] attributes, uint[] forms) {
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                if (attribute == 11) { // DW_AT_byte_size
                    uint byteSize = (uint)GetFormValue(o, form);
                    // A zero byte size does not overwrite a size already on die.
                    if (byteSize == 0 && die.elfobjecttype.DaDll.byteSize > 0) {
                        TMPRINTLN("pointer to void? " + die.elfobjecttype.DaDll.Name);
                        continue;
                    }

                    die.elfobjecttype.DaDll.byteSize = byteSize;
                } else if (attribute == 62) { // DW_AT_encoding
                    int encoding = (int)GetFormValue(o, form);
                    // 1: unsigned, 2: signed, 3: float
                    byte varType = 0;
                    // Encodings not listed here, such as boolean, leave flagELFVarType at 0.
                    switch (encoding) {
                    case 7: // DW_ATE_unsigned
                        varType = 1;
                        break;
                    case 5: // DW_ATE_signed
                        varType = 2;
                        break;
                    case 4: // DW_ATE_float
                        varType = 3;
                        break;
                    case 8: // DW_ATE_unsigned_char
                        varType = 1;
                        break;
                    case 6: // DW_ATE_signed_char
                        varType = 2;
                        break;
                    }

                    die.elfobjecttype.DaDll.flagELFVarType = varType;
                } else {
                    skipFormValue(o, form);
                }
            }

            // The unit name goes into moduleName. functionName comes from the enclosing function
            // when unit_module points into the unit's list.
            if (followTypes) {
                var withBlock = _UnitInfo[unitDepth];
                die.elfobjecttype.DaDll.moduleName = withBlock.name;
                die.UnitIndex = withBlock.UnitIndex;
                if (unit_module >= 0) {
                    if (withBlock.unitDependentDies.Count > unit_module) {
                        die.elfobjecttype.DaDll.functionName = withBlock.unitDependentDies[unit_module].elfobjecttype.DaDll.Name;
                    } else {
                        TMPRINTLN("index error");
                    }
                }

                AddDie(die);
            }
        }

        /// <summary>
        /// A pointer is recorded as one unsigned value of address size, or of its own byte_size
        /// when given. The pointed-to type is never walked, so no entries are produced for the
        /// target.
        /// </summary>
        private void ReadPointerType(MemoryStream o, bool followTypes, ref DieInfo die, bool readType, uint[] attributes, uint[] forms) {
            AddressResult typeReference = new AddressResult { IsValid = false };

            // a pointer is listed as an unsigned value of address size
            die.elfobjecttype.DaDll.byteSize = this._addressSize;
            die.elfobjecttype.DaDll.flagELFVarType = 1;

            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                case 73: // DW_AT_type
                    if (!readType) {
                        skipFormValue(o, form);
                        continue;
                    }

                    typeReference = DW_AT_TypeAddress(o, form);
                    continue;
                case 11: // DW_AT_byte_size
                    die.elfobjecttype.DaDll.byteSize = (uint)GetFormValue(o, form);
                    continue;
                default:
                    skipFormValue(o, form);
                    continue;
                }
            }

            // With a type reference, the entry is recorded only if the target position reads a
            // nonzero code and the unit has a table. The stream is restored either way.
            if (typeReference.IsValid) {
                long position = o.Position;
                if (SeekTo(o, typeReference.Value)) {
                    UnitInfo unitInfo = GetUnitInfo(o.Position);
                    AbbreviationInfo abb;
                    this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                    if (Unsigned_LEB128(o) > 0 && abb.abbrevDef != null) {
                        if (followTypes) {
                            var withBlock = _UnitInfo[unitDepth];
                            die.elfobjecttype.DaDll.moduleName = withBlock.name;
                            die.UnitIndex = withBlock.UnitIndex;
                            if (unit_module >= 0) {
                                if (withBlock.unitDependentDies.Count > unit_module) {
                                    die.elfobjecttype.DaDll.functionName = withBlock.unitDependentDies[unit_module].elfobjecttype.DaDll.Name;
                                } else {
                                    TMPRINTLN("index error");
                                }
                            }

                            AddDie(die);
                        }
                    }
                }

                o.Position = position;
                return;
            }

            // Without a type reference, as for a pointer to void, the entry is recorded directly.
            if (followTypes) {
                var withBlock = _UnitInfo[unitDepth];
                die.elfobjecttype.DaDll.moduleName = withBlock.name;
                die.UnitIndex = withBlock.UnitIndex;
                if (unit_module >= 0) {
                    if (withBlock.unitDependentDies.Count > unit_module) {
                        die.elfobjecttype.DaDll.functionName = withBlock.unitDependentDies[unit_module].elfobjecttype.DaDll.Name;
                    } else {
                        TMPRINTLN("index error");
                    }
                }

                AddDie(die);
            }
        }

        /// <summary>
        /// With the range list off, every entry passes. Otherwise the entry's first and last byte
        /// must fall inside the same range; 0x1000 to 0x1FFF accepts 4 bytes at 0x1FFC, ending at
        /// 0x1FFF, but not 8 bytes there.
        /// </summary>
        private bool IsInIncludedAddressRanges(DieInfo die) {
            bool included = false;
            if (!_useIncludedAddressRangesList) {
                included = true;
            } else {
                foreach (AddressRange addressRange in includedAddressesRange) {
                    if (die.elfobjecttype.DaDll.Address >= addressRange.startAddress &&
                        die.elfobjecttype.DaDll.Address + die.elfobjecttype.DaDll.byteSize - 1 <= addressRange.endAddress) {
                        included = true;
                        break;
                    }
                }
            }

            return included;
        }

        /// <summary>
        /// typedef, const and volatile add nothing of their own. The target type is read into the
        /// same die, so the leaf it reaches records die under the variable's name. The target must
        /// lie inside the stream, and the position is restored afterwards.
        /// </summary>
        private void ReadTypeModifier(MemoryStream o, bool followTypes, ref DieInfo die, ref int level, bool readType, uint[] attributes, uint[] forms) {
            AddressResult typeReference = new AddressResult { IsValid = false };
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                if (attribute == 73) { // DW_AT_type
                    if (!readType) {
                        skipFormValue(o, forms[i]);
                    } else {
                        typeReference = DW_AT_TypeAddress(o, forms[i]);
                    }
                } else {
                    skipFormValue(o, forms[i]);
                }
            }

            if (typeReference.IsValid && typeReference.Value < o.Length) {
                long position = o.Position;
                if (SeekTo(o, typeReference.Value)) {
                    UnitInfo unitInfo = GetUnitInfo(o.Position);
                    AbbreviationInfo abb;
                    this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                    if (abb.abbrevDef != null) {
                        uint code = Unsigned_LEB128(o);
                        if (code > 0) {
                            abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes typeAbbrev);
                            eddieDieAttributes(o, typeAbbrev, followTypes, ref die, ref level);
                        }
                    }
                }

                o.Position = position;
            }
        }

        /// <summary>
        /// Handles an array. The element type is walked with a copy whose name ends in a unique
        /// placeholder, producing template entries for one element at the array's address. The
        /// subrange children then append each dimension's size to die.varArraySizes, and
        /// updListOfVarArrays_IfIsSymbolicArray replaces the templates with one copy per element.
        /// firstDieIndex marks where the templates start. A declaration-only array does not follow
        /// its type, and its children are left to the generic child walk.
        /// </summary>
        private void ReadArrayType(MemoryStream o, AbbreviationAttributes abbrev, bool followTypes, ref DieInfo die, ref int level, ref bool childrenHandled, ref DieInfo temp_DieInfo, bool readType, uint[] attributes, uint[] forms) {
            bool isDefinition = true;
            int firstDieIndex = _DiesInfo.Count - 1;
            AddressResult typeReference = new AddressResult { Value = 0, IsValid = false };
            string placeholder = NextPlaceholder();
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                case 9: // DW_AT_ordering
                    die.ordering = (byte)GetFormValue(o, form);
                    break;
                case 13: // DW_AT_bit_size
                    die.elfobjecttype.DaDll.bitSize = (uint)GetFormValue(o, form);
                    break;
                case 11: // DW_AT_byte_size
                    die.elfobjecttype.DaDll.byteSize = (uint)GetFormValue(o, form);
                    break;
                case 73: // DW_AT_type
                    if (!readType) {
                        skipFormValue(o, form);
                    } else {
                        typeReference = DW_AT_TypeAddress(o, form);
                    }

                    break;
                case 60: // DW_AT_declaration
                    if (GetFlagValue(o, form) != 0) {
                        isDefinition = false;
                    }

                    break;
                default:
                    skipFormValue(o, form);
                    break;
                }
            }

            if (isDefinition) {
                if (typeReference.IsValid) {
                    long position = o.Position;
                    if (SeekTo(o, typeReference.Value)) {
                        UnitInfo unitInfo = GetUnitInfo(o.Position);
                        AbbreviationInfo abb;
                        this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                        if (abb.abbrevDef != null) {
                            uint code = Unsigned_LEB128(o);
                            if (code > 0) {
                                abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes elementAbbrev);
                                temp_DieInfo = die;
                                // The placeholder keeps template names apart until
                                // ReplicateArrayItems substitutes the index text; tab with
                                // placeholder {7} yields templates named like tab{7}.
                                temp_DieInfo.elfobjecttype.DaDll.Name = die.elfobjecttype.DaDll.Name + placeholder;
                                temp_DieInfo.elfobjecttype.DaDll.byteSize = 0;
                                temp_DieInfo.elfobjecttype.DaDll.bitSize = 0;
                                eddieDieAttributes(o, elementAbbrev, followTypes, ref temp_DieInfo, ref level);
                                // die takes the element's size here, and ReplicateArrayItems uses
                                // it as the stride.
                                die.elfobjecttype.DaDll.byteSize = temp_DieInfo.elfobjecttype.DaDll.byteSize;
                                die.elfobjecttype.DaDll.bitSize = temp_DieInfo.elfobjecttype.DaDll.bitSize;
                            }
                        }
                    }

                    o.Position = position;
                }

                if (abbrev.hasChildren) {
                    childrenHandled = true;
                    // Subranges are read into die itself, so varArraySizes grows by one per
                    // dimension. An unnamed array's children are only skipped.
                    if (die.elfobjecttype.DaDll.Name != "") {
                        UnitInfo unitInfo = GetUnitInfo(o.Position);
                        AbbreviationInfo abb;
                        this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                        uint code;
                        while ((code = Unsigned_LEB128(o)) != 0) {
                            abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes subrangeAbbrev);
                            eddieDieAttributes(o, subrangeAbbrev, followTypes, ref die, ref level);
                        }

                        updListOfVarArrays_IfIsSymbolicArray(followTypes, ref die, firstDieIndex, placeholder);
                        return;
                    }

                    skipnested(o, abbrev);
                }
            }
        }

        /// <summary>
        /// Leaf handler for enumerations, listed as a signed value of the declared size. The
        /// enumeration's own name is read only to advance the stream, so die keeps the variable's
        /// name. Enumerator children are left to the generic child walk in eddieDieAttributes.
        /// </summary>
        private DieInfo ReadEnumeration(MemoryStream o, bool followTypes, ref DieInfo die, uint[] attributes, uint[] forms) {
            // enumerations are listed as signed values
            die.elfobjecttype.DaDll.flagELFVarType = 2;
            uint byteSize = 0;
            uint bitSize = 0;

            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                case 3: // DW_AT_name
                    DW_AT_Name(o, form);
                    break;
                case 13: // DW_AT_bit_size
                    bitSize = (uint)GetFormValue(o, form);
                    break;
                case 11: // DW_AT_byte_size
                    byteSize = (uint)GetFormValue(o, form);
                    break;
                default:
                    skipFormValue(o, form);
                    break;
                }
            }

            die.elfobjecttype.DaDll.byteSize = byteSize;
            die.elfobjecttype.DaDll.bitSize = bitSize;
            if (followTypes) {
                var withBlock1 = _UnitInfo[unitDepth];
                die.elfobjecttype.DaDll.moduleName = withBlock1.name;
                die.UnitIndex = withBlock1.UnitIndex;
                if (unit_module >= 0) {
                    if (withBlock1.unitDependentDies.Count > unit_module) {
                        die.elfobjecttype.DaDll.functionName = withBlock1.unitDependentDies[unit_module].elfobjecttype.DaDll.Name;
                    } else {
                        TMPRINTLN("index error");
                    }
                }

                AddDie(die);
            }

            return die;
        }

        /// <summary>
        /// Adds one dimension to die.varArraySizes, set to upper_bound + 1 or to count, so
        /// upper_bound 9 gives 10. The lower bound is skipped. A subrange with neither attribute
        /// leaves 0, which later makes the array unlistable.
        /// </summary>
        private DieInfo ReadSubrange(MemoryStream o, ref DieInfo die, uint[] attributes, uint[] forms) {
            Array.Resize(ref die.varArraySizes, die.varArraySizes.Count() + 1);
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                uint form = forms[i];
                switch (attribute) {
                case 34: // DW_AT_lower_bound
                    skipFormValue(o, form);
                    break;
                case 47: // DW_AT_upper_bound
                    long upperBound = GetFormValue(o, form);
                    die.varArraySizes[die.varArraySizes.GetUpperBound(0)] = (uint)upperBound + 1;
                    break;
                case 55: // DW_AT_count
                    uint count = (uint)GetFormValue(o, form);
                    die.varArraySizes[die.varArraySizes.GetUpperBound(0)] = count;
                    break;
                default:
                    skipFormValue(o, form);
                    break;
                }
            }

            return die;
        }

        /// <summary>
        /// Reads a function's name and declaration position. An abstract origin is followed with
        /// followTypes false, so it only supplies those values. A named function with a known file
        /// and line, lying in the unit being walked, is appended to that unit's unitDependentDies
        /// and becomes the enclosing function through unit_module; a childless one clears
        /// unit_module at once.
        /// </summary>
        private void ReadSubprogram(MemoryStream o, AbbreviationAttributes abbrev, ref DieInfo die, ref int level, out bool isFunction, out bool isAbstractOrInlined, uint[] attributes, uint[] forms) {
            isFunction = true;
            isAbstractOrInlined = false;
            for (int i = 0; i < attributes.Length; i++) {
                uint attribute = attributes[i];
                switch (attribute) {
                case 49: // DW_AT_abstract_origin
                    isAbstractOrInlined = true;
                    AddressResult origin = DW_AT_Address(o, forms[i]);
                    if (!origin.IsValid) {
                        break;
                    }

                    long position = o.Position;
                    if (SeekTo(o, origin.Value)) {
                        UnitInfo originUnit = GetUnitInfo(o.Position);
                        AbbreviationInfo abb;
                        this._AbbreviationEntries.TryGetValue(originUnit.AbbrevOffset, out abb);
                        if (abb.abbrevDef != null) {
                            uint code = Unsigned_LEB128(o);
                            if (code > 0) {
                                abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes originAbbrev);
                                eddieDieAttributes(o, originAbbrev, false, ref die, ref level);
                            }
                        }
                    }

                    o.Position = position;
                    break;
                case 3: // DW_AT_name
                    die.elfobjecttype.DaDll.Name = DW_AT_Name(o, forms[i]);
                    break;
                case 58: // DW_AT_decl_file
                    die.declFile = (int)GetFormValue(o, forms[i]);
                    break;
                case 59: // DW_AT_decl_line
                    die.declLine = (int)GetFormValue(o, forms[i]);
                    break;
                case 32: // DW_AT_inline
                    die.inlineValue = (int)GetFormValue(o, forms[i]);
                    break;
                default:
                    skipFormValue(o, forms[i]);
                    break;
                }
            }

            isAbstractOrInlined = isAbstractOrInlined || die.inlineValue == 0 || abbrev.declarationTag == 29;
            // GetUnitInfo returns a copy of the unit, but unitDependentDies is a shared list, so
            // the Add reaches the stored unit.
            UnitInfo unitInfo = GetUnitInfo(o.Position);
            // The UnitIndex test keeps DIEs reached through references into other units out of
            // this unit's list.
            if (die.elfobjecttype.DaDll.Name != "" && die.declFile >= 0 && die.declLine >= 0 && unitInfo.UnitIndex == unitDepth) {
                unitInfo.unitDependentDies.Add(die);
                unit_module = unitInfo.unitDependentDies.Count - 1;
            }

            if (!abbrev.hasChildren) {
                unit_module = -1;
            }
        }

        /// <summary>
        /// A lexical block contributes only through an abstract origin, read with followTypes
        /// false. Its children, the block's local variables, are walked afterwards by
        /// eddieDieAttributes.
        /// </summary>
        private void ReadLexicalBlock(MemoryStream o, AbbreviationAttributes abbrev, ref DieInfo die, ref int level) {
            if (abbrev.attributeNamesAttributeFormsDictionary != null) {
                UInt32[] AttrArray = abbrev.attributeNamesAttributeFormsDictionary.Keys.ToArray();
                UInt32[] FormArray = abbrev.attributeNamesAttributeFormsDictionary.Values.ToArray();
                for (int i = 0; i < AttrArray.Length; i++) {
                    if (AttrArray[i] == 49) { // DW_AT_abstract_origin
                        AddressResult origin = DW_AT_Address(o, FormArray[i]);
                        long position = o.Position;
                        if (SeekTo(o, origin.Value)) {
                            UnitInfo unitInfo = GetUnitInfo(o.Position);
                            AbbreviationInfo abb;
                            this._AbbreviationEntries.TryGetValue(unitInfo.AbbrevOffset, out abb);
                            if (abb.abbrevDef != null) {
                                uint code = Unsigned_LEB128(o);
                                if (code > 0) {
                                    abb.abbrevDef.TryGetValue(code, out AbbreviationAttributes originAbbrev);
                                    eddieDieAttributes(o, originAbbrev, false, ref die, ref level);
                                }
                            }
                        }

                        o.Position = position;
                    } else {
                        skipFormValue(o, FormArray[i]);
                    }
                }
            }
        }

        /// <summary>
        /// Stores the unit's name as its file name with every dot turned into an underscore, so
        /// src/motor.c becomes motor_c. If Path.GetFileName throws, the raw name is kept. The
        /// changed copy must be written back because UnitInfo is a struct.
        /// </summary>
        private void ReadCompileUnit(MemoryStream o, uint[] attributes, uint[] forms) {
            for (int i = 0; i < attributes.Length; i++) {
                if (attributes[i] == 3) { // DW_AT_name
                    UnitInfo unitInfo = _UnitInfo[unitDepth];
                    string unitName = DW_AT_Name(o, forms[i]);
                    try {
                        unitInfo.name = Path.GetFileName(unitName).Replace(".", "_");
                    } catch (Exception ex) {
                        unitInfo.name = unitName;
                        TMPRINTLN(unitName + " " + ex.Message);
                    }

                    _UnitInfo[unitDepth] = unitInfo;
                } else {
                    skipFormValue(o, forms[i]);
                }
            }
        }

        /// <summary>
        /// Records an entry unless its name is empty or starts with a dot. Once an Add throws,
        /// _maxDiesCount freezes the list at its current size, and later entries are dropped.
        /// </summary>
        private void AddDie(DieInfo die) {
            if (die.elfobjecttype.DaDll.Name != "" && !die.elfobjecttype.DaDll.Name.StartsWith(".")) {
                if (_maxDiesCount <= 0 || _DiesInfo.Count < _maxDiesCount) {
                    try {
                        _DiesInfo.Add(die);
                    } catch (Exception ex) {
                        TMPRINTLN("Cannot store !!!! : " + die.elfobjecttype.DaDll.Name + "  " + ex.Message);
                        _maxDiesCount = _DiesInfo.Count;
                    }
                }
            }
        }

        /// <summary>
        /// Reads a constant attribute in any data form. A block form is read as a 2, 4 or 8 byte
        /// value when its length says so. Forms not listed return 0 without reading.
        /// </summary>
        private long GetFormValue(MemoryStream o, uint form) {
            long value = 0;
            switch (form) {
            case 11: // DW_FORM_data1
                value = Assignement_byte(o);
                break;
            case 5: // DW_FORM_data2
                value = EndianessAwareAssignement_UInt16(o);
                break;
            case 6: // DW_FORM_data4
                value = EndianessAwareAssignement_UInt32(o);
                break;
            case 7: // DW_FORM_data8
                value = (long)EndianessAwareAssignement_UInt64(o);
                break;
            case 13: // DW_FORM_sdata
                value = Signed_LEB128(o);
                break;
            case 15: // DW_FORM_udata
                value = Unsigned_LEB128(o);
                break;
            case 9: // DW_FORM_block
                switch (Unsigned_LEB128(o)) {
                case 2:
                    value = EndianessAwareAssignement_UInt16(o);
                    break;
                case 4:
                    value = EndianessAwareAssignement_UInt32(o);
                    break;
                case 8:
                    value = (long)EndianessAwareAssignement_UInt64(o);
                    break;
                }

                break;
            }

            return value;
        }

        /// <summary>
        /// flag_present carries no data and means set. flag and data1 hold one byte. Any other form
        /// counts as clear and reads nothing.
        /// </summary>
        private byte GetFlagValue(MemoryStream o, uint form) {
            if (form == 12) { // DW_FORM_flag
                return (byte)o.ReadByte();
            }

            if (form == 25) { // DW_FORM_flag_present
                return 1;
            }

            if (form == 11) { // DW_FORM_data1
                return Assignement_byte(o);
            }

            return 0;
        }

        /**
         * DW_AT_TypeAddress
         **/
        private AddressResult DW_AT_TypeAddress(MemoryStream o, uint form) {
            // Resolves a type or specification reference to an absolute stream position.
            // Unit-relative forms are read first, then added to the UnitOffset of the unit
            // containing the position after the value. ref_addr counts from the start of
            // .debug_info. DW_FORM_indirect loops again with the form it names.
            AddressResult result = new AddressResult {
                Value = 0,
                IsValid = true
            };
            bool indirect;
            do {
                indirect = false;
                switch (form) {
                case 1: // DW_FORM_addr
                    switch (_addressSize) {
                    case 1:
                        result.Value = Assignement_byte(o);
                        break;
                    case 2:
                        result.Value = EndianessAwareAssignement_UInt16(o);
                        break;
                    case 4:
                        result.Value = EndianessAwareAssignement_UInt32(o);
                        break;
                    case 8:
                        try {
                            result.Value = (long)EndianessAwareAssignement_UInt64(o);
                        } catch {
                            result.IsValid = false;
                        }

                        break;
                    }

                    break;
                case 10: // DW_FORM_block1
                    byte blockLength1 = Assignement_byte(o);
                    result = EvaluateExpression(o, blockLength1);
                    break;
                case 3: // DW_FORM_block2
                    ushort blockLength2 = EndianessAwareAssignement_UInt16(o);
                    result = EvaluateExpression(o, blockLength2);
                    break;
                case 4: // DW_FORM_block4
                    uint blockLength4 = EndianessAwareAssignement_UInt32(o);
                    result = EvaluateExpression(o, blockLength4);
                    break;
                case 9: // DW_FORM_block
                    uint blockLength = Unsigned_LEB128(o);
                    result = EvaluateExpression(o, blockLength);
                    break;
                case 17: // DW_FORM_ref1
                    byte offset1 = Assignement_byte(o);
                    try {
                        result.Value = GetUnitInfo(o.Position).UnitOffset + offset1;
                    } catch {
                        result.IsValid = false;
                    }

                    break;
                case 18: // DW_FORM_ref2
                    ushort offset2 = EndianessAwareAssignement_UInt16(o);
                    try {
                        result.Value = GetUnitInfo(o.Position).UnitOffset + offset2;
                    } catch {
                        result.IsValid = false;
                    }

                    break;
                case 19: // DW_FORM_ref4
                    uint offset4 = EndianessAwareAssignement_UInt32(o);
                    try {
                        result.Value = GetUnitInfo(o.Position).UnitOffset + offset4;
                    } catch {
                        result.IsValid = false;
                    }

                    break;
                case 20: // DW_FORM_ref8
                    ulong offset8 = EndianessAwareAssignement_UInt64(o);
                    try {
                        result.Value = GetUnitInfo(o.Position).UnitOffset + (long)offset8;
                    } catch {
                        result.IsValid = false;
                    }

                    break;
                case 21: // DW_FORM_ref_udata
                    uint offsetInUnit = Unsigned_LEB128(o);
                    try {
                        result.Value = GetUnitInfo(o.Position).UnitOffset + offsetInUnit;
                    } catch {
                        result.IsValid = false;
                    }

                    break;
                case 16: // DW_FORM_ref_addr
                    switch (GetUnitInfo(o.Position).Version <= 2 ? _addressSize : 4u) {
                    case 1:
                        try {
                            result.Value = _debug_info_section.SectionOffset + Assignement_byte(o);
                        } catch {
                            result.IsValid = false;
                        }

                        break;
                    case 2:
                        try {
                            result.Value = _debug_info_section.SectionOffset + EndianessAwareAssignement_UInt16(o);
                        } catch {
                            result.IsValid = false;
                        }

                        break;
                    case 4:
                        try {
                            result.Value = _debug_info_section.SectionOffset + EndianessAwareAssignement_UInt32(o);
                        } catch {
                            result.IsValid = false;
                        }

                        break;
                    case 8:
                        try {
                            result.Value = _debug_info_section.SectionOffset + (long)EndianessAwareAssignement_UInt64(o);
                        } catch {
                            result.IsValid = false;
                        }

                        break;
                    }

                    break;
                case 22: // DW_FORM_indirect
                    indirect = true;
                    form = Unsigned_LEB128(o);
                    break;
                }
            } while (indirect);

            return result;
        }

        /// <summary>
        /// Finds the unit containing a position: the last unit whose UnitOffset is below it, or
        /// unit 0 when none is. With units at 0x100, 0x300 and 0x500, position 0x320 gives index 1,
        /// while 0x300 itself gives index 0. Each result is cached by exact position, so repeated
        /// lookups skip the scan.
        /// </summary>
        private UnitInfo GetUnitInfo(long position) {
            int unitIndex;
            if (unit_GetUnitIndexFromDieAddress.TryGetValue(position, out unitIndex)) {
                return _UnitInfo[unitIndex];
            }

            for (int i = 0; i < _UnitInfo.Count; i++) {
                if (_UnitInfo[i].UnitOffset >= position) {
                    break;
                }

                unitIndex = i;
            }

            unit_GetUnitIndexFromDieAddress.Add(position, unitIndex);
            return _UnitInfo[unitIndex];
        }

        /// <summary>
        /// An offset past the end of .debug_str gives an empty name. With the section at 0x8000 and
        /// size 0x100, offset 0x100 points to 0x8100, past the last byte 0x80FF. The stream
        /// position is restored after reading.
        /// </summary>
        private string DW_GetName(MemoryStream o, uint offset) {
            if ((ulong)(_debug_str_section.SectionOffset + (long)offset) > (ulong)(_debug_str_section.SectionOffset + _debug_str_section.SectionSize - 1)) {
                return "";
            }

            long position = o.Position;
            string name = "";
            if (SeekTo(o, _debug_str_section.SectionOffset + offset)) {
                name = GetStringValue(o, 0);
            }

            o.Position = position;
            return name;
        }

        /// <summary>
        /// Reads bytes until one below 32, the end of the file, or maxLength bytes when maxLength
        /// is positive. The stopping byte is consumed but not kept. The collected bytes are decoded
        /// as UTF-8 from the shared buffer.
        /// </summary>
        private string GetStringValue(MemoryStream o, int maxLength) {
            int length = 0;
            while (o.Position < _ELFLength) {
                byte value = (byte)o.ReadByte();
                if (value < 32) {
                    break;
                }

                if (length == _auxNameArray.Length) {
                    Array.Resize(ref _auxNameArray, _auxNameArray.Length * 2);
                }

                _auxNameArray[length++] = value;
                if (maxLength > 0 && length == maxLength) {
                    break;
                }
            }

            return Encoding.UTF8.GetString(_auxNameArray, 0, length);
        }

        /// <summary>
        /// Parses .debug_abbrev into one table per offset. Each entry is a ULEB128 code, a tag, a
        /// children byte, and attribute name and form pairs ending in 0,0. Code 0 closes the
        /// current table, which is stored under the offset where it began.
        /// </summary>
        private Consts.DWARF_ANALYSIS_RESULTCODE GetAbbreviations2(MemoryStream buffer, ref string errordetail) {
            try {
                _AbbreviationEntries = new Dictionary<long, AbbreviationInfo>();
                AbbreviationInfo currentTable = default(AbbreviationInfo);
                currentTable.abbrevDef = new Dictionary<uint, AbbreviationAttributes>();
                AbbreviationAttributes currentEntry = default(AbbreviationAttributes);
                currentEntry.attributeNamesAttributeFormsDictionary = new Dictionary<uint, uint>();
                int duplicateCount = 0;
                long sectionStart = _debug_abbrev_section.SectionOffset;
                long sectionEnd = _debug_abbrev_section.SectionOffset + _debug_abbrev_section.SectionSize - 1;
                buffer.Seek(sectionStart, SeekOrigin.Begin);
                long tableOffset = 0;
                do {
                    uint code = Unsigned_LEB128(buffer);
                    if (code == 0) {
                        // The first table stored at a given offset is kept. After a table closes,
                        // the end of the section is checked before anything further is read.
                        if (!_AbbreviationEntries.ContainsKey(tableOffset)) {
                            _AbbreviationEntries.Add(tableOffset, currentTable);
                        }

                        currentTable = default(AbbreviationInfo);
                        currentTable.abbrevDef = new Dictionary<uint, AbbreviationAttributes>();
                        if (buffer.Position > sectionEnd) {
                            return Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS;
                        }

                        // Zero bytes between tables are consumed, and the next table's offset
                        // moves past each one, so the stored offset is that of its first real
                        // code. A table closing at 0x40, followed by one padding zero, starts the
                        // next table at 0x42.
                        tableOffset = buffer.Position - sectionStart;
                        while ((code = Unsigned_LEB128(buffer)) == 0) {
                            tableOffset = buffer.Position - sectionStart;
                            if (buffer.Position > sectionEnd) {
                                return Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS;
                            }
                        }
                    }

                    currentEntry.declarationTag = Unsigned_LEB128(buffer);
                    // Only a children byte of exactly 1 counts as having children.
                    currentEntry.hasChildren = Assignement_byte(buffer) == 1;
                    uint attributeName;
                    uint attributeForm;
                    do {
                        attributeName = Unsigned_LEB128(buffer);
                        attributeForm = Unsigned_LEB128(buffer);
                        if (attributeName != 0) {
                            // repeated vendor attributes get a unique key
                            if (attributeName >= 8192 && currentEntry.attributeNamesAttributeFormsDictionary.ContainsKey(attributeName)) {
                                // duplicateCount restarts with each entry, so the second
                                // occurrence of such an attribute gets key 16383 + 1 = 16384 and
                                // the third gets 16385.
                                duplicateCount++;
                                attributeName = (uint)(16383 + duplicateCount);
                            }

                            if (!currentEntry.attributeNamesAttributeFormsDictionary.ContainsKey(attributeName)) {
                                currentEntry.attributeNamesAttributeFormsDictionary.Add(attributeName, attributeForm);
                            }
                        } else {
                            // The pair 0,0 ends the entry. It is stored under its code unless this
                            // table already has that code, and a fresh entry is started.
                            if (!currentTable.abbrevDef.ContainsKey(code)) {
                                currentTable.abbrevDef.Add(code, currentEntry);
                            }

                            currentEntry = default(AbbreviationAttributes);
                            currentEntry.attributeNamesAttributeFormsDictionary = new Dictionary<uint, uint>();
                            duplicateCount = 0;
                        }
                    } while (attributeName > 0);
                } while (buffer.Position <= sectionEnd);

                return Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS;
            } catch (Exception e) {
                // Any exception while reading the section ends the parse with UNHANDLED_ERROR and
                // its message.
                TMPRINTLN("Error in GetAbbreviations2: " + e.Message);
                errordetail = e.Message;
                return Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR;
            }
        }

        /// <summary>
        /// Decodes unsigned LEB128: 7 bits per byte, least significant group first, continuing
        /// while the top bit is set. E5 8E 26 gives 0x65 + (0x0E &lt;&lt; 7) + (0x26 &lt;&lt; 14) =
        /// 624485. At the end of the stream it returns 0 without reading, which callers treat as a
        /// null code.
        /// </summary>
        public uint Unsigned_LEB128(MemoryStream reader) {
            if (reader.Position >= reader.Length) {
                return 0;
            }

            uint result = 0;
            byte shift = 0;
            while (true) {
                byte value = (byte)reader.ReadByte();
                byte lowBits = (byte)(value & 127);
                result |= (uint)lowBits << shift;
                if (value >> 7 == 0) {
                    break;
                }

                shift += 7;
            }

            return result;
        }

        /// <summary>
        /// Decodes signed LEB128. After the last byte, if fewer than 32 bits were filled and bit 6
        /// of that byte is set, all higher bits are set. For example, 7F gives 127 with shift 7,
        /// and bit 6 is set, so 127 | -128 = -1. At the end of the stream it returns 0.
        /// </summary>
        public int Signed_LEB128(MemoryStream reader) {
            if (reader.Position >= reader.Length) {
                return 0;
            }

            int result = 0;
            byte shift = 0;
            uint size = 32;
            byte value;
            do {
                value = (byte)reader.ReadByte();
                byte lowBits = (byte)(value & 127);
                result |= lowBits << shift;
                shift += 7;
            } while ((byte)(value & 128) >> 7 != 0);

            if (shift < size && (value & 64) >> 6 == 1) {
                result |= -(1 << shift);
            }

            return result;
        }

        /// <summary>
        /// Returns {1}, {2} and so on, one per call.
        /// </summary>
        private string NextPlaceholder() {
            _placeholderCounter++;
            return "{" + _placeholderCounter.ToString() + "}";
        }

        private void TMPRINTLN(string message) {
        }

        // arrayDie.elfobjecttype.DaDll.byteSize is the length of one element
        private void ReplicateArrayItems(bool followTypes, DieInfo arrayDie, uint elementsCount, int firstDieIndex, uint diesCount, string[] indexStrings, string placeholder, ref int firstCopyIndex) {
            // For each element, every template from firstDieIndex + 1 to diesCount - 1 is copied.
            // The copy's address moves by element times the element size, and its placeholder is
            // replaced by that element's index text; 3 elements of 2 bytes and one template at
            // 0x3000 give copies at 0x3000, 0x3002 and 0x3004. Copies are appended after the
            // templates, element by element, and firstCopyIndex records where the first one went.
            if (followTypes) {
                UnitInfo unitInfo = _UnitInfo[unitDepth];
                for (uint element = 0; element < elementsCount; element++) {
                    string indexString = indexStrings[(int)element];
                    uint elementOffset = element * arrayDie.elfobjecttype.DaDll.byteSize;
                    for (int i = firstDieIndex + 1; i < diesCount; i++) {
                        DieInfo sourceDie = _DiesInfo[i];
                        DieInfo temp_DieInfo;
                        temp_DieInfo = default(DieInfo);
                        temp_DieInfo.Reset();
                        temp_DieInfo = sourceDie;
                        // All copies share the array's varArraySizes array.
                        temp_DieInfo.varArraySizes = arrayDie.varArraySizes;
                        temp_DieInfo.elfobjecttype.DaDll.Address = sourceDie.elfobjecttype.DaDll.Address + elementOffset;
                        temp_DieInfo.elfobjecttype.DaDll.Name = sourceDie.elfobjecttype.DaDll.Name.Replace(placeholder, indexString);
                        // Module, unit and function come from the unit being walked, as in the
                        // leaf handlers.
                        temp_DieInfo.elfobjecttype.DaDll.moduleName = unitInfo.name;
                        temp_DieInfo.UnitIndex = unitInfo.UnitIndex;
                        if (unit_module >= 0) {
                            if (unitInfo.unitDependentDies.Count > unit_module) {
                                temp_DieInfo.elfobjecttype.DaDll.functionName = unitInfo.unitDependentDies[unit_module].elfobjecttype.DaDll.Name;
                            } else {
                                TMPRINTLN("index error");
                            }
                        }

                        AddDie(temp_DieInfo);
                        if (firstCopyIndex == -1) {
                            firstCopyIndex = _DiesInfo.Count - 1;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Decides whether an array's templates become listed elements. A dimension of 0, an
        /// excluded name prefix, or a position outside the included ranges removes all templates.
        /// The range test runs while byteSize is still one element's size, so it checks only the
        /// first element's span.
        /// </summary>
        private void updListOfVarArrays_IfIsSymbolicArray(bool followTypes, ref DieInfo arrayDie, int firstDieIndex, string placeholder) {
            bool isListableArray = true;
            for (int k = 0; k <= arrayDie.varArraySizes.GetUpperBound(0); k++) {
                if (arrayDie.varArraySizes[k] <= 0) {
                    isListableArray = false;
                    break;
                }
            }

            foreach (string excludedPrefix in _excludedPrefixesList) {
                if (arrayDie.elfobjecttype.DaDll.Name.StartsWith(excludedPrefix)) {
                    isListableArray = false;
                    break;
                }
            }

            if (!IsInIncludedAddressRanges(arrayDie)) {
                isListableArray = false;
            }

            if (!isListableArray) {
                int count = _DiesInfo.Count;
                _DiesInfo.RemoveRange(firstDieIndex + 1, count - firstDieIndex - 1);
                return;
            }

            try {
                uint diesCount = (uint)_DiesInfo.Count;
                // The element count is the product of all dimensions; sizes 2 and 3 give 6.
                uint elementsCount = 1;
                for (int k = 0; k <= arrayDie.varArraySizes.GetUpperBound(0); k++) {
                    elementsCount *= arrayDie.varArraySizes[k];
                }

                var indexStrings = new string[(int)elementsCount];
                // Index strings are built in row-major order with the last index changing fastest,
                // matching the element order used for addresses. For sizes 2 and 3 the order is
                // (0,0), (0,1), (0,2), (1,0) and so on. Only 1 to 3 dimensions get index strings.
                if (arrayDie.varArraySizes.Length == 1) {
                    for (int i = 0; i < elementsCount; i++) {
                        indexStrings[i] = ArrayIndexString.IndexString(i);
                    }
                } else if (arrayDie.varArraySizes.Length == 2) {
                    int index = 0;
                    for (int i = 0; i < arrayDie.varArraySizes[0]; i++) {
                        for (int j = 0; j < arrayDie.varArraySizes[1]; j++) {
                            indexStrings[index] = ArrayIndexString.IndexString(i) + ArrayIndexString.IndexString(j);
                            index++;
                        }
                    }
                } else if (arrayDie.varArraySizes.Length == 3) {
                    int index = 0;
                    for (int i = 0; i < arrayDie.varArraySizes[0]; i++) {
                        for (int j = 0; j < arrayDie.varArraySizes[1]; j++) {
                            for (int k = 0; k < arrayDie.varArraySizes[2]; k++) {
                                indexStrings[index] = ArrayIndexString.IndexString(i) + ArrayIndexString.IndexString(j) + ArrayIndexString.IndexString(k);
                                index++;
                            }
                        }
                    }
                }

                int firstCopyIndex = -1;
                ReplicateArrayItems(followTypes, arrayDie, elementsCount, firstDieIndex, diesCount, indexStrings, placeholder, ref firstCopyIndex);
                // byteSize becomes the whole array's size, so 3 elements of 2 bytes give 6.
                arrayDie.elfobjecttype.DaDll.byteSize *= elementsCount;
                // Delete the element templates which are now useless
                if ((int)((long)diesCount - firstDieIndex - 1) > 0) {
                    _DiesInfo.RemoveRange(firstDieIndex + 1, (int)((long)diesCount - firstDieIndex - 1));
                    // The removed templates come before the copies, so firstCopyIndex moves down
                    // by their count. With one template at 10 and copies starting at 11, the first
                    // copy ends at 10.
                    firstCopyIndex -= (int)((long)diesCount - firstDieIndex - 1);
                    // If that first copy is named _varName, Analyze reads up to the array's byte
                    // size as the variable's value.
                    if (_varValueLength == -1 && _DiesInfo[firstCopyIndex].elfobjecttype.DaDll.Name == _varName) {
                        _varValueLength = (int)arrayDie.elfobjecttype.DaDll.byteSize;
                    }
                }
            } catch (Exception ex) {
                TMPRINTLN("ERROR: " + ex.Message);
                // On any failure, such as an element count too large to allocate, all templates
                // and all copies made so far are removed.
                _DiesInfo.RemoveRange(firstDieIndex + 1, _DiesInfo.Count - firstDieIndex - 1);
            }
        }
    }
}
