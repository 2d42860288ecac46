/*
 * Defines the records produced by symbol matching and the shared base for symbol-file readers. A
 * derived reader's getValuesToSynchronize yields UpdateData entries, and updateAndWriteA2L applies
 * them to the parsed A2L model before writing it out. UpdaterSymbols wraps a found symbol's
 * address and bit size, and splitSymbolName breaks a dotted, indexed symbol name into parts.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using bravelia.ASAP2;

namespace bravelia.Symbols
{
    public sealed class UpdateData
    {
        public readonly A2LADDRESS AddressRef;
        public readonly ulong Address;
        public readonly ulong Size;
        public readonly UpdateType Type;

        /// <summary>
        /// Address defaults to ulong.MaxValue, which is the value NotMatched entries carry.
        /// </summary>
        public UpdateData(A2LADDRESS addressRef, UpdateType type, ulong address = ulong.MaxValue, ulong size = 0)
        {
            AddressRef = addressRef;
            Type = type;
            Address = address;
            Size = size;
        }
    }

    public sealed class UpdaterSymbols
    {
        public readonly ulong Address;
        public readonly uint BitOffset;
        public readonly ulong Size;
        public readonly long ArrayIdx;
        public readonly int[] ArrayDim;
        public readonly object Tag;

        /// <summary>
        /// Size and BitOffset are in bits; a MAP symbol has Size 0, so it is never a bitfield.
        /// </summary>
        public bool IsBitfield => BitOffset > 0 || Size % 8 != 0;

        public ulong ByteSize
        {
            get
            {
                uint bitOffset = BitOffset;
                ulong end = bitOffset + Size;
                uint start = bitOffset / 8;
                // BitOffset 3 and Size 10 end at bit 13, giving 13/8 - 0 + 1 = 2 bytes touched.
                return end / 8 - start + (ulong)(end % 8 != 0 ? 1 : 0);
            }
        }

        internal UpdaterSymbols(ulong address, ulong size, uint bitOffset, long arrayIdx, ELF.DWARF.DWARFInfo.SymbolValue tag)
        {
            Address = address;
            Size = size;
            ArrayIdx = arrayIdx;
            BitOffset = bitOffset;
            Tag = tag;
        }

        internal UpdaterSymbols(ELF.ELFFile.SymbolValue elfSymbol)
        {
            Address = elfSymbol.Symbol.Value;
            // ELF sizes are in bytes, so they are multiplied by 8 to keep Size in bits.
            Size = elfSymbol.Symbol.Size * 8;
            Tag = elfSymbol;
        }

        internal UpdaterSymbols(MAP.MAPFile.SymbolValue mapSymbol)
        {
            Address = mapSymbol.Address;
            Size = 0;
            Tag = mapSymbol;
        }
    }
    
    public abstract class SymbolFile
    {
        internal const char FIELD_SEP = '.';
        static readonly char[] ARRAY_SEP = new char[] { '_', '.', '[', ']' };

        readonly string sourceFile;

        [Category("Data"), ReadOnly(true), Description("Source file path.")]
        public string SourceFile => sourceFile;

        private protected SymbolFile(string sourceFile = null)
        {
            this.sourceFile = sourceFile;
        }

        public abstract IList<UpdateData> getValuesToSynchronize(A2LParser parser, out ulong dataSegStart, out ulong dataSegLen);

        #region HELPER

        /// <summary>
        /// Walks the name from its end, collecting letters into namePart and brackets, underscores
        /// and index digits into indexPart, both reversed, and each '.' closes a part. For "a.b[2]"
        /// the result is [{a}, {b, [2]}]. A '.' seen before any name text, or standing right after
        /// a digit, is kept as text.
        /// </summary>
        internal static IList<SubString> splitSymbolName(string symbol)
        {
            var result = new List<SubString>();
            var namePart = new StringBuilder();
            var indexPart = new StringBuilder();
            var inName = false;
            var current = indexPart;
            var pos = symbol.Length - 1;
            while (pos >= 0)
            {
                var c = symbol[pos--];
                switch (c)
                {
                    case FIELD_SEP:
                        if (!flushPart()) goto case '_';
                        inName = false;
                        if (pos >= 0 && char.IsDigit(symbol[pos])) goto case '_';
                        continue;
                    case '[':
                        if (inName) goto case '_';
                        indexPart.Append(c);
                        current = namePart;
                        continue;
                    case '_':
                    case ']':
                        if (!inName) current = indexPart;
                        break;
                    default:
                        if (char.IsLetter(c))
                        {
                            inName = true;
                            current = namePart;
                        }
                        break;
                }
                current.Append(c);
            }
            flushPart();
            return result;

            // Returns false when no name text is collected yet. An index part longer than two
            // characters that starts and ends with a separator is parsed into Array; any other
            // index text stays in the name.
            bool flushPart()
            {
                if (namePart.Length == 0) return false;

                long[] array = null;
                if (indexPart.Length > 2 && ARRAY_SEP.Contains(indexPart[0]) && ARRAY_SEP.Contains(indexPart[indexPart.Length - 1]))
                {
                    var arr = reverse(indexPart).Split(ARRAY_SEP, StringSplitOptions.RemoveEmptyEntries);
                    if (arr != null && arr.Length > 0)
                    {
                        array = arr.Select(x => long.Parse(x)).ToArray();
                        indexPart.Clear();
                    }
                }
                namePart.Insert(0, indexPart); result.Insert(0, new SubString { Name = reverse(namePart).Trim(FIELD_SEP), Array = array });
                indexPart.Clear(); namePart.Clear();
                return true;
            }
        }

        /// <summary>
        /// The builders hold text reversed during the backward scan, and this restores reading
        /// order.
        /// </summary>
        internal static string reverse(StringBuilder e)
        {
            var f = e.ToString().ToCharArray();
            Array.Reverse(f, 0, f.Length);
            return new string(f);
        }

        #endregion // HELPER

        #region HEX-PATCHER

        /// <summary>
        /// Creates the target folder if needed and then applies each record. NotMatched nodes are
        /// removed when deleteNotMatchedFromModel is set, and AdjustAddress records get their new
        /// address, as do AdjustAddressAndSize records when ignoreSizeChanges is set. The return
        /// value counts address changes only; deletions and Matched records are not counted.
        /// </summary>
        public uint updateAndWriteA2L(IEnumerable<UpdateData> updateRecords, string targetFile, A2LParser parser, bool ignoreSizeChanges = false, bool deleteNotMatchedFromModel = true)
        {
            var dir = Path.GetDirectoryName(targetFile);
            if (!string.IsNullOrEmpty(dir) && !Directory.Exists(dir))
                Directory.CreateDirectory(dir);

            uint changes = 0;
            foreach (var r in updateRecords)
            {
                if (deleteNotMatchedFromModel && r.Type == UpdateType.NotMatched)
                {
                    A2LNODE.deleteFromModel(r.AddressRef);
                }
                else if (r.Type == UpdateType.AdjustAddress ||
                        (r.Type == UpdateType.AdjustAddressAndSize && ignoreSizeChanges))
                {
                    // The cast to uint keeps the low 32 bits, and a CANape link map, if present,
                    // receives the same base address.
                    r.AddressRef.Address = (uint)r.Address;
                    var link = r.AddressRef.getNode<A2LCANAPE_EXT>(false)?.LinkMap;
                    if (link != null) link.BaseAddress = (uint)r.Address;
                    changes++;
                }
            }

            // The model is written even when no record changed it.
            parser.write(targetFile, WriterSortMode.None, false, false, true);
            return changes;
        }

        #endregion // HEX-PATCHER
    }

    /// <summary>
    /// One part of a dotted symbol name with the array indices that follow it.
    /// </summary>
    internal sealed class SubString
    {
        /// <summary>
        /// Name is the part's text with surrounding dots trimmed, and Array is null when no index
        /// list followed it.
        /// </summary>
        public string Name;
        public long[] Array;
    }
}
