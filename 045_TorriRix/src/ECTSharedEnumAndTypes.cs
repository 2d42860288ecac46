using System.Runtime.InteropServices;

namespace TorriRix
{
    /// <summary>
    /// Types shared by the ELF/DWARF analysis (TALDARIO), the device database and the 32-bit agent.
    /// </summary>
    public static class ECTSharedEnumAndTypes
    {
        /// <summary>
        /// Byte order of an ELF file: LSB little endian, MSB big endian.
        /// </summary>
        public enum Endian_ECT
        {
            LSB,
            MSB
        }

        /// <summary>
        /// One variable of an ELF file as the analysis reports it (also the layout a native
        /// analysis library returns).
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
        public struct ElfObjectType
        {
            [MarshalAs(UnmanagedType.LPStr)] public string Name;
            public uint Address;
            public uint byteSize;
            public uint bitOffset;
            public uint bitSize;
            public byte flagBitValue;
            public byte flagELFVarType;
            public byte flagStatic;
            [MarshalAs(UnmanagedType.LPStr)] public string moduleName;
            [MarshalAs(UnmanagedType.LPStr)] public string functionName;
        }

        /// <summary>
        /// An analysed variable: the reported data plus the clean name and the states the
        /// analysis keeps for it.
        /// </summary>
        public struct ElfObjectType_ECT
        {
            public ElfObjectType DaDll;
            public string MyCleanName;
            public bool AddressIsValid;
            public bool StructuredVarArray;
            public bool TypeDefinedBeforeAddressAssignment;
        }
    }
}
