/*
 * Parses ELF object files into header, section and symbol tables, then uses them to check the
 * addresses and sizes of A2L address objects. The static open method drives the whole load. It
 * reads the identification bytes and marshals a 32- or 64-bit header, swapping byte order when the
 * file differs from the host. It then reads the section header table, resolves section names from
 * the name string section, and collects named data-object symbols before optionally building DWARF
 * information. All reads go through one shared BinaryReader whose position each helper moves, so
 * callers set the position before each read. getValuesToSynchronize looks each A2L address up,
 * first through DWARF and then through the ELF symbol dictionary, and reports whether its address
 * and size match.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.ComponentModel;
using System.Runtime.InteropServices;
using bravelia.ASAP2;
using bravelia.Helpers;
using bravelia.Symbols.ELF.DWARF;
using bravelia.Logging;
using Enum = System.Enum;

namespace bravelia.Symbols.ELF
{
    /// <summary>
    /// Keeps the reader it was opened with open after open returns, so Dispose must be called to
    /// release the underlying stream. Header, Sections and Symbols are filled during open.
    /// </summary>
    public sealed class ELFFile : SymbolFile, IDisposable
    {
        /// <summary>
        /// Holds the byte-swap decision from open: true exactly when the file's byte order differs
        /// from the host's, so on a little-endian host it is true for big-endian files.
        /// </summary>
        internal readonly bool IsLittleEndianFile;
        public readonly ELFHeader Header;
        /// <summary>
        /// Shared cursor over the file bytes or over a memory copy of them; every read helper
        /// repositions it, and Dispose closes it together with its stream.
        /// </summary>
        public readonly BinaryReader Reader;
        /// <summary>
        /// Holds section headers from index 1 on; entry 0 is never added, so ELF section index k
        /// sits at list position k − 1 as long as every later entry converted.
        /// </summary>
        public readonly SectionList Sections;
        /// <summary>
        /// Keyed by symbol name; only data-object symbols with a non-empty name and nonzero size
        /// are stored, and a later symbol with the same name replaces an earlier one.
        /// </summary>
        public readonly IDictionary<string, SymbolValue> Symbols;

        /// <summary>
        /// Class logger, created once in the static constructor.
        /// </summary>
        private static readonly ILog Log;

        // start of ELF file
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public abstract class ELFHeader
        {
            /// <summary>
            /// Fields are marshalled byte for byte from the file in declaration order (sequential,
            /// pack 1), so their order and widths must not change; the magic, the five single bytes
            /// and the padding make up the 16 identification bytes, followed by type, machine and
            /// version.
            /// </summary>
            public uint MagicNumber;
            /// <summary>
            /// The class byte: 1 selects the 32-bit layouts and 2 the 64-bit ones; open reads it
            /// from byte 4 before choosing which header to marshal.
            /// </summary>
            public FormatType Format;
            /// <summary>
            /// Compared with BitConverter.IsLittleEndian in open to decide whether every multi-byte
            /// field must be swapped.
            /// </summary>
            public EndiannessType Endianness;
            public VersionType Version;
            public OSType OS;
            public byte OSVersion;

            /** should be zero */
            private byte _padding1;
            /// <summary>
            /// The three padding fields fill the identification block to 16 bytes (9 leading bytes
            /// + 1 + 2 + 4) and are never swapped or read.
            /// </summary>
            private ushort _padding2;
            /** should be zero */
            private uint _padding3;

            public TypeType Type;
            public MachineType Machine;
            public uint VersionNo;

            /// <summary>
            /// Each virtual accessor throws here and is overridden by the 32- and 64-bit
            /// subclasses, which hold the width-dependent fields after the shared prefix.
            /// </summary>
            public virtual ushort Size => throw new NotSupportedException();

            public virtual ulong ProcAddress => throw new NotSupportedException();
            public virtual ulong ProgHdrOffs => throw new NotSupportedException();
            public virtual ulong SectHdrOffs => throw new NotSupportedException();

            public virtual ushort SectHdrEntryCount => throw new NotSupportedException();
            public virtual ushort SectHdrEntrySize => throw new NotSupportedException();
            public virtual ushort SectHdrEntryIdxName => throw new NotSupportedException();

            /// <summary>
            /// Swaps only the multi-byte fields of the shared prefix; single-byte identification
            /// fields need no swap, and MagicNumber has already been checked by open before any
            /// swap.
            /// </summary>
            internal virtual void changeEndianess() 
            {
                Type = (TypeType)((ushort)Type).changeEndianess();
                Machine = (MachineType)((ushort)Machine).changeEndianess();
                VersionNo = VersionNo.changeEndianess();
            }
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        internal sealed class ELFHeader32 : ELFHeader
        {
            /// <summary>
            /// Marshalled size including the inherited prefix: 24 + 12 + 4 + 12 = 52 bytes. open
            /// uses it as the minimum file length, the read length for a 32-bit header and one of
            /// the two accepted header sizes.
            /// </summary>
            internal static readonly int Size1 = Marshal.SizeOf(typeof(ELFHeader32));
            /// <summary>
            /// The 32-bit fields follow the shared prefix in file order: entry address and two
            /// offsets, flags, then six 16-bit sizes, counts and the name section index.
            /// </summary>
            private uint _processorAddress;
            private uint _progHdrOffs;
            private uint _sectHdrOffs;
            public uint _flags;
            private ushort _size;
            public ushort _progHdrEntrySize;
            public ushort _progHdrEntryCount;
            private ushort _sectHdrEntrySize;
            private ushort _sectHdrEntryCount;
            public ushort _sectHdrEntryIdxName;

            public override ushort Size => _size;
            public override ushort SectHdrEntryCount => _sectHdrEntryCount;
            public override ushort SectHdrEntrySize => _sectHdrEntrySize;
            public override ushort SectHdrEntryIdxName => _sectHdrEntryIdxName;
            public override ulong ProcAddress => _processorAddress;
            public override ulong ProgHdrOffs => _progHdrOffs;
            public override ulong SectHdrOffs => _sectHdrOffs;

            /// <summary>
            /// Subclass fields are swapped after the base prefix; each field is swapped once, so
            /// calling this twice restores the original byte order.
            /// </summary>
            internal override void changeEndianess()
            {
                base.changeEndianess();
                _processorAddress = _processorAddress.changeEndianess();
                _progHdrOffs = _progHdrOffs.changeEndianess();
                _sectHdrOffs = _sectHdrOffs.changeEndianess();
                _flags = _flags.changeEndianess();
                _size = _size.changeEndianess();
                _progHdrEntrySize = _progHdrEntrySize.changeEndianess();
                _progHdrEntryCount = _progHdrEntryCount.changeEndianess();
                _sectHdrEntrySize = SectHdrEntrySize.changeEndianess();
                _sectHdrEntryCount = SectHdrEntryCount.changeEndianess();
                _sectHdrEntryIdxName = _sectHdrEntryIdxName.changeEndianess();
            }
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        internal sealed class ELFHeader64 : ELFHeader
        {
            /// <summary>
            /// Marshalled size: 24-byte prefix + three 8-byte addresses (24) + flags (4) + six
            /// 16-bit fields (12) = 64 bytes.
            /// </summary>
            internal static readonly int Size1 = Marshal.SizeOf(typeof(ELFHeader64));
            /// <summary>
            /// Same field sequence as the 32-bit header, with the entry address and the offsets
            /// widened to 64 bits.
            /// </summary>
            private ulong _processorAddress;
            private ulong _progHdrOffs;
            private ulong _sectHdrOffs;
            public uint _flags;
            private ushort _size;
            public ushort _progHdrEntrySize;
            public ushort _progHdrEntryCount;
            
            private ushort _sectHdrEntrySize;
            private ushort _sectHdrEntryCount;
            private ushort _sectHdrEntryIdxName;

            public override ushort Size => _size;
            public override ushort SectHdrEntryCount => _sectHdrEntryCount;
            public override ushort SectHdrEntrySize => _sectHdrEntrySize;
            public override ushort SectHdrEntryIdxName => _sectHdrEntryIdxName;
            public override ulong ProcAddress => _processorAddress;
            public override ulong ProgHdrOffs => _progHdrOffs;
            public override ulong SectHdrOffs => _sectHdrOffs;

            /// <summary>
            /// Mirrors the 32-bit swap, using 64-bit swaps for the widened fields.
            /// </summary>
            internal override void changeEndianess()
            {
                base.changeEndianess();
                _processorAddress = _processorAddress.changeEndianess();
                _progHdrOffs = _progHdrOffs.changeEndianess();
                _sectHdrOffs = _sectHdrOffs.changeEndianess();
                _flags = _flags.changeEndianess();
                _size = _size.changeEndianess();
                _progHdrEntrySize = _progHdrEntrySize.changeEndianess();
                _progHdrEntryCount = _progHdrEntryCount.changeEndianess();
                _sectHdrEntrySize = SectHdrEntrySize.changeEndianess();
                _sectHdrEntryCount = SectHdrEntryCount.changeEndianess();
                _sectHdrEntryIdxName = _sectHdrEntryIdxName.changeEndianess();
            }
        }
        // end of ELF file

        // section header structure depends on the file type.
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public abstract class ELFSection
        {
            /// <summary>
            /// Offset of the section's name inside the name string section; setNames resolves it
            /// after all headers are read.
            /// </summary>
            public uint Name;
            /// <summary>
            /// Raw section type; compared with PROGBITS, NOBITS, SYMTAB and DYNSYM when data and
            /// symbol sections are selected.
            /// </summary>
            public SectionType Type;
           
            /// <summary>
            /// The width-dependent header fields are supplied by the 32- and 64-bit subclasses; the
            /// base accessors throw.
            /// </summary>
            public virtual FlagsType Flags => throw new NotSupportedException();
            public virtual ulong Adr => throw new NotSupportedException();
            public virtual ulong Ofs => throw new NotSupportedException();
            public virtual ulong Size => throw new NotSupportedException();
            public virtual ulong AdrAlign => throw new NotSupportedException();
            public virtual ulong EntSize => throw new NotSupportedException();
            public virtual uint Link => throw new NotSupportedException();
            public virtual uint Info => throw new NotSupportedException();

            internal virtual void changeEndianess()
            {
                Name = Name.changeEndianess();
                Type = (SectionType)((uint)Type).changeEndianess();
            }
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        internal sealed class ELFSection32 : ELFSection
        {
            /// <summary>
            /// 8-byte prefix + eight 32-bit fields = 40 bytes per entry; readSection reads
            /// SectHdrEntrySize bytes from the header rather than this value.
            /// </summary>
            internal static readonly int Size1 = Marshal.SizeOf(typeof(ELFSection32));
            /// <summary>
            /// Flags are stored as 32 bits here and widened to the 64-bit FlagsType by the
            /// accessor, so both layouts can be tested against the same flag values.
            /// </summary>
            private uint _flags;
            private uint _adr;
            private uint _ofs;
            private uint _size;
            private uint _link;
            private uint _info;
            private uint _adrAlign;
            private uint _entSize;

            public override FlagsType Flags => (FlagsType)_flags;
            public override ulong Adr => _adr;
            public override ulong Ofs => _ofs;
            public override ulong Size => _size;
            public override ulong AdrAlign => _adrAlign;
            public override ulong EntSize => _entSize;
            public override uint Link => _link;
            public override uint Info => _info;

            internal override void changeEndianess()
            {
                base.changeEndianess();
                _flags = _flags.changeEndianess();
                _adr = _adr.changeEndianess();
                _ofs = _ofs.changeEndianess();
                _size = _size.changeEndianess();
                _link = _link.changeEndianess();
                _info = _info.changeEndianess();
                _adrAlign = _adrAlign.changeEndianess();
                _entSize = _entSize.changeEndianess();
            }
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        internal sealed class ELFSection64 : ELFSection
        {
            /// <summary>
            /// 8-byte prefix + flags (8) + address, offset and size (24) + link and info (8) +
            /// alignment and entry size (16) = 64 bytes.
            /// </summary>
            internal static readonly int Size1 = Marshal.SizeOf(typeof(ELFSection64));
            private FlagsType _flags;
            private ulong _adr;
            private ulong _ofs;
            private ulong _size;
            private uint _link;
            private uint _info;
            private ulong _adrAlign;
            private ulong _entSize;

            public override FlagsType Flags => _flags;
            public override ulong Adr => _adr;
            public override ulong Ofs => _ofs;
            public override ulong Size => _size;
            public override ulong AdrAlign => _adrAlign;
            public override ulong EntSize => _entSize;
            public override uint Link => _link;
            public override uint Info => _info;

            internal override void changeEndianess()
            {
                base.changeEndianess();
                // Flags are held as the 64-bit enum, so they are swapped as a ulong and cast back.
                _flags = (FlagsType)((ulong)_flags).changeEndianess();
                _adr = _adr.changeEndianess();
                _ofs = _ofs.changeEndianess();
                _size = _size.changeEndianess();
                _link = _link.changeEndianess();
                _info = _info.changeEndianess();
                _adrAlign = _adrAlign.changeEndianess();
                _entSize = _entSize.changeEndianess();
            }
        }

        /// <summary>
        /// Wraps one section header with its resolved name, which stays null until setNames runs.
        /// </summary>
        public sealed class SectionValue
        {
            public string Name { get; internal set; }
            public ELFSection Section { get; }

            internal SectionValue(ELFSection section)
            {
                Section = section;
                Name = null;
            }

            /// <summary>
            /// Returns the section's file bytes. A zero-size section gives an empty array, and a
            /// NOBITS section gives a zero-filled array of Size because such sections occupy no
            /// file bytes. Any other section gives up to Size bytes from Ofs, cut short where the
            /// stream ends, and the reader is left just past the bytes read.
            /// </summary>
            public byte[] getData(BinaryReader br)
            {
                if (Section.Size == 0)
                {
                    return new byte[] { };
                }
                if (Section.Type == SectionType.NOBITS)
                {
                    return new byte[Section.Size];
                }
                // Example: Ofs 900 and Size 200 in a 1000-byte stream give count 100, so only the
                // available tail is returned.
                int count = readableCount(br, Section.Ofs, Section.Size);
                if (count == 0)
                {
                    return new byte[] { };
                }
                br.BaseStream.Position = (long)Section.Ofs;
                return br.ReadBytes(count);
            }

            /// <summary>
            /// Reads a zero-terminated UTF-8 string that starts offset bytes into this section, and
            /// returns an empty string when the start lies outside the stream.
            /// </summary>
            public string readUTF8String(BinaryReader br, long offset)
            {
                // For memory-backed files the underlying buffer is scanned directly, which avoids
                // per-character reads and leaves the reader position untouched; GetBuffer needs an
                // exposable buffer, which the MemoryStream created in open has.
                if (br.BaseStream is MemoryStream ms)
                {
                    var buffer = ms.GetBuffer();
                    long length = ms.Length;
                    long startPos = (long)Section.Ofs + offset;
                    if (startPos < 0 || startPos >= length)
                    {
                        return string.Empty;
                    }
                    int start = (int)startPos;
                    // The terminator is searched for only up to ms.Length because the buffer can
                    // be larger than the data; without a terminator the string runs to the end of
                    // the data.
                    int end = Array.IndexOf(buffer, (byte)0, start, (int)(length - start));
                    int count = (end < 0 ? (int)length : end) - start;
                    return Encoding.UTF8.GetString(buffer, start, count);
                }

                // Stream path: the saved position is restored in finally, so callers can mix this
                // with other reads, and any read error, including reaching the end without a
                // terminator, yields an empty string.
                long pos = br.BaseStream.Position;
                try
                {
                    var builder = new StringBuilder();
                    br.BaseStream.Position = (long)Section.Ofs + offset;
                    char c;
                    // ReadChar decodes with the reader's encoding, which is UTF-8 for readers made
                    // by open.
                    while ((c = br.ReadChar()) != '\0')
                    {
                        builder.Append(c);
                    }
                    return builder.ToString();
                }
                catch { return string.Empty; }
                finally 
                { 
                    br.BaseStream.Position = pos; 
                }
            }
        }

        /// <summary>
        /// Section headers in file order, entry 0 excluded, with the lookups used during loading
        /// and by data readers.
        /// </summary>
        public sealed class SectionList : List<SectionValue>
        {
            /// <summary>
            /// Resolves each section's name as the zero-terminated string at nameSection.Ofs +
            /// Name; it moves the shared reader and does not restore its position.
            /// </summary>
            internal void setNames(ELFSection nameSection, BinaryReader br)
            {
                foreach (SectionValue v in this)
                {
                    var sec = v.Section;
                    br.BaseStream.Position = (long)nameSection.Ofs + sec.Name;
                    var sb = new StringBuilder();
                    char c;
                    // Characters come from the reader's encoding; if the stream ends before a
                    // terminator, ReadChar throws, and open then closes its streams and rethrows.
                    while ((c = br.ReadChar()) != '\0') { sb.Append(c); }
                    v.Name = sb.ToString();
                }
            }

            /// <summary>
            /// Selects initialized writable data: non-empty PROGBITS sections whose flags include
            /// both WRITE and ALLOC, so read-only and NOBITS sections are left out.
            /// </summary>
            public IEnumerable<SectionValue> getDataSections()
            {
                FlagsType expFlags = FlagsType.WRITE | FlagsType.ALLOC;
                return this.Where(x => x.Section.Size > 0 && x.Section.Type == SectionType.PROGBITS
                    && (x.Section.Flags & expFlags) == expFlags);
            }

            /// <summary>
            /// Pairs symbol tables with string tables by name rather than through the Link field:
            /// the first non-empty SYMTAB goes with the first non-empty .strtab, and the first
            /// non-empty DYNSYM with .dynstr. A pair is omitted when either part is missing, so the
            /// result holds zero, one or two tuples, with the SYMTAB pair first.
            /// </summary>
            public IEnumerable<Tuple<SectionValue, SectionValue>> getSymTabs()
            {
                var res = new List<Tuple<SectionValue, SectionValue>>();
                SectionValue sv = this.FirstOrDefault(x => x.Section.Size > 0 && x.Section.Type == SectionType.SYMTAB);
                if (sv != null)
                {
                    SectionValue sv2 = this.FirstOrDefault(x => x.Name == ".strtab" && x.Section.Size != 0);
                    if (sv2 != null)
                    {
                        res.Add(new Tuple<SectionValue, SectionValue>(sv, sv2));
                    }
                }
                sv = this.FirstOrDefault(x => x.Section.Size > 0 && x.Section.Type == SectionType.DYNSYM);
                if (sv != null)
                {
                    SectionValue sv2 = this.FirstOrDefault(x => x.Name == ".dynstr" && x.Section.Size != 0);
                    if (sv2 != null)
                    {
                        res.Add(new Tuple<SectionValue, SectionValue>(sv, sv2));
                    }
                }
                return res;
            }

            /// <summary>
            /// Copies size bytes starting at a virtual address into data. It returns false when
            /// address or size is zero and when no non-empty section covers the address. Otherwise
            /// it returns true, even when data is shorter than size or empty because the file ends.
            /// </summary>
            public bool getData(BinaryReader br, ulong address, ulong size, out byte[] data)
            {
                data = null;
                if (address == 0 || size == 0)
                {
                    return false;
                }

                // Size > 0 is tested first so Size − 1 cannot wrap, and the end test keeps the
                // range inclusive: Adr 0x1000 with Size 0x10 covers 0x1000 to 0x100F. The first
                // matching section in list order wins.
                var sv = this.FirstOrDefault(x => (x.Section.Size > 0 && address >= x.Section.Adr && !(address > x.Section.Adr + (x.Section.Size - 1))));
                if (sv == null)
                {
                    return false;
                }

                // A section named .bss in any letter case has no file bytes, so zeros of the
                // requested size are returned instead of a read.
                if (".bss".Equals(sv.Name, StringComparison.OrdinalIgnoreCase))
                {
                    data = new byte[size];
                }
                else
                {
                    // Maps the address to a file offset by its distance from the section start:
                    // address 0x1008 in a section with Adr 0x1000 and Ofs 0x400 reads from offset
                    // 0x408.
                    ulong offset = sv.Section.Ofs + (address - sv.Section.Adr);
                    // The read length is clamped to what remains in the stream and to
                    // int.MaxValue.
                    int count = readableCount(br, offset, size);
                    if (count == 0)
                    {
                        data = new byte[] { };
                    }
                    else
                    {
                        br.BaseStream.Position = (long)offset;
                        data = br.ReadBytes(count);
                    }
                }
                return true;
            }
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public class ELFSymbol
        {
            /** offset in bytes to name within the string table */
            public uint Name;
            /// <summary>
            /// Width-dependent symbol fields live in the 32- and 64-bit subclasses, whose file
            /// layouts order them differently; these accessors let callers read either one.
            /// </summary>
            public virtual ulong Size => throw new NotSupportedException();
            public virtual ulong Value => throw new NotSupportedException();
            public virtual ushort Shndx => throw new NotSupportedException();
            internal virtual byte Info => throw new NotSupportedException();
            /// <summary>
            /// Info packs both values, with the type in the low 4 bits and the binding in the high
            /// 4 bits; Info 0x11 gives Type Object and Bind Global, and 0x12 gives Function and
            /// Global.
            /// </summary>
            public SymbolType Type => (SymbolType)(Info & 0xf);
            public SymbolBindType Bind => (SymbolBindType)(Info >> 4);
            internal virtual void changeEndianess() => Name = Name.changeEndianess();
        }

        /// <summary>
        /// 32-bit entry layout after Name is value, size, info, other and section index: 4 + 4 + 4
        /// + 1 + 1 + 2 = 16 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        internal sealed class ELFSymbol32 : ELFSymbol
        {
            private uint _value;
            private uint _size;
            public byte _info;
            private byte _other;
            public ushort _shndx;
            public override ulong Size => _size;
            public override ulong Value => _value;
            public override ushort Shndx => _shndx;
            internal override byte Info => _info;
            /// <summary>
            /// Only multi-byte fields are swapped; info and other are single bytes.
            /// </summary>
            internal override void changeEndianess()
            {
                base.changeEndianess();
                _value = _value.changeEndianess();
                _size = _size.changeEndianess();
                _shndx = _shndx.changeEndianess();
            }
        }

        /// <summary>
        /// The 64-bit entry layout places info, other and section index before value and size (4 +
        /// 1 + 1 + 2 + 8 + 8 = 24 bytes), and the field order here must match that file order for
        /// marshalling.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        internal sealed class ELFSymbol64 : ELFSymbol
        {
            private byte _info;
            private byte _other;
            public ushort _shndx;
            private ulong _value;
            private ulong _size;
            public override ulong Size => _size;
            public override ulong Value => _value;
            public override ushort Shndx => _shndx;
            internal override byte Info => _info;
            internal override void changeEndianess()
            {
                base.changeEndianess();
                _shndx = _shndx.changeEndianess();
                _value = _value.changeEndianess();
                _size = _size.changeEndianess();
            }
        }

        /// <summary>
        /// A symbol paired with its name, which is read from the string table during construction.
        /// </summary>
        public sealed class SymbolValue
        {
            public string Name { get; private set; }
            public ELFSymbol Symbol { get; private set; }
            /// <summary>
            /// Moves the shared reader to strTab.Ofs + Name and leaves it past the terminator, so
            /// the caller must reposition before reading the next entry, as open does.
            /// </summary>
            internal SymbolValue(ELFSymbol symbol, ELFSection strTab, BinaryReader br)
            {
                Symbol = symbol;
                Name = null;
                br.BaseStream.Position = (long)strTab.Ofs + symbol.Name;
                Name = readZeroTerminatedString(br);
            }
        }

        /// <summary>
        /// Section type codes from the section header; only PROGBITS, NOBITS, SYMTAB and DYNSYM
        /// drive decisions in this class.
        /// </summary>
        public enum SectionType : uint
        {
            NULL = 0x0,
            PROGBITS = 0x1,
            SYMTAB = 0x2,
            STRTAB = 0x3,
            RELA = 0x4,
            HASH = 0x5,
            DYNAMIC = 0x6,
            NOTE = 0x7,
            NOBITS = 0x8,
            REL = 0x9,
            SHLIB = 0x0A,
            DYNSYM = 0x0B,
            INIT_ARRAY = 0x0E,
            FINI_ARRAY = 0x0F,
            PREINIT_ARRAY = 0x10,
            GROUP = 0x11,
            SYMTAB_SHNDX = 0x12,
            SHT_RELR = 0x13,
        }

        /// <summary>
        /// Values of the low 4 bits of a symbol's info byte; open keeps only Object symbols.
        /// </summary>
        public enum SymbolType
        {
            /// <summary> unspecified </summary>
            None = 0,
            /// <summary> data object </summary>
            Object = 1,
            /// <summary> function entry point </summary>
            Function = 2,
            /// <summary> associated with a section </summary>
            Section = 3,
            /// <summary> source file name </summary>
            File = 4,
            /// <summary> uninitialized common block </summary>
            Common = 5,
            /// <summary> thread local data object </summary> 
            TLS = 6,
            LoProc = 13,
            HiProc = 15
        }

        /// <summary>
        /// Values of the high 4 bits of a symbol's info byte, exposed through Bind.
        /// </summary>
        public enum SymbolBindType
        {
            Local = 0,
            Global = 1,
            Weak = 2,
            LoProc = 13,
            HiProc = 15
        }

        /// <summary>
        /// Section header flag bits; getDataSections requires both WRITE and ALLOC.
        /// </summary>
        [Flags]
        public enum FlagsType : ulong
        {
            WRITE = 1,
            ALLOC = 2,
            EXECINSTR = 4,
            MERGE = 0x00000010,
            STRINGS = 0x00000020,
            INFO_LINK = 0x00000040,
            LINK_ORDER = 0x00000080,
            OS_NONCONFORMING = 0x00000100,
            GROUP = 0x00000200,
            TLS = 0x00000400,
            COMPRESSED = 0x00000800
        }

        /// <summary>
        /// Class byte at offset 4 of the file; any other value makes open return null.
        /// </summary>
        public enum FormatType : byte
        {
            [Description("32 Bit")]
            _32Bit = 0x1,
            [Description("64 Bit")]
            _64Bit = 0x2,
        }

        /// <summary>
        /// Data-encoding byte of the identification block, compared with the host byte order in
        /// open.
        /// </summary>
        public enum EndiannessType : byte
        {
            [Description("Little Endian")]
            LittleEndian = 0x01,
            [Description("Big Endian")]
            BigEndian = 0x02,
        }

        public enum VersionType : byte
        {
            Original = 0x01
        }

        public enum OSType : byte
        {
            SystemV = 0x00,
            HPUX = 0x01,
            NetBSD = 0x02,
            Linux = 0x03,
            Solaris = 0x06,
            AIX = 0x07,
            IRIX = 0x08,
            FreeBSD = 0x09,
            OpenBSD = 0x0C,
        }

        public enum TypeType : ushort
        {
            None = 0x00,
            Relocatable = 0x01,
            Executable = 0x02,
            Shared = 0x03, // DLL
            Core = 0x04,
        }

        /// <summary>
        /// Target architecture code from the header; the Description attributes hold readable
        /// names.
        /// </summary>
        public enum MachineType : ushort
        {
            [Description("No machine")]
            NONE = 0,
            [Description("AT&T WE 32100")]
            M32 = 1,
            SPARC = 2,
            [Description("Intel 80386")]
            _386 = 3,
            [Description("Motorola 68000")]
            _68K = 4,
            [Description("Motorola 88000")]
            _88K = 5,
            [Description("Intel MCU")]
            IAMCU = 6,
            [Description("Intel 80860")]
            __860 = 7,
            [Description("MIPS I Architecture")]
            MIPS = 8,
            [Description("IBM System/370 Processor")]
            S370 = 9,
            [Description("MIPS RS3000 Little-endian")]
            MIPS_RS3_LE = 10,
            [Description("Hewlett-Packard PA-RISC")]
            PARISC = 15,
            [Description("Fujitsu VPP500")]
            VPP500 = 17,
            [Description("Enhanced instruction set SPARC")]
            SPARC32PLUS = 18,
            [Description("Intel 80960")]
            _960 = 19,             // aka i960
            [Description("PowerPC")]
            PPC = 20,
            [Description("64-bit PowerPC")]
            PPC64 = 21,
            [Description("IBM System/390 Processor")]
            S390 = 22,
            [Description("IBM SPU/SPC")]
            SPU = 23,
            [Description("NEC V800")]
            V800 = 36,
            [Description("Fujitsu FR20")]
            FR20 = 37,
            [Description("TRW RH-32")]
            RH32 = 38,
            [Description("Motorola RCE")]
            RCE = 39,
            [Description("ARM 32-bit architecture (AARCH32)")]
            ARM = 40,
            [Description("Digital Alpha")]
            ALPHA = 41,
            [Description("Hitachi SH")]
            SH = 42,
            [Description("SPARC Version 9")]
            SPARCV9 = 43,         // 64-bit
            [Description("Siemens Tricore embedded processor")]
            TRICORE = 44,
            [Description("Argonaut RISC Core, Argonaut Technologies Inc.")]
            ARC = 45,
            [Description("Hitachi H8/300")]
            H8_300 = 46,
            [Description("Hitachi H8/300H")]
            H8_300H = 47,
            [Description("Hitachi H8S")]
            H8S = 48,
            [Description("Hitachi H8/500")]
            H8_500 = 49,
            [Description("Intel IA-64 processor architecture")]
            IA_64 = 50,
            [Description("Stanford MIPS-X")]
            MIPS_X = 51,
            [Description("Motorola ColdFire")]
            COLDFIRE = 52,
            [Description("Motorola M68HC12")]
            _68HC12 = 53,
            [Description("Fujitsu MMA Multimedia Accelerator")]
            MMA = 54,
            [Description("Siemens PCP")]
            PCP = 55,
            [Description("Sony nCPU embedded RISC processor")]
            NCPU = 56,
            [Description("Denso NDR1 microprocessor")]
            NDR1 = 57,
            [Description("Motorola Star*Core processor")]
            STARCORE = 58,
            [Description("Toyota ME16 processor")]
            ME16 = 59,
            [Description("STMicroelectronics ST100 processor")]
            ST100 = 60,
            [Description("Advanced Logic Corp. TinyJ embedded processor family")]
            TINYJ = 61,
            [Description("AMD x86-64 architecture")]
            X86_64 = 62,
            [Description("Sony DSP Processor")]
            PDSP = 63,
            [Description("Digital Equipment Corp. PDP-10")]
            PDP10 = 64,
            [Description("Digital Equipment Corp. PDP-11")]
            PDP11 = 65,
            [Description("Siemens FX66 microcontroller")]
            FX66 = 66,
            [Description("STMicroelectronics ST9+ 8/16 bit microcontroller")]
            ST9PLUS = 67,
            [Description("STMicroelectronics ST7 8-bit microcontroller")]
            ST7 = 68,
            [Description("Motorola MC68HC16 Microcontroller")]
            _68HC16 = 69,
            [Description("Motorola MC68HC11 Microcontroller")]
            _68HC11 = 70,
            [Description("Motorola MC68HC08 Microcontroller")]
            _68HC08 = 71,
            [Description("Motorola MC68HC08 Microcontroller")]
            _68HC05 = 72,
            [Description("Silicon Graphics SVx")]
            SVX = 73,
            [Description("STMicroelectronics ST19 8-bit microcontroller")]
            ST19 = 74,
            [Description("Digital VAX")]
            VAX = 75,
            [Description("Axis Communications 32-bit embedded processor")]
            CRIS = 76,
            [Description("Infineon Technologies 32-bit embedded processor")]
            JAVELIN = 77,
            [Description("Element 14 64-bit DSP Processor")]
            FIREPATH = 78,
            [Description("LSI Logic 16-bit DSP Processor")]
            ZSP = 79,
            [Description("Donald Knuth's educational 64-bit processor")]
            MMIX = 80,
            [Description("Harvard University machine-independent object files")]
            HUANY = 81,
            [Description("SiTera Prism")]
            PRISM = 82,
            [Description("Atmel AVR 8-bit microcontroller")]
            AVR = 83,
            [Description("Fujitsu FR30")]
            FR30 = 84,
            [Description("Mitsubishi D10V")]
            D10V = 85,
            [Description("Mitsubishi D30V")]
            D30V = 86,
            [Description("NEC v850")]
            V850 = 87,
            [Description("Mitsubishi M32R")]
            M32R = 88,
            [Description("Matsushita MN10300")]
            MN10300 = 89,
            [Description("Matsushita MN10200")]
            MN10200 = 90,
            [Description("picoJava")]
            PJ = 91,
            [Description("OpenRISC 32-bit embedded processor")]
            OPENRISC = 92,
            [Description("ARC International ARCompact processor")]
            ARC_COMPACT = 93,          // New name for EM_ARC_A5
            [Description("Tensilica Xtensa Architecture")]
            XTENSA = 94,
            [Description("Alphamosaic VideoCore processor")]
            VIDEOCORE = 95,
            [Description("Thompson Multimedia General Purpose Processor")]
            TMM_GPP = 96,
            [Description("National Semiconductor 32000 series")]
            NS32K = 97,
            [Description("Tenor Network TPC processor")]
            TPC = 98,
            [Description("Trebia SNP 1000 processor")]
            SNP1K = 99,
            [Description("STMicroelectronics ST200 microcontroller")]
            ST200 = 100,
            [Description("Ubicom IP2xxx microcontroller family")]
            IP2K = 101,
            [Description("MAX Processor")]
            MAX = 102,
            [Description("National Semiconductor CompactRISC microprocessor")]
            CR = 103,
            [Description("Fujitsu F2MC16")]
            F2MC16 = 104,
            [Description("Texas Instruments embedded microcontroller msp430")]
            MSP430 = 105,
            [Description("Analog Devices Blackfin (DSP) processor")]
            BLACKFIN = 106,
            [Description("S1C33 Family of Seiko Epson processors")]
            SE_C33 = 107,
            [Description("Sharp embedded microprocessor")]
            SEP = 108,
            [Description("Arca RISC Microprocessor")]
            ARCA = 109,
            [Description("Microprocessor series from PKU-Unity Ltd.")]
            UNICORE = 110,
            [Description("eXcess: 16/32/64-bit configurable embedded CPU")]
            EXCESS = 111,
            [Description("Icera Semiconductor Inc. Deep Execution Processor")]
            DXP = 112,
            [Description("Altera Nios II soft-core processor")]
            ALTERA_NIOS2 = 113,
            [Description("National Semiconductor CompactRISC CRX microprocessor")]
            CRX = 114,
            [Description("Motorola XGATE embedded processor")]
            XGATE = 115,
            [Description("Infineon C16x/XC16x processor")]
            C166 = 116,
            [Description("Renesas M16C series microprocessors")]
            M16C = 117,
            [Description("Microchip Technology dsPIC30F Digital Signal Controller")]
            DSPIC30F = 118,
            [Description("Freescale Communication Engine RISC core")]
            CE = 119,
            [Description("Renesas M32C series microprocessors")]
            M32C = 120,
            [Description("Altium TSK3000 core")]
            TSK3000 = 131,
            [Description("Freescale RS08 embedded processor")]
            RS08 = 132,
            [Description("Analog Devices SHARC family of 32-bit DSP processors")]
            SHARC = 133,
            [Description("Cyan Technology eCOG2 microprocessor")]
            ECOG2 = 134,
            [Description("Sunplus S+core7 RISC processor")]
            SCORE7 = 135,
            [Description("New Japan Radio (NJR) 24-bit DSP Processor")]
            DSP24 = 136,
            [Description("Broadcom VideoCore III processor")]
            VIDEOCORE3 = 137,
            [Description("RISC processor for Lattice FPGA architecture")]
            LATTICEMICO32 = 138,
            [Description("Seiko Epson C17 family")]
            SE_C17 = 139,
            [Description("The Texas Instruments TMS320C6000 DSP family")]
            C6000 = 140,
            [Description("The Texas Instruments TMS320C2000 DSP family")]
            C2000 = 141,
            [Description("The Texas Instruments TMS320C55x DSP family")]
            C5500 = 142,
            [Description("Texas Instruments Application Specific RISC Processor, 32bit fetch")]
            ARP32 = 143,
            [Description("Texas Instruments Programmable Realtime Unit")]
            PRU = 144,
            [Description("STMicroelectronics 64bit VLIW Data Signal Processor")]
            MMDSP_PLUS = 160,
            [Description("Cypress M8C microprocessor")]
            CYPRESS_M8C = 161,
            [Description("Renesas R32C series microprocessors")]
            R32C = 162,
            [Description("NXP Semiconductors TriMedia architecture family")]
            TRIMEDIA = 163,
            [Description("QUALCOMM DSP6 Processor")]
            QDSP6 = 164,
            [Description("Intel 8051 and variants")]
            _8051 = 165,
            [Description("STMicroelectronics STxP7x family of configurable and extensible RISC processors")]
            STXP7X = 166,
            [Description("Andes Technology compact code size embedded RISC processor family")]
            NDS32 = 167,
            [Description("Cyan Technology eCOG1X family")]
            ECOG1 = 168,        // aka ECOG1X
            [Description("Dallas Semiconductor MAXQ30 Core Micro-controllers")]
            MAXQ30 = 169,
            [Description("New Japan Radio (NJR) 16-bit DSP Processor")]
            XIMO16 = 170,
            [Description("M2000 Reconfigurable RISC Microprocessor")]
            MANIK = 171,
            [Description("Cray Inc. NV2 vector architecture")]
            CRAYNV2 = 172,
            [Description("Renesas RX family")]
            RX = 173,
            [Description("Imagination Technologies META processor architecture")]
            METAG = 174,
            [Description("MCST Elbrus general purpose hardware architecture")]
            MCST_ELBRUS = 175,
            [Description("Cyan Technology eCOG16 family")]
            ECOG16      = 176,     // aka ECOG16
            [Description("National Semiconductor CompactRISC CR16 16-bit microprocessor")]
            CR16 = 177,
            [Description("Freescale Extended Time Processing Unit")]
            ETPU = 178,
            [Description("Infineon Technologies SLE9X core")]
            SLE9X = 179,
            [Description("Intel L10M")]
            L10M = 180,
            [Description("Intel K10M")]
            K10M = 181,
            [Description("ARM 64-bit architecture (AARCH64)")]
            AARCH64 = 183,
            [Description("Atmel Corporation 32-bit microprocessor family")]
            AVR32 = 185,
            [Description("STMicroeletronics STM8 8-bit microcontroller")]
            STM8 = 186,
            [Description("Tilera TILE64 multicore architecture family")]
            TILE64 = 187,
            [Description("Tilera TILEPro multicore architecture family")]
            TILEPRO = 188,
            [Description("Xilinx MicroBlaze 32-bit RISC soft processor core")]
            MICROBLAZE = 189,
            [Description("NVIDIA CUDA architecture")]
            CUDA = 190,
            [Description("Tilera TILE-Gx multicore architecture family")]
            TILEGX = 191,
            [Description("CloudShield architecture family")]
            CLOUDSHIELD = 192,
            [Description("KIPO-KAIST Core-A 1st generation processor family")]
            COREA_1ST = 193,
            [Description("KIPO-KAIST Core-A 2nd generation processor family")]
            COREA_2ST = 194,
            [Description("Synopsys ARCompact V2")]
            ARC_COMPACT2 = 195,
            [Description("Open8 8-bit RISC soft processor core")]
            OPEN8 = 196,
            [Description("Renesas RL78 family")]
            RL78 = 197,
            [Description("Broadcom VideoCore V processor")]
            VIDEOCORE5 = 198,
            [Description("Renesas 78KOR family")]
            _78KOR = 199,
            [Description("Freescale 56800EX Digital Signal Controller (DSC)")]
            _56800EX = 200,
            [Description("Beyond BA1 CPU architecture")]
            BA1 = 201,
            [Description("Beyond BA2 CPU architecture")]
            BA2 = 202,
            [Description("XMOS xCORE processor family")]
            XCORE = 203,
            [Description("Microchip 8-bit PIC(r) family")]
            MCHP_PIC = 204,
            [Description("Reserved by Intel")]
            _205 = 205,
            [Description("Reserved by Intel")]
            _206 = 206,
            [Description("Reserved by Intel")]
            _207 = 207,
            [Description("Reserved by Intel")]
            _208 = 208,
            [Description("Reserved by Intel")]
            _209 = 209,
            [Description("KM211 KM32 32-bit processor")]
            KM32 = 210,
            [Description("KM211 KMX32 32-bit processor")]
            KMX32 = 211,
            [Description("KM211 KMX16 16-bit processor")]
            KMX16 = 212,
            [Description("KM211 KMX8 8-bit processor")]
            KMX8 = 213,
            [Description("KM211 KVARC processor")]
            KVARC = 214,
            [Description("Paneve CDP architecture family")]
            CDP = 215,
            [Description("Cognitive Smart Memory Processor")]
            COGE = 216,
            [Description("Bluechip Systems CoolEngine")]
            COOL = 217,
            [Description("Nanoradio Optimized RISC")]
            NORC = 218,
            [Description("CSR Kalimba architecture family")]
            CSR_KALIMBA = 219,
            [Description("Zilog Z80")]
            Z80 = 220,
            [Description("Controls and Data Services VISIUMcore processor")]
            VISIUM = 221,
            [Description("FTDI Chip FT32 high performance 32-bit RISC architecture")]
            FT32 = 222,
            [Description("Moxie processor family")]
            MOXIE = 223,
            [Description("AMD GPU architecture")]
            AMDGPU = 224,
            [Description("RISC-V")]
            RISCV = 243,
            [Description("Lanai 32-bit processor")]
            EM_LANAI = 244,
            [Description( " Linux kernel bpf virtual machine")]
            EM_BPF = 247
        }

        /// <summary>
        /// Only stores what open has already parsed; the collections start empty and open fills
        /// them afterwards, and the changeEndianess flag is kept as IsLittleEndianFile.
        /// </summary>
        private ELFFile(ELFHeader header, string path, BinaryReader br, bool changeEndianess) : base(path)
        {
            Sections = new SectionList();
            Symbols = new Dictionary<string, SymbolValue>();
            Header = header;
            Reader = br;
            IsLittleEndianFile = changeEndianess;
        }

        /// <summary>
        /// Null when open was called with useDwarf false; otherwise built after sections and
        /// symbols are loaded.
        /// </summary>
        public DWARFInfo Dwarf { get; private set; }

        static ELFFile() => Log = LogManager.GetLogger(typeof(ELFFile));

        /// <summary>
        /// Reads section header idx at SectHdrOffs + idx × SectHdrEntrySize: offset 0x2000, entry
        /// size 40 and idx 3 read 40 bytes at 0x2078. Returns null when the format is unknown or
        /// conversion fails, and swaps byte order only for a converted section.
        /// </summary>
        private static ELFSection readSection(BinaryReader br, ELFHeader header, ulong idx, bool changeEndianess)
        {
            br.BaseStream.Position = (long)header.SectHdrOffs + ((long)idx * header.SectHdrEntrySize);
            byte[] data = br.ReadBytes(header.SectHdrEntrySize);
            ELFSection section = null;
            switch (header.Format)
            {
                case FormatType._32Bit:
                    if (data.convertToReference(out ELFSection32 s32))
                    {
                        section = s32;
                    }
                    break;
                case FormatType._64Bit:
                    if (data.convertToReference(out ELFSection64 s64))
                    {
                        section = s64;
                    }
                    break;
            }
            if (changeEndianess && section != null)
            {
                section.changeEndianess();
            }
            return section;
        }

        /// <summary>
        /// Returns a loaded ELFFile, or null when the file is shorter than a 32-bit header, lacks
        /// the ELF magic, has an unknown class byte, or declares a header size other than 52 or 64.
        /// Exceptions during loading close the streams and are rethrown. With copyFileToMemory the
        /// whole file is copied and the file handle is released before returning; otherwise the
        /// FileStream stays open under Reader until Dispose.
        /// </summary>
        public static ELFFile open(string path, bool copyFileToMemory = true, bool useDwarf = true)
        {
            ELFFile res = null;
            FileStream fs = null;
            BinaryReader br = null;
            MemoryStream ms = null;

            // Opened read-only with FileShare.Read, so other readers can open the file while it is
            // parsed.
            fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read);
            try
            {
            // 52 bytes is the smaller header layout, so a shorter file cannot be read by this
            // class.
            if (fs.Length < ELFHeader32.Size1)
            {
                fs.Close();
                return null;
            }

            // The memory copy also enables the buffer fast paths in the string readers.
            if (copyFileToMemory)
            {
                ms = new MemoryStream();
                fs.CopyTo(ms);
                ms.Position = 0;
                br = new BinaryReader(ms, Encoding.UTF8);
            }
            else
            {
                br = new BinaryReader(fs, Encoding.UTF8);
            }

            // Five bytes cover the 4-byte magic and the class byte that selects the header layout.
            byte[] data = br.ReadBytes(5);
            // The four magic bytes 0x7F, 'E', 'L', 'F' read as a little-endian 32-bit value give
            // this constant.
            if (BitConverter.ToUInt32(data, 0) != 0x464C457Fu) // 0x7F ELF
            {
                br.Close();
                fs.Close();
                return null; // no elf
            }

            // The class byte picks the header, section and symbol layouts used for the rest of the
            // load.
            FormatType format = (FormatType)data[4];
            // Rewinds so the header is marshalled from byte 0, including the identification block
            // already checked.
            br.BaseStream.Position = 0;
            ELFHeader header = null;

            switch (format)
            {
                case FormatType._32Bit:
                    data = br.ReadBytes(ELFHeader32.Size1);
                    if (data.convertToReference(out ELFHeader32 s32))
                    {
                        header = s32;
                    }
                    break;
                case FormatType._64Bit:
                    data = br.ReadBytes(ELFHeader64.Size1);
                    if (data.convertToReference(out ELFHeader64 s64))
                    {
                        header = s64;
                    }
                    break;
            }

            // An unrecognised class byte or failed marshalling ends loading with null.
            if (header == null)
            {
                br.Close();
                fs.Close();
                return null;
            }

            // Swap when file and host byte order differ, as with a big-endian file on a
            // little-endian host or the reverse; the same flag is reused for every section and
            // symbol read later.
            bool changeEndianess = (BitConverter.IsLittleEndian && header.Endianness == EndiannessType.BigEndian)
                || (!BitConverter.IsLittleEndian && header.Endianness == EndiannessType.LittleEndian);

            if (changeEndianess)
            {
                // The swap has to come before the Size check because Size is a multi-byte field.
                header.changeEndianess();
            }
            // Either size is accepted whatever the class byte says.
            if (header.Size != ELFHeader32.Size1 && header.Size != ELFHeader64.Size1)
            {
                br.Close();
                fs.Close();
                return null; // Not supported
            }

            // The reader is handed to the result here, and every later step reads through it.
            res = new ELFFile(header, path, br, changeEndianess);

            // sections
            ELFSection zeroSection = null;
            // Entry 0 is normally skipped. When the header's section count is 0, the loop starts
            // at entry 0 instead, that entry's Size supplies the real count capped by maxCount,
            // and the loop then continues from entry 1.
            ulong idx = 1;
            ulong count = header.SectHdrEntryCount;
            // maxCount is how many whole entries fit between SectHdrOffs and the end of the
            // stream: a 0x3000-byte file with headers at 0x2000 and 40-byte entries allows 4096 /
            // 40 = 102, and an entry size of 0 gives 1.
            ulong maxCount = header.SectHdrEntrySize == 0
                ? 1
                : (ulong)readableCount(br, header.SectHdrOffs, ulong.MaxValue) / header.SectHdrEntrySize;
            if (count == 0)
            {
                idx = 0; count = 1;
            } 
            for (ulong i = idx; i < count; i++)
            {
                ELFSection section = readSection(br, header, i, changeEndianess);
                if (section != null)
                {
                    // Entry 0 serves only for the count and is never added to Sections.
                    if (i == 0)
                    {
                        count = Math.Min(section.Size, maxCount);
                    }
                    else
                    {
                        res.Sections.Add(new SectionValue(section));
                        // Remembers the section whose index equals the header's name-section
                        // index; its string data supplies the section names.
                        if (header.SectHdrEntryIdxName == i)
                        {
                            zeroSection = section; // The name section is in this segment!!!
                        }
                    }
                }
            }

            // Set names
            if (zeroSection != null)
            {
                // Names are resolved only after all headers are read, because the name section may
                // come after the sections that refer to it. Without it every Name stays null, and
                // the name-based symbol table pairing finds nothing.
                res.Sections.setNames(zeroSection, br);
            }

            // Get Symtab and strtab
            {
                // Each tuple holds a symbol table section and the string table its names are read
                // from.
                IEnumerable<Tuple<SectionValue, SectionValue>> symTabs = res.Sections.getSymTabs();
                foreach (Tuple<SectionValue, SectionValue> symTab in symTabs)
                {
                    SectionValue symSec = symTab.Item1;
                    ulong entSize = symSec.Section.EntSize;
                    // A zero entry size would divide by zero below, and sizes above int.MaxValue
                    // cannot be passed to ReadBytes.
                    if (entSize == 0 || entSize > int.MaxValue)
                    {
                        continue;
                    }
                    // Entries are counted from the readable part of the section only, so a
                    // 160-byte table of 16-byte entries gives 10.
                    ulong entries = (ulong)readableCount(br, symSec.Section.Ofs, symSec.Section.Size) / entSize;
                    // Entry 0 is skipped, so a table of 10 entries yields at most 9 symbols.
                    for (ulong j = 1; j < entries; j++)
                    {
                        // Each entry is read at its own computed offset because building the
                        // previous SymbolValue moved the reader into the string table.
                        br.BaseStream.Position = (long)symSec.Section.Ofs + ((long)j * (long)symSec.Section.EntSize);
                        data = br.ReadBytes((int)symSec.Section.EntSize);

                        ELFSymbol symObj = null;

                        switch (header.Format)
                        {
                            case FormatType._32Bit:
                                if (data.convertToReference(out ELFSymbol32 sym32))
                                {
                                    symObj = sym32;
                                }
                                break;
                            case FormatType._64Bit:
                                if (data.convertToReference(out ELFSymbol64 sym64))
                                {
                                    symObj = sym64;
                                }
                                break;
                        }

                        if (changeEndianess && symObj != null)
                        {
                            symObj.changeEndianess();
                        }
                        // Zero-size symbols and entries that failed to marshal are dropped before
                        // their names are read.
                        if (symObj == null || symObj.Size == 0)
                        {
                            continue;
                        }
                        var symVal = new SymbolValue(symObj, symTab.Item2.Section, br);
                        // Only named Object symbols are kept; functions, sections, files and the
                        // other types are dropped.
                        if (!string.IsNullOrEmpty(symVal.Name)
                            && symVal.Symbol.Type == SymbolType.Object
                            && symVal.Symbol.Size > 0)
                        {
                            // The indexer replaces an existing entry, so when names repeat the
                            // last one read wins, and DYNSYM entries, read after SYMTAB, replace
                            // SYMTAB entries of the same name.
                            res.Symbols[symVal.Name] = symVal;
                        }
                    }
                }
            }

            // Open Dwarf
            if (useDwarf)
            {
                // Built last, after Sections and Symbols are filled; it receives the whole file
                // object.
                res.Dwarf = new DWARFInfo(res);
            }

            // In memory mode the file handle is no longer needed; in stream mode fs must stay open
            // because Reader reads from it.
            if (copyFileToMemory)
            {
                fs.Close();
            }
            return res;
            }
            catch
            {
                // Closes whatever was created before the failure, then rethrows the original
                // exception.
                br?.Close();
                fs.Close();
                ms?.Close();
                throw;
            }
        }

        /// <summary>
        /// Marked obsolete with error set, so any call fails to compile; DWARF loading is chosen
        /// through open's useDwarf parameter.
        /// </summary>
        [Obsolete("Obsolete, use the analyzeDwarf parameter in the ELFFile.open method to disable DWARF support", true)]
        public void analyzeDwarf(HashSet<string> a2lSymbols = null, int maxVarDepth = 1) {}
       
        /// <summary>
        /// Maps a symbol's section index to Sections by subtracting 1, since entry 0 is not stored:
        /// Shndx 3 returns Sections[2], while index 0 and indexes past the list give null.
        /// </summary>
        public SectionValue getSection(ELFSymbol symbol)
        {
            int idx = symbol.Shndx - 1;
            return (idx < 0 || idx >= Sections.Count) ? null : Sections[idx];
        }

        /// <summary>
        /// Resolves an A2L address object's linked name, searching DWARF symbols first with the
        /// full split name; only a single-part name falls back to the ELF symbol dictionary. slack
        /// comes from getOffsetLinkName and is reset to 0 when DWARF finds the symbol, and null
        /// means no match.
        /// </summary>
        private UpdaterSymbols getSymbol(A2LADDRESS a2lAddr, out int slack)
        {
            var idf = splitSymbolName(a2lAddr.getOffsetLinkName(out slack));
            var rootIdf = idf[0].Name;

            UpdaterSymbols varSymbol = (Dwarf?.Symbols.getChild(idf, 0, null, 0));
            if (varSymbol != null)
            {
                slack = 0;
                return varSymbol;
            }

            if (idf.Count != 1 || !Symbols.TryGetValue(rootIdf, out var s))
            {
                return null;
            }
            return new UpdaterSymbols(s);
        }

        /// <summary>
        /// Walks the A2L address objects of each module, skipping instanced ones, and returns one
        /// UpdateData per object looked up. The entry is NotMatched when no symbol is found,
        /// Matched when address and size agree, and otherwise an adjust entry carrying the symbol's
        /// address and size. Objects whose symbol has zero Size get no entry. dataSegStart and
        /// dataSegLen cover the symbols of record layout references, or stay ulong.MaxValue and 0
        /// when there are none.
        /// </summary>
        public override IList<UpdateData> getValuesToSynchronize(A2LParser parser, out ulong dataSegStart, out ulong dataSegLen)
        {
            dataSegStart = ulong.MaxValue;
            dataSegLen = 0;
            var values = new List<UpdateData>();
            foreach (A2LMODULE module in parser.Project.getNodeList<A2LMODULE>(false))
            {
                foreach (A2LADDRESS a2lAddr in module.enumChildNodes<A2LADDRESS>())
                {
                    if (a2lAddr.IsInstanced)
                    {
                        continue;
                    }
                    // Record layout references without a resolved layout are skipped and produce
                    // no entry.
                    if (a2lAddr is A2LRECORD_LAYOUT_REF recordRef && recordRef.RefRecordLayout == null)
                    {
                        continue;
                    }
                    UpdaterSymbols s = getSymbol(a2lAddr, out int slack);
                    if (s == null)
                    {
                        // ulong.MaxValue marks the missing address.
                        values.Add(new UpdateData(a2lAddr, UpdateType.NotMatched, ulong.MaxValue, 0));
                        continue;
                    }
                    if (s.Size == 0)
                    {
                        continue;
                    }
                    bool isModule = a2lAddr is A2LRECORD_LAYOUT_REF;
                    if (isModule)
                    {
                        // Grows the segment to cover both its old range and this symbol. A segment
                        // at 0x1002 with length 6 plus a symbol at 0x1000 of 2 bytes gives end
                        // max(0x1008, 0x1002) = 0x1008, start 0x1000 and length 8. For the first
                        // symbol the old end counts as 0, so that symbol alone sets the range.
                        ulong endAddr = Math.Max(dataSegStart == ulong.MaxValue ? 0 : dataSegStart + dataSegLen, s.Address + s.ByteSize);
                        dataSegStart = Math.Min(dataSegStart, s.Address);
                        dataSegLen = endAddr - dataSegStart;
                    }

                    int localA2lSize = a2lAddr.getMemorySize();
                    // The expected address is the symbol's address plus slack: a symbol at 0x4000
                    // with slack 4 matches an A2L address of 0x4004 when the sizes also agree.
                    if ((ulong)a2lAddr.Address == s.Address + (ulong)slack && localA2lSize == (long)s.ByteSize)
                    {
                        values.Add(new UpdateData(a2lAddr, UpdateType.Matched, (ulong)a2lAddr.Address, (ulong)localA2lSize));
                    }
                    else
                    {
                        // A size difference takes precedence, so when both address and size differ
                        // the type is AdjustAddressAndSize.
                        UpdateType utype = localA2lSize != (long)s.ByteSize ? UpdateType.AdjustAddressAndSize : UpdateType.AdjustAddress;
                        var uData = new UpdateData(a2lAddr, utype, s.Address + (ulong)slack, s.ByteSize);
                        values.Add(uData);
                    }
                }
            }

            // finish segment (32-bit aligned)
            if (dataSegStart != ulong.MaxValue)
            {
                // Rounds the start down to a multiple of 4, so 0x1002 becomes 0x1000; the length
                // is not changed.
                dataSegStart &= ~3UL;
            }
            return values;
        }

        /// <summary>
        /// Closing the reader also closes its stream, whether that is the FileStream or the memory
        /// copy.
        /// </summary>
        public void Dispose() => Reader.Close();

        /// <summary>
        /// Returns how many bytes can be read from offset: 0 when offset is at or past the end,
        /// otherwise the smaller of size and the remaining length, capped at int.MaxValue. A
        /// 1000-byte stream with offset 900 and size 200 gives 100, and size ulong.MaxValue gives
        /// everything up to the end.
        /// </summary>
        private static int readableCount(BinaryReader br, ulong offset, ulong size)
        {
            ulong length = (ulong)br.BaseStream.Length;
            if (offset >= length)
            {
                return 0;
            }
            return (int)Math.Min(Math.Min(size, length - offset), (ulong)int.MaxValue);
        }

        /// <summary>
        /// Reads a zero-terminated string at the reader's current position and leaves the position
        /// just past the terminator.
        /// </summary>
        internal static string readZeroTerminatedString(BinaryReader br)
        {
            if (br.BaseStream is MemoryStream ms)
            {
                var buffer = ms.GetBuffer();
                long length = ms.Length;
                // Returns empty when the position is already at or past the end of the data.
                long startPos = br.BaseStream.Position;
                if (startPos >= length)
                {
                    return string.Empty;
                }
                int start = (int)startPos;
                int end = Array.IndexOf(buffer, (byte)0, start, (int)(length - start));
                int count = (end < 0 ? (int)length : end) - start;
                string res = Encoding.UTF8.GetString(buffer, start, count);
                // Advances past the text bytes and their terminator, so three bytes of text at
                // position 10 move the position to 14.
                br.BaseStream.Position += count + 1;
                return res;
            }

            // The stream path decodes one character at a time with the reader's encoding.
            var builder = new StringBuilder();
            char c;
            while ((c = br.ReadChar()) != '\0')
            {
                builder.Append(c);
            }
            return builder.ToString();
        }
    }
}
