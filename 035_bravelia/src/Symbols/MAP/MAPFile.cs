/*
 * Reads a text symbol map into a name-to-address table and checks the addresses of A2L measurement
 * and record-layout nodes against it. open splits each line on spaces and tabs, takes the first
 * token that is wholly a hex number as the address, and stores every other identifier token on
 * that line under that address. getValuesToSynchronize then walks each module's address nodes,
 * adds any array element offset, and looks each name up in Symbols. For each node it checks, it
 * yields an UpdateData saying whether the address matches, must move, or has no symbol.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using bravelia.ASAP2;
using bravelia.Helpers;
using bravelia.Logging;

namespace bravelia.Symbols.MAP
{
    /// <summary>
    /// Instances come only from the open methods, because the constructor is private.
    /// </summary>
    public sealed class MAPFile : SymbolFile
    {
        static readonly ILog _log = LogManager.GetLogger(typeof(MAPFile));

        /// <summary>
        /// One map entry: the identifier, its address, and the number formed by the name's trailing
        /// digits, which is int.MaxValue when there are none.
        /// </summary>
        public sealed class SymbolValue
        {
            readonly string mName;
            readonly ulong mAddress;
            readonly int mIndex;

            public string Name => mName;
            public ulong Address => mAddress;
            public int Index => mIndex;

            /// <summary>
            /// baseName is set only when the trailing number is zero: "tbl0" gives index 0 and base
            /// "tbl", "tbl12" gives index 12 and no base, and "tbl" keeps index int.MaxValue.
            /// </summary>
            internal SymbolValue(string name, ulong address, out string baseName)
            {
                mIndex = int.MaxValue;
                baseName= null; 
                mName = name;
                mAddress = address;
                int x, xLen;
                x = getValidIndex(out xLen);
                if (xLen > 0)
                {
                    mIndex = x;
                    if (x == 0)
                        baseName = Name.Substring(0, Name.Length - xLen);
                }
            }

            /// <summary>
            /// Collects the run of trailing decimal digits and returns its length through len; a
            /// run too long for int, such as eleven nines, still has len &gt; 0 but yields
            /// int.MaxValue.
            /// </summary>
            int getValidIndex(out int len)
            {
                var sb = new StringBuilder();
                for (int i = Name.Length - 1; i >= 0; i--)
                {
                    if (Name[i] < '0' || Name[i] > '9') break;
                    sb.Insert(0, Name[i]);
                }

                len = sb.Length; return len <= 0 ? 0 : int.TryParse(sb.ToString(), out int v) ? v : int.MaxValue;
            }
        }

        static readonly char[] SEP = new char[] { ' ', '\t' };
        /// <summary>
        /// Optional segment prefixes ending in ':' or a '0x' may come before the number, and group
        /// 1 holds only the number, so "0001:00401000" yields 00401000.
        /// </summary>
        static readonly Regex RgVal4 = new Regex(@"(?:[A-F0-9]{1,8}:|0x)*([A-F0-9]{1,16})", RegexOptions.IgnoreCase);
        static readonly Regex RgVal3 = new Regex(@"([_A-Z][_A-Z0-9]*)", RegexOptions.IgnoreCase);

        /// <summary>
        /// Keyed by name, so a later line with the same name replaces the earlier entry.
        /// </summary>
        public readonly IDictionary<string, SymbolValue> Symbols;

        MAPFile(string sourceFile) : base(sourceFile)
        {
            Symbols = new Dictionary<string, SymbolValue>();
        }

        #region OPEN

        public static MAPFile open(string filename)
        {
            return open(new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.None), filename);
        }

        public static MAPFile open(Stream stream, string sourceFile = null)
        {
            var ret = new MAPFile(sourceFile);
            int cnt = 0;
            using (var sr = new StreamReader(stream))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    var splitted = line.Split(SEP, StringSplitOptions.RemoveEmptyEntries);
                    if (splitted.Length < 2) continue;

                    ulong address = 0;
                    int address_pos = -1;

                    for (int i = 0; i < splitted.Length; ++i)
                    {
                        Match match = RgVal4.Match(splitted[i]);
                        // The match must be as long as the token, so it must cover all of it:
                        // "0x1000" qualifies but "10z" does not. Only the first such token on the
                        // line is used.
                        if (match.Success && splitted[i].Length <= match.Groups[0].Value.Length)
                        {
                            address = ulong.Parse(match.Groups[1].Value, NumberStyles.HexNumber);
                            address_pos = i;
                            break;
                        }
                    }
                    if (address_pos < 0) continue;


                    for (int j = 0; j < splitted.Length; ++j)
                    {
                        if (j == address_pos) continue;

                        string str = splitted[j];
                        Match match = RgVal3.Match(str);
                        // Only whole-token identifiers count, so "1000h" or "a.b" are ignored, and
                        // every qualifying token gets the same address.
                        if (match.Success && match.Groups[1].Value.Length == str.Length)
                        {
                            cnt++;
                            string name = match.Groups[1].Value;
                            ret.Symbols[name] = new SymbolValue(name, address, out string baseName);
                            // A zero-suffixed name such as "tbl0" also registers "tbl" at the same
                            // address unless "tbl" exists, and an explicit "tbl" on a later line
                            // still overwrites it.
                            if (!string.IsNullOrEmpty(baseName) && !ret.Symbols.ContainsKey(baseName))
                                ret.Symbols[baseName] = new SymbolValue(baseName, address, out baseName);
                        }
                    }
                }
            }
            return ret;
        }
        #endregion


        /// <summary>
        /// Nodes that are instanced, or whose record layout reference is unresolved, get no entry
        /// at all.
        /// </summary>
        public sealed override IList<UpdateData> getValuesToSynchronize(A2LParser parser, out ulong dataSegStart, out ulong dataSegLen)
        {
            dataSegStart = ulong.MaxValue;
            dataSegLen = 0;
            var ret = new List<UpdateData>();

            var modules = parser.Project.getNodeList<A2LMODULE>(false);
            foreach (var module in modules)
            {
                var adresses = module.enumChildNodes<A2LADDRESS>(); 

                // Extents are gathered from all of the module's address nodes before any lookup,
                // because element offsets need the full dimensions.
                var arrTest = getArrayDimensions(adresses);

                foreach (var a in adresses)
                {
                    int adrRefOfs;

                    if (a.IsInstanced)
                    {
                        continue;
                    }
                    if (a is A2LRECORD_LAYOUT_REF rlRef)
                    {
                        if (rlRef.RefRecordLayout == null) continue;
                    }

                    var d = findSymbol(arrTest, a, out adrRefOfs);
                    if (d == null)
                    {
                        ret.Add(new UpdateData(a, UpdateType.NotMatched));
                        continue;
                    }

                    // Only record-layout references move the data segment start; measurements do
                    // not.
                    if (a is A2LRECORD_LAYOUT_REF) 
                        dataSegStart = Math.Min(dataSegStart, d.Address);

                    // Node 0x1008 with offset 8 against a symbol at 0x1000 is Matched, while a
                    // symbol at 0x2000 gives AdjustAddress with new address 0x2008.
                    var type = (long)a.Address - adrRefOfs == (long)d.Address ? UpdateType.Matched : UpdateType.AdjustAddress;
                    var update = new UpdateData(a, type, d.Address + (ulong)adrRefOfs, 0);
                    ret.Add(update);
                }
            }

            // dataSegStart is aligned down to 4 bytes over its full width, or 0 when nothing matched.
            dataSegStart = dataSegStart == ulong.MaxValue ? 0 : dataSegStart & ~3UL;
            return ret;

            #region Local Functions

            // A measurement uses its data type, and a record layout uses its function value type
            // or else its first axis point type. Any other node kind counts as one byte.
            static int getElementSize(A2LADDRESS a)
            {
                var dt = DATA_TYPE.UBYTE;
                if (a is A2LMEASUREMENT m) dt = m.DataType;
                else if (a is A2LRECORD_LAYOUT_REF rlRef)
                    dt = rlRef.RefRecordLayout.FncValues?.DataType ?? rlRef.RefRecordLayout.AxisPts[0].DataType;
                return dt.getSizeInByte();
            }

            /// <summary>
            /// </summary>
            /// <param name="indexer"></param>
            /// <param name="symbolName"></param>
            /// <param name="factor"></param>
            /// <returns></returns>
            static int getArrayOffset(IDictionary<string, int[]> indexer, string symbolName, int factor)
            {
                // The offset is row-major: each index is multiplied by the product of the later
                // dimensions. With dimensions [3,4], indices [1,2] and factor 2 this is (1*4 + 2)
                // * 2 = 12 bytes, and a name without numeric parts gives 0.
                Tuple<string, int[]> elements = parseIndexedName(symbolName);
                if (elements == null) return 0;

                string name = elements.Item1;
                int[] index = elements.Item2;

                int ofs = 0;
                // The name needs an entry from getArrayDimensions, or the dictionary lookup throws
                // KeyNotFoundException.
                int[] indexer_n = indexer[name];
                for (int i = 0; i < index.Length; i++)
                {
                    int pre = 1;
                    for (int j = i + 1; j < indexer_n.Length; j++)
                    {
                        pre *= indexer_n[j];
                    }
                    ofs += index[i] * pre;
                }
                return ofs * factor;
            }

            // Every part after the first must be an integer, optionally wrapped in underscores:
            // "arr.1.2" gives ("arr", [1,2]) and "arr._3_" gives ("arr", [3]). "s.field" or a name
            // without a dot gives null.
            static Tuple<string, int[]> parseIndexedName(string symbol)
            {
                if (symbol == null) return null;
                var sa = symbol.Split(FIELD_SEP);
                if (sa.Length < 2) return null;

                var arr = new int[sa.Length - 1];
                for (int i = 1; i < sa.Length; i++)
                {
                    if (!int.TryParse(sa[i].Trim('_'), out int t)) return null;
                    arr[i - 1] = t;
                }
                return new Tuple<string, int[]>(sa[0], arr);
            }

            // Keeps the largest index plus one in each dimension, so "arr.1.2" and "arr.2.0" give
            // [3,3]. Names with a different dimension count from the first one seen are ignored,
            // and the stored array is updated in place.
            static IDictionary<string, int[]> getArrayDimensions(IEnumerable<A2LADDRESS> adrrefs)
            {
                var ret = new Dictionary<string, int[]>();
                foreach (var adr in adrrefs)
                {
                    var parsed = parseIndexedName(adr.SymbolLink);
                    if (parsed == null) continue;

                    var indices = parsed.Item2.Select(x => x + 1).ToArray();
                    var symbolName = parsed.Item1;

                    if (!ret.TryGetValue(symbolName, out var current))
                    {
                        ret[symbolName] = indices;
                        continue;
                    }

                    if (indices.Length != current.Length) continue;

                    for (int i = 0; i < current.Length; i++)
                    {
                        current[i] = Math.Max(current[i], indices[i]);
                    }
                }
                return ret;
            }
            #endregion

            #region Local Functions

            // This function is not static because it reads Symbols. offset starts as
            // getOffsetLinkName reports it and then gains the array element offset, and only the
            // first part of the split name is looked up.
            UpdaterSymbols findSymbol(IDictionary<string, int[]> arr, A2LADDRESS addrRef, out int offset)
            {
                #region GET SYMBOL NAME
                string symbolName = addrRef.getOffsetLinkName(out offset);

                offset += getArrayOffset(arr, symbolName, getElementSize(addrRef));

                var name = splitSymbolName(symbolName)[0].Name;
                if (Symbols.TryGetValue(name, out var sym))
                    return new UpdaterSymbols(sym);

                // A missing "foo" is retried as "_foo", but names already starting with '_' are
                // not retried.
                if (name[0] != '_')
                    if (Symbols.TryGetValue('_' + name, out sym))
                        return new UpdaterSymbols(sym);

                return null;
                #endregion
            }

            #endregion
        }
    }
}
