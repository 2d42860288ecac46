using System;
using System.Collections.Generic;
using System.Linq;
using TALDARIO.ELF.Sections;
using TorriRix;

namespace TALDARIO.ELF
{
    /// <summary>
    /// Result of loading and analysing an ELF file; the values are also the exit codes of the
    /// out-of-process exporter (RalvaNo).
    /// </summary>
    public static class Consts
    {
        public enum DWARF_ANALYSIS_RESULTCODE
        {
            SUCCESS = 0,
            UNHANDLED_ERROR = 1,
            ERROR_fopenCode = 2,
            ELF_VERSION_UNMANAGED_ERROR = 3,
            FORMAT_NOTELF_ERROR = 4,
            FORMAT_NOTLIBRARY_ERROR = 5,
            RESULT_FILE_UNREADABLE_ERROR = 6,
            RESULT_FILE_SIZE_LIMIT_EXCEEDED_ERROR = 7,
            RESULT_FILE_HEADER_SIZE_LIMIT_EXCEEDED_ERROR = 8,
            ERROR_OFFSET_INFO_sizex = 9,
            ERROR_INIT_LST_sizex = 10,
            CannotFindInfoOrAbbrevSections = 11
        }
    }

    /// <summary>
    /// ELF class of a file, from the fifth identification byte.
    /// </summary>
    public enum ELFClass
    {
        Bit32,
        Bit64,
        NotELF
    }

    /// <summary>
    /// An ELF file: its sections (looked up by name) and its byte order.
    /// </summary>
    public interface IELF
    {
        IEnumerable<ISection> Sections { get; }
        ISection GetSection(string name);
        ECTSharedEnumAndTypes.Endian_ECT Endianess { get; }
    }

    /// <summary>
    /// An ELF file read with ELFSharp; T is the address width (UInt32 or Int64 as ELFReader picks
    /// it).
    /// </summary>
    public sealed class ELF<T> : IELF where T : struct
    {
        private readonly List<ISection> mSections;

        public ELF(string fileName)
        {
            var elf = ELFSharp.ELF.ELFReader.Load(fileName);
            Endianess = elf.Endianess == ELFSharp.Endianess.LittleEndian ? ECTSharedEnumAndTypes.Endian_ECT.LSB : ECTSharedEnumAndTypes.Endian_ECT.MSB;
            mSections = elf.Sections.Select(s => s is ELFSharp.ELF.Sections.ISymbolTable ? new SymbolTable(s) : new Section(s)).ToList<ISection>();
            elf.Dispose();
        }

        public IEnumerable<ISection> Sections => mSections;

        public ISection GetSection(string name) => mSections.FirstOrDefault(s => s.Name == name);

        public ECTSharedEnumAndTypes.Endian_ECT Endianess { get; }
    }

    /// <summary>
    /// The name suffix of an array element: "[3]".
    /// </summary>
    internal static class ArrayIndexString
    {
        internal static string IndexString(int index) => "[" + index + "]";
    }

    /// <summary>
    /// Set to the file offset of .debug_info while a file is analysed.
    /// </summary>
    internal static class _UnitInfo_GetUnitIndexFromAddress
    {
        internal static long globalDwarfInfoSectionLocationStart;
    }
}

namespace TALDARIO.ELF.Sections
{
    /// <summary>
    /// Section type (sh_type); the numbers are those of the ELF format.
    /// </summary>
    public enum SectionType : uint
    {
        Null = 0,
        ProgBits = 1,
        SymbolTable = 2,
        StringTable = 3,
        NoBits = 8
    }

    /// <summary>
    /// Symbol type (low nibble of st_info).
    /// </summary>
    public enum SymbolType
    {
        NotSpecified = 0,
        Object = 1,
        Function = 2,
        Section = 3,
        File = 4
    }

    public interface ISection
    {
        string Name { get; }
        SectionType Type { get; }
        /// <summary>Offset of the section in the file.</summary>
        long SectionOffset { get; }
        long SectionSize { get; }
        /// <summary>Address of the section in memory (sh_addr).</summary>
        ulong SectionLoadAddress { get; }
    }

    public interface ISymbolEntry
    {
        string Name { get; }
        SymbolType Type { get; }
        ulong Value { get; }
        ulong Size { get; }
    }

    public interface ISymbolTable : ISection
    {
        IEnumerable<ISymbolEntry> Entries { get; }
    }

    internal class Section : ISection
    {
        internal Section(ELFSharp.ELF.Sections.ISection s)
        {
            Name = s.Name;
            Type = (SectionType)(uint)s.Type;
            dynamic d = s;
            SectionOffset = (long)Convert.ToUInt64(d.Offset);
            SectionSize = (long)Convert.ToUInt64(d.Size);
            SectionLoadAddress = Convert.ToUInt64(d.LoadAddress);
        }

        public string Name { get; }
        public SectionType Type { get; }
        public long SectionOffset { get; }
        public long SectionSize { get; }
        public ulong SectionLoadAddress { get; }
    }

    internal sealed class SymbolTable : Section, ISymbolTable
    {
        private readonly List<ISymbolEntry> mEntries = new List<ISymbolEntry>();

        internal SymbolTable(ELFSharp.ELF.Sections.ISection s) : base(s)
        {
            foreach (var e in ((ELFSharp.ELF.Sections.ISymbolTable)s).Entries)
            {
                dynamic d = e;
                mEntries.Add(new SymbolEntry(e.Name, (SymbolType)(int)e.Type, Convert.ToUInt64(d.Value), Convert.ToUInt64(d.Size)));
            }
        }

        public IEnumerable<ISymbolEntry> Entries => mEntries;
    }

    internal sealed class SymbolEntry : ISymbolEntry
    {
        internal SymbolEntry(string name, SymbolType type, ulong value, ulong size)
        {
            Name = name;
            Type = type;
            Value = value;
            Size = size;
        }

        public string Name { get; }
        public SymbolType Type { get; }
        public ulong Value { get; }
        public ulong Size { get; }
    }
}
