/*
 * Recognises ELF files by their first bytes and builds ELF<T> objects from them, picking the type
 * argument from the class byte when the caller does not choose one. MemoryStream2 reports stream
 * positions relative to a base address stored in a static field that every stream shares.
 */
using System;

using System.IO;
using String = System.String;

namespace TALDARIO.ELF
{
    public static class ELFReader
    {
        private static readonly byte[] ELFMagicNumber = { (byte)Convert.ToChar(0x7F), (byte)'E', (byte)'L', (byte)'F', };

        public static Consts.DWARF_ANALYSIS_RESULTCODE Load2(string fileName, out IELF elf)
        {
            if (!LoadCore(fileName, out elf))
            {
                return Consts.DWARF_ANALYSIS_RESULTCODE.FORMAT_NOTELF_ERROR;
            }

            return Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS;
        }
        /// <summary>
        /// Bit32 maps to ELF&lt;UInt32&gt; and Bit64 to ELF&lt;Int64&gt;; NotELF leaves x null and
        /// returns false.
        /// </summary>
        private static bool LoadCore(string o, out IELF x)
        {

            var res = CheckELFType(o);

            switch (res)
            {
                case ELFClass.Bit32:
                    x = new ELF<UInt32>(o);
                    return true;
                case ELFClass.Bit64:
                    x = new ELF<Int64>(o);
                    return true;
                default:
                    x = null;
                    return false;
            }
        }

        // Type チェック用だけど。
        public static ELFClass CheckELFType(string fileName)
        {
            FileInfo info = new FileInfo(fileName);

            // Files under 16 bytes are rejected before the file is opened.
            if (info.Length < 16)
            {
                // ELF ですら無い。
                return ELFClass.NotELF;
            }

            using (BinaryReader reader = new BinaryReader(File.OpenRead(fileName)))
            {
                var bytes = reader.ReadBytes(4);
                for (int i = 0; i < 4; i++)
                {
                    if (bytes[i] != ELFMagicNumber[i])
                    {
                        return ELFClass.NotELF;
                    }
                }

                // The byte after the magic is the class byte; only the value 1 gives Bit32, and
                // every other value gives Bit64.
                return reader.ReadByte() == 1 ? ELFClass.Bit32 : ELFClass.Bit64;
            }
        }

        public static ELF<T> Load<T>(string fileName) where T : struct
        {
            return new ELF<T>(fileName);
        }
        /// <summary>
        /// The caller's T is used whatever class the file has, so a 32-bit file can be loaded as
        /// ELF&lt;Int64&gt;.
        /// </summary>
        public static Boolean TryLoad<T>(string fileName, out ELF<T> elf) where T : struct
        {
            var res = ELFReader.CheckELFType(fileName);

            if (res == ELFClass.Bit32 || res == ELFClass.Bit64)
            {
                elf = new ELF<T>(fileName);
                return true;
            }

            elf = null;
            return false;
        }
    }

    public class MemoryStream2 : MemoryStream
    {
        public long Position2 { get => Position; set => Position = value; }

        /// <summary>
        /// ELFインメモリ上でのアドレスを求める。
        /// 
        /// read の前に実行すること。
        /// </summary>
        /// <returns></returns>
        public string ElfAddress()
        {
            // Worked example: Position 0x1040 with BaseAddress 0x1000 gives "40". The result
            // depends on BaseAddress being set beforehand.
            return (Position - ConversionExtensions.BaseAddress).ToString("X").ToUpper();
        }

    }
}

internal static class ConversionExtensions
{
    /// <summary>
    /// Static and shared by every MemoryStream2, so changing it shifts the addresses of all of
    /// them.
    /// </summary>
    public static long BaseAddress;

    internal static T ConvertTo<T>(this object o)
    {
        // Convert.ChangeType throws when the value cannot be converted to T.
        return (T)System.Convert.ChangeType(o, typeof(T));
    }
}
