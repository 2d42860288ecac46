/*
 * Parses the DWARF sections of an ELF file into a tree of debug-information entries and turns
 * global variables into a name-indexed tree of SymbolValue objects with addresses, sizes and array
 * shapes. The constructor does all parsing: .debug_types units first, then .debug_info units. For
 * each unit it reads the header, loads that unit's abbreviation table from .debug_abbrev and
 * decodes the DIE stream into AbbrevEntry objects keyed by offset. Each variable entry flagged as
 * a symbol then goes to buildSymbolExpand, which makes a root SymbolValue when its type resolves
 * to a nonzero size. Members of aggregate symbols are added lazily, when SymbolsTree enumerates a
 * root or resolves a dotted path through getChild. All parsing shares the ELF file's one
 * BinaryReader, so each step seeks to its own position before reading.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using bravelia.Helpers;

namespace bravelia.Symbols.ELF.DWARF
{
    /// <summary>
    /// Built only from inside the assembly from an ELFFile; every dictionary, the unit list and the
    /// root symbols are complete once the constructor returns.
    /// </summary>
    public sealed class DWARFInfo
    {
        private readonly ELFFile eLFFile;
        private readonly ELFFile.SectionValue debugAbbrev;
        internal readonly ELFFile.SectionValue debugStr;
        internal readonly ELFFile.SectionValue debugLoc;
        /// <summary>
        /// Type-unit headers keyed by their 8-byte type signature, filled by parseDebugTypes; a
        /// later unit with the same signature replaces the earlier one.
        /// </summary>
        internal readonly IDictionary<ulong, TypeUnitHeader> typeUnitHeaderByTypeSig;
        /// <summary>
        /// DIEs of .debug_info keyed by their offset within that section; reference forms are
        /// converted to the same kind of offset, so a reference can be looked up here directly.
        /// </summary>
        private readonly IDictionary<long, AbbrevEntry> abbrevEntryByOffset;
        /// <summary>
        /// DIEs of .debug_types, kept apart from .debug_info because the two sections have
        /// independent offset spaces.
        /// </summary>
        internal readonly IDictionary<long, AbbrevEntry> abbrevEntryByOffsetTypes;
        /// <summary>
        /// Headers of every parsed unit in parse order: type units from .debug_types first, then
        /// compilation units from .debug_info.
        /// </summary>
        public readonly IList<CompilationUnitHeader> CompilationUnits;
        public readonly SymbolsTree Symbols;

        internal DWARFInfo(ELFFile elfFile)
        {
            typeUnitHeaderByTypeSig = new Dictionary<ulong, TypeUnitHeader>();
            abbrevEntryByOffset = new Dictionary<long, AbbrevEntry>();
            abbrevEntryByOffsetTypes = new Dictionary<long, AbbrevEntry>();
            CompilationUnits = new List<CompilationUnitHeader>();
            eLFFile = elfFile;
            Symbols = new SymbolsTree(this);
            // Each section lookup yields null when the ELF file lacks that section; strp decoding
            // tolerates a missing .debug_str by storing null.
            debugStr = eLFFile.Sections.FirstOrDefault(x => x.Name == ".debug_str");
            debugAbbrev = eLFFile.Sections.FirstOrDefault(x => x.Name == ".debug_abbrev");
            debugLoc = eLFFile.Sections.FirstOrDefault(x => x.Name == ".debug_loc");
            // One reader serves every section; each parse step sets the stream position before
            // reading, so no step depends on where the previous one left the stream.
            BinaryReader reader = eLFFile.Reader;

            // .debug_types is parsed before .debug_info, so type-unit headers and their DIEs
            // already exist when .debug_info entries are built.
            ELFFile.SectionValue debugTypes = eLFFile.Sections.FirstOrDefault(x => x.Name == ".debug_types");
            if (debugTypes != null)
            {
                parseDebugTypes(debugTypes, reader);
            }

            ELFFile.SectionValue debugInfo = eLFFile.Sections.FirstOrDefault(x => x.Name == ".debug_info");
            if (debugInfo != null)
            {
                parseDebugInfo(debugInfo, reader);
            }

            // Symbols are built only after both sections are parsed, because resolving a
            // variable's type follows references to DIEs that may appear later in the section.
            // Only variables from .debug_info are considered here.
            foreach (AbbrevEntry x in abbrevEntryByOffset.Values)
            {
                if (x is AbbrevEntryVariable v && v.IsSymbol)
                {
                    buildSymbolExpand(v);
                }
            }
        }

        /// <summary>
        /// Adds one level of member children to a structure, class or union symbol; other types are
        /// left untouched and stay unexpanded. Callers check IsExpanded first: containsSymbol looks
        /// only at the symbol and its ancestors, not at existing siblings, so a second call would
        /// append the members again.
        /// </summary>
        public void expandSymbol(SymbolValue symbol)
        {
            switch (symbol.Type.TAG)
            {
                case DW_TAG.structure_type:
                case DW_TAG.class_type:
                case DW_TAG.union_type:
                    foreach (AbbrevEntry x in symbol.Type.Childs)
                    {
                        if (x is AbbrevEntryMember)
                        {
                            AbbrevEntryMember childMember = (AbbrevEntryMember)x;
                            if (!symbol.containsSymbol(childMember.Name))
                            {
                                // Example: a member with BitOffset 64 starts 8 bytes after the
                                // parent's address.
                                buildSymbolExpand(childMember, symbol, symbol.Address + (ulong)childMember.BitOffset / 8);
                            }
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Creates the SymbolValue for a variable or member: resolves its type, derives its size
        /// and array shape, and either registers it as a root in Symbols or attaches it under
        /// parent. Returns without creating anything when the type cannot be used.
        /// </summary>
        private void buildSymbolExpand(AbbrevEntryVarBase varBase, SymbolValue parent = null, ulong baseAddress = 0)
        {
            uint bitOffset = varBase.getBitOffset();
            baseAddress += varBase.Location + bitOffset / 8;
            ulong size = varBase.getSize(); //data size if char array
            // A nonzero size from the variable itself takes precedence over the type's size, and
            // also stops the array code below from multiplying the size by the element count.
            bool hasSize = size > 0;

            //get type
            Stack<AbbrevEntry> typeStack = new Stack<AbbrevEntry>();
            // typeStack collects the wrapper entries (pointer, array, typedef and so on) passed on
            // the way to the sized type; entrySize receives that type's byte size and becomes the
            // stride between array elements.
            AbbrevEntry type = getTypeRef(varBase, typeStack, abbrevEntryByOffset, out var entrySize);
            if (!hasSize && type != null)
            {
                size = type.getSize();
            }
            // Variables whose type cannot be resolved, is only a declaration, is a prototyped
            // function, or has size zero produce no symbol.
            if (type == null || type.IsDeclaration || type.IsPrototyped || size == 0)
            {
                return;
            }

            List<long> arrayDimSizes = null;
            // Enumerating a Stack starts at the last pushed entry, so the array closest to the
            // resolved base type supplies the dimensions; the loop stops at the first array found.
            foreach (AbbrevEntry entry in typeStack)
            {
                if (entry.TAG == DW_TAG.array_type)
                {
                    ((AbbrevEntryArray)entry).getDimensions(out arrayDimSizes);
                }
                if (arrayDimSizes != null)
                {
                    break;
                }
            }
            long[] arrayDim = null;
            if (arrayDimSizes?.Count > 0)
            {
                // getDimensions yields upper bounds, so each dimension holds bound+1 elements.
                // Example: bounds {2, 3} give arrayDim {3, 4} and totalDim 12; without an explicit
                // size, an element size of 4 becomes 4*3*4 = 48 bytes.
                long totalDim = 1;
                foreach (long x in arrayDimSizes)
                {
                    totalDim *= (x + 1);
                    if (!hasSize) // sizeof is only ptr size --> char array
                    {
                        size *= (ulong)(x + 1); //add entry count
                    }
                }
                arrayDim = new long[arrayDimSizes.Count];
                for (int i = 0; i < arrayDim.Length; i++)
                {
                    arrayDim[i] = arrayDimSizes[i] + 1; //zero-based
                }
                long[] arrayValues = new long[arrayDimSizes.Count];
                for (long num = 0; num < totalDim; num++)
                {
                    for (int i = arrayDimSizes.Count - 1; i >= 0; i--)
                    {
                        if (arrayValues[i] == arrayDimSizes[i])
                        {
                            arrayValues[i] = 0;
                        }
                        else
                        {
                            arrayValues[i]++;
                            break;
                        }
                    }
                }
            }
            // The SymbolValue constructor links the new value into parent.Childs when a parent is
            // given, so member symbols need no further registration here.
            SymbolValue symboldValue = new SymbolValue(varBase, type, parent, baseAddress, bitOffset, size, arrayDim, entrySize);
            // Only top-level variables enter Symbols; a later variable with the same name replaces
            // the earlier one.
            if (parent == null)
            {
                Symbols[symboldValue.Name] = symboldValue;
            }
        }

        /// <summary>
        /// Decodes one DIE's attribute values from the reader, in the order and forms given by its
        /// abbreviation declaration. Values are written into that declaration's Attribute objects,
        /// so they describe the latest DIE only until the next call with the same declaration;
        /// parseDies constructs the AbbrevEntry right after this call, while the values still
        /// belong to that DIE.
        /// </summary>
        private void parseCompilationDIE(AbbrevEntry entry, BinaryReader reader, CompilationUnitHeader header, long offsetSet, long offsetDie)
        {
            foreach (var x in entry.Attributes)
            {
                var attr = x.Item2;
                DW_FORM dataForm = attr.FORM;
                bool hasNext;
                // The loop repeats only for DW_FORM.indirect, which replaces dataForm with a form
                // read from the stream and then decodes the value in that form.
                do
                {
                    hasNext = false;
                    switch (dataForm)
                    {
                        case DW_FORM.addr:
                            // Target addresses take the unit header's address size, for example 4
                            // bytes on a 32-bit target.
                            attr.Value = readValue(reader, header.AddressSize, header.ChangeEndianess);
                            break;
                        // section offsets have the width of the unit's DWARF format (4 or 8 bytes);
                        // only DWARF 2 gave ref_addr the address size
                        case DW_FORM.ref_addr:
                            attr.Value = readValue(reader, header.Version <= 2 ? header.AddressSize : header.Is64Bit ? 8 : 4, header.ChangeEndianess);
                            break;
                        case DW_FORM.sec_offset:
                            // Offsets into other sections take 4 bytes in 32-bit DWARF and 8 bytes
                            // in 64-bit DWARF, as recorded in the unit header.
                            attr.Value = readValue(reader, header.Is64Bit ? 8 : 4, header.ChangeEndianess);
                            break;
                        // The length is a ULEB128 value read first; that many raw bytes follow.
                        case DW_FORM.block:
                            {
                                int length = (int)readLEB128U(reader);
                                attr.Value = reader.ReadBytes(length);
                            }
                            break;
                        case DW_FORM.block1:
                            attr.Value = reader.ReadBytes((int)readValue(reader, 1, header.ChangeEndianess));
                            break;
                        case DW_FORM.block2:
                            attr.Value = reader.ReadBytes((int)readValue(reader, 2, header.ChangeEndianess));
                            break;
                        case DW_FORM.block4:
                            attr.Value = reader.ReadBytes((int)readValue(reader, 4, header.ChangeEndianess));
                            break;
                        case DW_FORM.strng:
                            attr.Value = ELFFile.readZeroTerminatedString(reader);
                            break;
                        case DW_FORM.strp:
                            {
                                long ofs = readValue(reader, header.Is64Bit ? 8 : 4, header.ChangeEndianess);
                                // The offset points into .debug_str, where the string is read; the
                                // value is null when the file has no such section.
                                attr.Value = debugStr?.readUTF8String(reader, ofs);
                            }
                            break;
                        // flag_present consumes no bytes from the stream; the attribute's presence
                        // alone means true.
                        case DW_FORM.flag_present:
                            attr.Value = 1;
                            break;
                        case DW_FORM.ref1:
                            // ref1, ref2, ref4, ref8 and ref_udata are offsets from the start of
                            // the unit header; adding offsetSet turns them into section offsets
                            // like the keys of the entry dictionary. Example: a ref4 value of 0x2d
                            // in a unit starting at section offset 0x400 becomes 0x42d.
                            attr.Value = offsetSet + readValue(reader, 1, header.ChangeEndianess);
                            break;
                        case DW_FORM.data1:
                        case DW_FORM.flag:
                            // Data and flag values are boxed in their unsigned natural width
                            // (byte, ushort, uint), so consumers must unbox with the matching
                            // type; data8 is boxed as long.
                            attr.Value = (byte)readValue(reader, 1, header.ChangeEndianess);
                            break;
                        case DW_FORM.ref2:
                            attr.Value = offsetSet + readValue(reader, 2, header.ChangeEndianess);
                            break;
                        case DW_FORM.data2:
                            attr.Value = (ushort)readValue(reader, 2, header.ChangeEndianess);
                            break;
                        case DW_FORM.ref4:
                            attr.Value = offsetSet + readValue(reader, 4, header.ChangeEndianess);
                            break;
                        case DW_FORM.data4:
                            attr.Value = (uint)readValue(reader, 4, header.ChangeEndianess);
                            break;
                        case DW_FORM.ref8:
                            attr.Value = offsetSet + readValue(reader, 8, header.ChangeEndianess);
                            break;
                        case DW_FORM.data8:
                            attr.Value = readValue(reader, 8, header.ChangeEndianess);
                            break;
                        case DW_FORM.ref_sig8:
                            // A type signature is kept as ulong so it matches the key type of
                            // typeUnitHeaderByTypeSig.
                            attr.Value = (ulong)readValue(reader, 8, header.ChangeEndianess);
                            break;
                        case DW_FORM.sdata:
                            // Signed LEB128, sign-extended by readLEB128S.
                            attr.Value = readLEB128S(reader);
                            break;
                        case DW_FORM.ref_udata:
                            attr.Value = offsetSet + (long)readLEB128U(reader);
                            break;
                        case DW_FORM.udata:
                            attr.Value = readLEB128U(reader);
                            break;
                        case DW_FORM.exprloc:
                            attr.Value = reader.ReadBytes((int)readLEB128U(reader));
                            break;
                        case DW_FORM.indirect: //The actual form of the attribute value is then encoded in the value field of the form indirect
                            hasNext = true;
                            dataForm = (DW_FORM)(byte)readLEB128U(reader);
                            break;
                        default:
                            // Any form not listed aborts parsing; nothing here catches the
                            // exception, so it leaves the DWARFInfo constructor.
                            throw new NotSupportedException(attr.FORM.ToString());
                    }
                } while (hasNext);
            }
        }

        /// <summary>
        /// Reads the DIE stream of one unit and rebuilds its tree: entries go under the nearest
        /// open parent or into cuHeader.RootEntries, and each is also stored in abbrevDict under
        /// its offset. A stack of open parents follows the DWARF nesting, where a null entry closes
        /// the children of the entry on top.
        /// </summary>
        private void parseDies(BinaryReader reader, CompilationUnitHeader cuHeader, long offsetSet, long offsetDieInfo, long offsetDies, long dieStreamLength, IDictionary<long, AbbrevEntry> abbrevDict)
        {
            // Each unit gets its own abbreviation table read from the offset in its header, so
            // abbreviation codes are only meaningful within one unit.
            var abbrevDecls = read_debugAbbrev(debugAbbrev, reader, cuHeader.Offset);
            Stack<AbbrevEntry> tmpStack = new Stack<AbbrevEntry>();
            long dieEndOffset = offsetDies + dieStreamLength;
            // The position must be restored here because read_debugAbbrev has just moved the
            // stream into .debug_abbrev.
            reader.BaseStream.Position = offsetDies;
            while (reader.BaseStream.Position < dieEndOffset)
            {
                // Turns the absolute stream position into the key stored for this DIE. For
                // .debug_info this is the section offset: with the section at file offset 0x1000
                // and the first DIE at 0x100B, offsetDieInfo is 0xB and a DIE at 0x1020 gets key
                // 0x20.
                long offsetDie = reader.BaseStream.Position + offsetDieInfo - offsetDies;
                ulong abbrevNum = readLEB128U(reader);
                // Code 0 is a null entry that closes the current list of children; with no open
                // parent it ends the unit's top level.
                if (abbrevNum == 0)
                {
                    if (tmpStack.Count == 0)
                    {
                        break;
                    }
                    tmpStack.Pop();
                }
                else
                {
                    if (abbrevDecls.TryGetValue(abbrevNum, out var abbrevValue))
                    {
                        parseCompilationDIE(abbrevValue, reader, cuHeader, offsetSet, offsetDieInfo);
                        // The stack top is the nearest open entry whose abbreviation declared
                        // children; it becomes the parent of this entry.
                        AbbrevEntry parentEntry = tmpStack.Count > 0 ? tmpStack.Peek() : null;
                        AbbrevEntry entry;

                        // Units, variables, arrays and members get subclasses for their specific
                        // data; structures and unions share AbbrevEntryVarBase, and every other
                        // tag becomes a plain AbbrevEntry.
                        switch (abbrevValue.TAG)
                        {
                            case DW_TAG.compile_unit:
                            case DW_TAG.partial_unit:
                            case DW_TAG.type_unit:
                                entry = new AbbrevEntryCU(parentEntry, offsetDie, abbrevValue, abbrevDict, cuHeader);
                                break;
                            case DW_TAG.variable:
                                entry = new AbbrevEntryVariable(parentEntry, offsetDie, abbrevValue, abbrevDict, eLFFile);
                                break;
                            case DW_TAG.array_type:
                                entry = new AbbrevEntryArray(parentEntry, offsetDie, abbrevValue, abbrevDict);
                                break;
                            case DW_TAG.member:
                                entry = new AbbrevEntryMember(parentEntry, offsetDie, abbrevValue, abbrevDict);
                                break;
                            case DW_TAG.structure_type:
                                entry = new AbbrevEntryVarBase(parentEntry, offsetDie, abbrevValue, abbrevDict);
                                break;
                            case DW_TAG.union_type:
                                entry = new AbbrevEntryVarBase(parentEntry, offsetDie, abbrevValue, abbrevDict);
                                break;
                            default:
                                entry = new AbbrevEntry(parentEntry, offsetDie, abbrevValue, abbrevDict);
                                break;
                        }
                        if (parentEntry != null)
                        {
                            parentEntry.Childs.Add(entry);
                        }
                        else
                        {
                            cuHeader.RootEntries.Add(entry);
                        }
                        // An existing key is overwritten, so the dictionary holds the last entry
                        // seen at an offset.
                        abbrevDict[offsetDie] = entry;
                        // Only entries with children are pushed; their children follow directly in
                        // the stream and end with a null entry that pops them.
                        if (entry.HasChilds)
                        {
                            tmpStack.Push(entry);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows type references from entry until it reaches a type with a nonzero byte size,
        /// which is returned with that size in byteSize. Wrapper types passed on the way are pushed
        /// onto typeAttrStack, outermost first, for the caller to read. Returns null with byteSize
        /// 0 when the chain ends without a sized type.
        /// </summary>
        public AbbrevEntry getTypeRef(AbbrevEntry entry, Stack<AbbrevEntry> typeAttrStack, IDictionary<long, AbbrevEntry> abbrevDict, out ulong byteSize)
        {
            byteSize = 0;
            // Aggregate, enumeration, subroutine and base types with a nonzero byte size end the
            // search at the entry itself.
            switch (entry.TAG)
            {
                case DW_TAG.enumeration_type:
                case DW_TAG.structure_type:
                case DW_TAG.subroutine_type:
                case DW_TAG.union_type:
                case DW_TAG.inlined_subroutine:
                case DW_TAG.base_type:
                    byteSize = entry.getByteSize();
                    if (byteSize > 0)
                    {
                        return entry;
                    }
                    break;
            }

            // Otherwise the entry's type attribute is followed; no target means the type cannot be
            // resolved.
            AbbrevEntry typeEntry = entry.getTypeRef(this, ref abbrevDict);
            if (typeEntry == null)
            {
                return null;
            }

            // Wrapper kinds are pushed and followed further while they carry a type attribute; one
            // without it yields null. Class types are handled as wrappers here, so a class entry
            // is never returned itself.
            switch (typeEntry.TAG)
            {
                case DW_TAG.array_type:
                case DW_TAG.class_type:
                case DW_TAG.pointer_type:
                case DW_TAG.string_type:
                case DW_TAG.typedef:
                case DW_TAG.const_type:
                case DW_TAG.volatile_type:
                case DW_TAG.unspecified_type:
                case DW_TAG.lo_user:
                    {
                        if (typeEntry.HasTypeInfo)
                        {
                            typeAttrStack.Push(typeEntry);
                            return getTypeRef(typeEntry, typeAttrStack, abbrevDict, out byteSize);
                        }
                    }
                    break;
                // A type unit stands in for a type defined in .debug_types; its children are
                // searched and the first one that resolves to a nonzero size wins.
                case DW_TAG.type_unit:
                    foreach (AbbrevEntry item in typeEntry.Childs)
                    {
                        AbbrevEntry res = getTypeRef(item, typeAttrStack, abbrevDict, out byteSize);
                        if (byteSize > 0)
                        {
                            return res;
                        }
                    }
                    break;
                // Other tags, such as an aggregate without a byte size, are followed without being
                // recorded on the stack.
                default:
                    return getTypeRef(typeEntry, typeAttrStack, abbrevDict, out byteSize);
            }
            return null;
        }

        /// <summary>
        /// Builds a C-like type text from the resolved base type and the recorded wrappers.
        /// Example: pointer to volatile typedef of unsigned char pushes pointer, volatile, typedef;
        /// the base name gives "unsigned char ", the typedef is skipped, volatile is prefixed and
        /// the pointer appends "*", giving "volatile unsigned char *".
        /// </summary>
        public string getTypeStr(AbbrevEntry abbrevEntry)
        {
            Stack<AbbrevEntry> typeAttrStack = new Stack<AbbrevEntry>();
            StringBuilder sb = new StringBuilder();
            AbbrevEntry entry = getTypeRef(abbrevEntry, typeAttrStack, abbrevEntryByOffset, out _);
            string typeName = entry?.Name;
            if (!string.IsNullOrEmpty(typeName))
            {
                sb.Append(typeName + " ");
            }
            // A resolved base name already counts as the type name, so a typedef name is used only
            // when the base type has none, and at most one typedef name appears.
            bool isTypeDef = sb.Length > 0;
            // The stack enumerates from the innermost wrapper outward; pointer and array marks are
            // appended in that order, while const and other wrappers add nothing.
            foreach (AbbrevEntry e in typeAttrStack)
            {
                switch (e.TAG)
                {
                    case DW_TAG.typedef:
                        if (!isTypeDef)
                        {
                            isTypeDef = true;
                            sb.Append(e.Name + " ");
                        }
                        break;
                    case DW_TAG.pointer_type:
                    case DW_TAG.string_type:
                        sb.Append("*");
                        break;
                    case DW_TAG.array_type:
                        sb.Append("[]");
                        break;
                    case DW_TAG.volatile_type:
                        {
                            // The tag's enum name up to its first underscore becomes the prefix,
                            // here "volatile", inserted before everything built so far.
                            string str = e.TAG.ToString();
                            sb.Insert(0, str.Substring(0, str.IndexOf('_')) + " ");
                        }
                        break;
                    default:
                        break;
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Walks .debug_info unit by unit: parses each header, records it in CompilationUnits and
        /// hands the unit's DIE bytes to parseDies with abbrevEntryByOffset as the target
        /// dictionary.
        /// </summary>
        private void parseDebugInfo(ELFFile.SectionValue debugInfo, BinaryReader reader)
        {
            reader.BaseStream.Position = (long)debugInfo.Section.Ofs;
            long debugInfoEndPos = (long)(debugInfo.Section.Ofs + debugInfo.Section.Size);
            while (reader.BaseStream.Position < debugInfoEndPos)
            {
                int headerSize = 0;
                // Section offset of the unit header; reference forms inside the unit are relative
                // to it.
                long offsetSet = reader.BaseStream.Position - (long)debugInfo.Section.Ofs;
                CompilationUnitHeader cuHeader = new CompilationUnitHeader(reader, eLFFile.IsLittleEndianFile, ref headerSize);
                CompilationUnits.Add(cuHeader);
                long offsetDieInfo = reader.BaseStream.Position - (long)debugInfo.Section.Ofs;
                long offsetDies = reader.BaseStream.Position;
                // headerSize is filled by the header constructor and subtracted from the unit
                // length to give the number of DIE bytes after the header.
                int dieStreamLength = (int)cuHeader.Length - headerSize;
                long dieEndOffset = reader.BaseStream.Position + dieStreamLength;
                parseDies(reader, cuHeader, offsetSet, offsetDieInfo, offsetDies, dieStreamLength, abbrevEntryByOffset);
                // Seeking to the unit end is required because parseDies leaves the stream wherever
                // it stopped, possibly at the unit's final null entry before the end, and the next
                // header must start exactly here.
                reader.BaseStream.Position = dieEndOffset;
            }
        }

        /// <summary>
        /// Same walk as parseDebugInfo over .debug_types, additionally indexing each type-unit
        /// header by its signature; DIEs go to abbrevEntryByOffsetTypes.
        /// </summary>
        private void parseDebugTypes(ELFFile.SectionValue debugTypes, BinaryReader reader)
        {
            reader.BaseStream.Position = (long)debugTypes.Section.Ofs;
            long debugTypesEndPos = (long)(debugTypes.Section.Ofs + debugTypes.Section.Size);
            while (reader.BaseStream.Position < debugTypesEndPos)
            {
                int headerSize = 0;
                long offsetSet = reader.BaseStream.Position - (long)debugTypes.Section.Ofs;
                TypeUnitHeader tuHeader = new TypeUnitHeader(reader, eLFFile.IsLittleEndianFile, ref headerSize);
                typeUnitHeaderByTypeSig[tuHeader.TypeSignature] = tuHeader;
                // Type-unit headers are also listed with the compilation units, which therefore
                // start with all type units.
                CompilationUnits.Add(tuHeader); // for typeref
                long offsetDieInfo = reader.BaseStream.Position - (long)debugTypes.Section.Ofs;
                // DIE keys of a type unit are shifted by the header's TypeOffset.
                offsetDieInfo += (long)tuHeader.TypeOffset;
                long offsetDies = reader.BaseStream.Position;
                int dieStreamLength = (int)tuHeader.Length - headerSize;
                long dieEndOffset = reader.BaseStream.Position + dieStreamLength;
                parseDies(reader, tuHeader, offsetSet, offsetDieInfo, offsetDies, dieStreamLength, abbrevEntryByOffsetTypes);
                reader.BaseStream.Position = dieEndOffset;
            }
        }

        /// <summary>
        /// Reads one unit's abbreviation declarations, starting at offset within .debug_abbrev,
        /// into a map from abbreviation code to a template AbbrevEntry holding the tag, the
        /// children flag and the ordered (attribute, form) list. A repeated code replaces the
        /// earlier declaration.
        /// </summary>
        private static IDictionary<ulong, AbbrevEntry> read_debugAbbrev(ELFFile.SectionValue debugAbbrev, BinaryReader reader, ulong offset)
        {
            Dictionary<ulong, AbbrevEntry> res = new Dictionary<ulong, AbbrevEntry>();
            reader.BaseStream.Position = (long)(debugAbbrev.Section.Ofs + offset);
            long endOfs = reader.BaseStream.Position + (long)debugAbbrev.Section.Size;
            while (reader.BaseStream.Position < endOfs)
            {
                // Code 0 ends the unit's abbreviation table.
                ulong digitValue = readLEB128U(reader);
                if (digitValue == 0)
                {
                    break;
                }

                uint tag = (uint)readLEB128U(reader);
                // The children flag is a single byte; nonzero means DIEs using this declaration
                // are followed by children.
                byte hasChilds = reader.ReadByte();
                AbbrevEntry item = new AbbrevEntry((DW_TAG)tag, (hasChilds > 0));
                DW_AT attributeName;
                // Attribute specifications are (name, form) pairs of ULEB128 values; the loop
                // stops when it reads name 0.
                for (attributeName = (DW_AT)(int)readLEB128U(reader); attributeName != 0; attributeName = (DW_AT)(int)readLEB128U(reader))
                {
                    item.Attributes.Add(new Tuple<DW_AT, Attribute>(attributeName, new Attribute(attributeName, (DW_FORM)(byte)readLEB128U(reader))));
                }
                res[digitValue] = item;
                // Consumes the form half of the terminating (0, 0) pair, which the loop left
                // unread.
                reader.ReadByte();
            }
            return res;
        }

        /// <summary>
        /// Reads an unsigned value of 1, 2, 4 or 8 bytes and byte-swaps it when the file's byte
        /// order differs from the reader's; other sizes throw ArgumentException.
        /// </summary>
        internal static long readValue(BinaryReader reader, int byteSize, bool changeEndianess)
        {
            switch (byteSize)
            {
                case 1:
                    return reader.ReadByte();
                case 2:
                    {
                        ushort val = reader.ReadUInt16();
                        if (changeEndianess)
                        {
                            val = val.changeEndianess();
                        }
                        return val;
                    }
                case 4:
                    {
                        uint val = reader.ReadUInt32();
                        if (changeEndianess)
                        {
                            val = val.changeEndianess();
                        }
                        return val;
                    }
                case 8:
                    {
                        ulong val = reader.ReadUInt64();
                        if (changeEndianess)
                        {
                            val = val.changeEndianess();
                        }
                        // Values above long.MaxValue come back negative after this cast.
                        return (long)val;
                    }
                default:
                    throw new ArgumentException(string.Format("Size {0} not supported", byteSize));
            }
        }

        /// <summary>
        /// Array counterpart of readValue; BitConverter reads in the host's byte order and
        /// changeEndianess swaps the result. ofs is not advanced, so the caller moves past the
        /// value itself.
        /// </summary>
        internal static long readValue(byte[] array, int ofs, int byteSize, bool changeEndianess)
        {
            switch (byteSize)
            {
                case 1:
                    return array[ofs];
                case 2:
                    {
                        ushort val = BitConverter.ToUInt16(array, ofs);
                        if (changeEndianess)
                        {
                            val = val.changeEndianess();
                        }
                        return val;
                    }
                case 4:
                    {
                        uint val = BitConverter.ToUInt32(array, ofs);
                        if (changeEndianess)
                        {
                            val = val.changeEndianess();
                        }
                        return val;
                    }
                case 8:
                    {
                        ulong val = BitConverter.ToUInt64(array, ofs);
                        if (changeEndianess)
                        {
                            val = val.changeEndianess();
                        }
                        return (long)val;
                    }
                default:
                    throw new ArgumentException(string.Format("Size {0} not supported", byteSize));
            }
        }

        /// <summary>
        /// Reads a DWARF initial length: a 32-bit value of 0xffffffff is an escape meaning a 64-bit
        /// length follows and the unit uses 64-bit offsets. The 4-byte read returns an unsigned
        /// value, so the comparison with 0xffffffff is not affected by sign.
        /// </summary>
        internal static long readOffset(BinaryReader r, bool change, out bool is64Bit)
        {
            is64Bit = false;
            long t = readValue(r, 4, change);
            if (t == 0xffffffff)
            {
                t = readValue(r, 8, change);
                is64Bit = true;
            }
            return t;
        }

        /// <summary>
        /// Decodes unsigned LEB128: 7 data bits per byte, least significant group first, bit 7 set
        /// while more bytes follow. Example: bytes E5 8E 26 give 0x65 + (0x0E &lt;&lt; 7) + (0x26
        /// &lt;&lt; 14) = 101 + 1792 + 622592 = 624485.
        /// </summary>
        internal static ulong readLEB128U(BinaryReader reader)
        {
            long value = 0L;
            int shift = 0;
            while (true)
            {
                sbyte byteVal = (sbyte)reader.ReadByte();
                value |= (long)(byteVal & 0x7f) << shift;
                if ((byteVal & 0x80) == 0)
                {
                    break;
                }
                shift += 7;
            }
            return (ulong)value;
        }

        /// <summary>
        /// Same decoding as the reader overload, but ofs is a copy, so the caller learns neither
        /// the new position nor how many bytes were read.
        /// </summary>
        internal static ulong readLEB128U(byte[] array, int ofs)
        {
            long value = 0L;
            int shift = 0;
            while (true)
            {
                sbyte byteVal = (sbyte)array[ofs++];
                value |= (long)(byteVal & 0x7f) << shift;
                if ((byteVal & 0x80) == 0)
                {
                    break;
                }
                shift += 7;
            }
            return (ulong)value;
        }

        /// <summary>
        /// Decodes signed LEB128 the same way as the unsigned form, then sign-extends. Example: the
        /// single byte 7F gives 127 with shift 7; bit 6 is set, so the value is ORed with -128,
        /// giving -1.
        /// </summary>
        private static long readLEB128S(BinaryReader reader)
        {
            long value = 0L;
            int shift = 0;
            sbyte byteVal;
            do
            {
                byteVal = (sbyte)reader.ReadByte();
                value |= (long)(byteVal & 0x7f) << shift;
                shift += 7;
            } while ((byteVal & 0x80) != 0);
            // Bit 6 of the final byte is the sign; when it is set and fewer than 64 bits were
            // read, every bit from shift upward is filled with ones.
            if ((byteVal & 0x40) != 0 && shift < 64)
            {
                value |= -(1L << shift);
            }
            return value;
        }

        /// <summary>
        /// One resolved variable or member: its type entry, absolute address, byte size, bit offset
        /// and optional array shape, plus its parent and lazily created children.
        /// </summary>
        public sealed class SymbolValue
        {
            public readonly SymbolValue Parent;
            /// <summary>
            /// Created only when the first child is attached; stays null for symbols without
            /// children.
            /// </summary>
            private IList<SymbolValue> allChilds;
            public readonly ulong Address;
            public readonly ulong Size;
            /// <summary>
            /// Byte size of one array element, taken from the resolved type; forced to zero for
            /// symbols that are not arrays.
            /// </summary>
            public readonly ulong EntrySize;
            public readonly uint BitOffset;
            /// <summary>
            /// Element count per dimension, outermost first; null when the symbol is not an array.
            /// </summary>
            public readonly long[] ArrayDim;
            public readonly AbbrevEntryVarBase VarBase;
            public readonly AbbrevEntry Type;
            /// <summary>
            /// Set only by a child's constructor, so it is true exactly when at least one child has
            /// been attached.
            /// </summary>
            private bool isExpanded;

            public IList<SymbolValue> Childs
            {
                get { return allChilds; }
                private set { allChilds = value; }
            }

            public string Name
            {
                get { return VarBase.Name; }
            }

            public bool IsExpanded
            {
                get { return isExpanded; }
                private set { isExpanded = value; }
            }

            internal SymbolValue(AbbrevEntryVarBase varBase, AbbrevEntry type, SymbolValue parent, ulong address, uint bitOffset, ulong size, long[] arrayDim = null, ulong entrySize = 0)
            {
                VarBase = varBase;
                Type = type;
                Address = address;
                BitOffset = bitOffset;
                Size = size;
                ArrayDim = arrayDim;
                EntrySize = arrayDim != null ? entrySize : 0;
                if (parent == null)
                {
                    return;
                }
                Parent = parent;
                // The first child creates the list and marks the parent expanded; later children
                // are only appended.
                if (Parent.Childs == null)
                {
                    Parent.IsExpanded = true;
                    Parent.Childs = new List<SymbolValue>();
                }
                Parent.Childs.Add(this);
            }

            /// <summary>
            /// Lists the index text of every element in row-major order, so list position i is flat
            /// element i. Example: ArrayDim {2, 3} gives factor {6, 3}; count 4 yields last index 4
            /// % 3 = 1 and first index 4 / 3 % 2 = 1, i.e. "[1][1]". Requires ArrayDim to be
            /// non-null.
            /// </summary>
            public IList<string> buildArrayIndexes()
            {
                List<string> indexes = new List<string>();
                long[] indexValues = new long[ArrayDim.Length];
                long[] factor = new long[ArrayDim.Length];
                factor[factor.Length - 1] = ArrayDim[factor.Length - 1];
                for (int i = factor.Length - 2; i >= 0; i--)
                {
                    factor[i] = factor[i + 1] * ArrayDim[i];
                }
                StringBuilder sb = new StringBuilder();
                long numSymbols = getArrayElementCount();
                for (int count = 0; count < numSymbols; count++)
                {
                    for (int x = indexValues.Length - 1; x >= 0; x--)
                    {
                        indexValues[x] = (x == indexValues.Length - 1) ? (count > 0 ? count % factor[x] : count) : (count / factor[x + 1] % ArrayDim[x]);
                        sb.Insert(0, string.Format("[{0}]", indexValues[x]));
                    }
                    indexes.Add(sb.ToString());
                    sb.Clear();
                }
                return indexes;
            }

            /// <summary>
            /// Checks this symbol and every ancestor by name; expandSymbol uses it so a member
            /// named like the symbol or one of its ancestors is not added.
            /// </summary>
            internal bool containsSymbol(string name)
            {
                for (SymbolValue p = this; p != null; p = p.Parent)
                {
                    if (p.Name == name)
                    {
                        return true;
                    }
                }
                return false;
            }

            /// <summary>
            /// Joins parent path, name and index text. Example: parent "cfg", name "ports", indexes
            /// "[1]" give "cfg.ports[1]"; an empty parent gives just "ports[1]".
            /// </summary>
            internal string getName(string parent, string arrayIndexes = null)
            {
                StringBuilder sb = new StringBuilder();
                if (!string.IsNullOrEmpty(parent))
                {
                    sb.Append(parent);
                    sb.Append('.');
                }
                sb.Append(Name);
                if (arrayIndexes != null)
                {
                    sb.Append(arrayIndexes);
                }
                return sb.ToString();
            }

            /// <summary>
            /// Product of all dimensions, for example {3, 4} gives 12; zero when the symbol is not
            /// an array.
            /// </summary>
            public long getArrayElementCount()
            {
                if (ArrayDim == null)
                {
                    return 0;
                }
                long numItems = 1;
                for (int i = 0; i < ArrayDim.Length; i++)
                {
                    numItems *= ArrayDim[i];
                }
                return numItems;
            }

            /// <summary>
            /// Flattens indices in row-major order. Example: ArrayDim {2, 3} and indices {1, 2}
            /// give tmp = (0 + 1) * 3 = 3 and value 2 + 3 = 5, which is below 6 and returned. Null
            /// indices give 0; more indices than dimensions, or a result past the last element,
            /// give -1.
            /// </summary>
            internal long arrayIndicesToValue(IList<long> indices)
            {
                if (indices == null)
                {
                    return 0;
                }
                if (ArrayDim == null || indices.Count > ArrayDim.Length)
                {
                    return -1;
                }
                long tmp = 0;
                for (int i = 0; i < indices.Count - 1; i++)
                {
                    tmp = (tmp + indices[i]) * ArrayDim[i + 1];
                }
                long value = indices[indices.Count - 1] + (indices.Count > 1 ? tmp : 0);
                if (value >= getArrayElementCount())
                {
                    return -1;
                }
                return value;
            }

            public override string ToString()
            {
                if (ArrayDim != null)
                {
                    // Shows the dimensions comma-separated, for example "ports[3,4]".
                    return Name + "[" + ArrayDim.Select(x => x.ToString()).Aggregate((s1, s2) => s1 + "," + s2) + "]";
                }
                return Name;
            }
        }

        /// <summary>
        /// Root symbols keyed by variable name, with the owning DWARFInfo kept so symbols can be
        /// expanded on demand while enumerating or resolving paths.
        /// </summary>
        public sealed class SymbolsTree : Dictionary<string, SymbolValue>
        {
            private readonly DWARFInfo dwarfInfo;

            internal SymbolsTree(DWARFInfo dwarfInfo) : base()
            {
                this.dwarfInfo = dwarfInfo;
            }

            public IEnumerable<Tuple<string, UpdaterSymbols>> enumSymbols()
            {
                return enumSymbols(this.Values);
            }

            /// <summary>
            /// Yields each symbol with its full dotted name, then, for arrays, one entry per
            /// element, and recurses into children with the parent's name and address offset.
            /// Enumeration is lazy, so expansion happens while the caller iterates.
            /// </summary>
            private IEnumerable<Tuple<string, UpdaterSymbols>> enumSymbols(IEnumerable<SymbolValue> symbols, string parent = "", ulong baseAddress = 0)
            {
                foreach (SymbolValue symbol in symbols)
                {
                    // Only root symbols are expanded here; children of nested aggregates are
                    // listed only if something expanded them earlier, such as getChild.
                    if (symbol.Parent == null && !symbol.IsExpanded)
                    {
                        dwarfInfo.expandSymbol(symbol);
                    }
                    string symboldName = symbol.getName(parent);
                    yield return new Tuple<string, UpdaterSymbols>(symboldName, new UpdaterSymbols(symbol.Address + baseAddress, symbol.Size, symbol.BitOffset, -1, symbol));
                    if (symbol.ArrayDim != null)
                    {
                        IList<string> arrayIndexes = symbol.buildArrayIndexes();
                        for (int i = 0; i < arrayIndexes.Count; i++)
                        {
                            string arraySymboldName = symbol.getName(parent, arrayIndexes[i]);
                            // Element i lies i*EntrySize bytes after the array start; its size is
                            // passed as EntrySize*8, or as Size when EntrySize is 0. Since
                            // EntrySize is unsigned, "<= 0" means exactly 0.
                            yield return new Tuple<string, UpdaterSymbols>(arraySymboldName, new UpdaterSymbols(symbol.Address + (ulong)i * symbol.EntrySize + baseAddress, symbol.EntrySize <= 0 ? symbol.Size : symbol.EntrySize * 8, symbol.BitOffset, i, symbol));
                            if (symbol.Childs != null)
                            {
                                // Children are repeated for every element with that element's base
                                // address, named for example "ports[1].mode".
                                foreach (Tuple<string, UpdaterSymbols> x in enumSymbols(symbol.Childs, arraySymboldName, baseAddress + (ulong)i * symbol.EntrySize))
                                {
                                    yield return x;
                                }
                            }
                        }
                    }
                    else if (symbol.Childs != null)
                    {
                        foreach (Tuple<string, UpdaterSymbols> x in enumSymbols(symbol.Childs, symboldName, baseAddress))
                        {
                            yield return x;
                        }
                    }
                }
            }

            /// <summary>
            /// Resolves a parsed path such as cfg.ports[1].mode one segment per call: the first
            /// segment is looked up in the dictionary, later ones among the previous symbol's
            /// children. The address accumulates array offsets in baseAddress. Returns null when a
            /// name is missing or an index is out of range.
            /// </summary>
            internal UpdaterSymbols getChild(IList<SubString> dataPath, int index = 0, IEnumerable<SymbolValue> symbols = null, ulong baseAddress = 0)
            {
                SubString x = dataPath[index];
                SymbolValue s = getChildByName(x.Name, dataPath, index, symbols);
                if (s == null)
                {
                    return null;
                }
                long arrayIndex = x.Array != null ? s.arrayIndicesToValue(x.Array) : 0;
                if (arrayIndex < 0)
                {
                    return null;
                }
                if (++index == dataPath.Count)
                {
                    // An indexed segment addresses one element, so the size is EntrySize*8;
                    // otherwise it is the whole symbol's Size.
                    ulong size = x.Array != null ? s.EntrySize * 8 : s.Size;
                    return new UpdaterSymbols(s.Address + (ulong)arrayIndex * s.EntrySize + baseAddress, size, s.BitOffset, arrayIndex, s);
                }
                // Intermediate segments need children, so the symbol is expanded on demand before
                // descending.
                if (!s.IsExpanded)
                {
                    dwarfInfo.expandSymbol(s);
                }
                // Only a nonzero index shifts the base address, by whole elements of EntrySize
                // bytes.
                if (arrayIndex > 0)
                {
                    baseAddress += (ulong)arrayIndex * s.EntrySize;
                }
                return getChild(dataPath, index, s.Childs, baseAddress);
            }

            /// <summary>
            /// For the first segment, looks the name up in the dictionary and expands the root only
            /// when the path continues; for later segments, searches the given children by name,
            /// returning null if there are none.
            /// </summary>
            private SymbolValue getChildByName(string name, IList<SubString> dataPath, int index, IEnumerable<SymbolValue> symbols)
            {
                if (index > 0)
                {
                    return symbols?.FirstOrDefault(x => x.Name == name);
                }
                TryGetValue(name, out SymbolValue symbol);
                if (symbol != null && dataPath.Count > 1 && !symbol.IsExpanded) // only auto expand (in list) if child is needed
                {
                    dwarfInfo.expandSymbol(symbol);
                }
                return symbol;
            }
        }
    }
}
