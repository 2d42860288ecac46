/*
 * Reads and writes an IF_DATA block of address-update data, along with nested node types for a
 * calibration method and for first/last symbol ranges. Each node's parseParameterList walks a flat
 * list of string tokens from a start index. It switches on keyword tokens and takes the tokens
 * after each keyword as a name/offset or address/length pair, skipping any token it does not
 * recognise. writeNode does the reverse: it builds keyword/value text with numbers in hex, passes
 * it to writeValue, wraps any failure in WriterException and calls the base writeNode in a finally
 * block. MEMORY_SEGMENT and MAP_SYMBOL share their parsing and writing through FirstLastNode and
 * differ only in the Type they set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /*
     * Address Update
     */
    public sealed class A2LCANAPE_ADDRESS_UPDATE : A2LNAMEDNODE
    {
        #region Embedded Types

        /// <summary>
        /// Pairs a symbol name with a numeric offset; the offset comes from parse2IntVal cast to
        /// UInt32 and is written back as 0x plus uppercase hex, with the name in double quotes.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public class SymbolType
        {
            [XmlAttribute]
            public string Name { get; set; }
            [XmlAttribute]
            public UInt32 Offset { get; set; }
        }

        /// <summary>
        /// Both values are parsed numerically and written back unquoted in hex, address first, then
        /// length.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class FlashSectionType
        {
            [XmlAttribute]
            public UInt32 Address { get; set; }
            [XmlAttribute]
            public UInt32 Length { get; set; }
        }

        /// <summary>
        /// The pointer table and flash section stay null unless their keywords follow the main
        /// symbol in the token list.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class ExSymbolType : SymbolType
        {
            public SymbolType OriginalPtrTable { get; set; }
            public FlashSectionType FlashSection { get; set; }
        }

        /// <summary>
        /// Source and destination are kept as raw token strings, not parsed as numbers, and are
        /// written back in double quotes.
        /// </summary>
        public sealed class AdrMapType
        {
            [XmlAttribute]
            public string Src;
            [XmlAttribute]
            public string Dst;
        }
        #endregion


        #region Properties

        /// <summary>
        /// Null until the first matching keyword is parsed; each further occurrence appends, so
        /// repeated keywords build up in token order.
        /// </summary>
        [Category("Data")]
        public List<SymbolType> EPK_ADDRESS { get; set; }

        /// <summary>
        /// A later occurrence of this keyword replaces an earlier one instead of adding to it.
        /// </summary>
        [Category("Data")]
        public SymbolType ECU_CALIBRATION_OFFSET { get; set; }

        #endregion


        #region Constructors

        public A2LCANAPE_ADDRESS_UPDATE()
        {
            Type = A2LType.IF_DATA;
        }

        /// <summary>
        /// A2LIF_DATA.setContent builds the node through this constructor, giving it its own parent
        /// and line range, before swapping it into the parent's children.
        /// </summary>
        internal A2LCANAPE_ADDRESS_UPDATE(A2LNODE parent, int startLine, int endLine) : base(startLine)
        {
            Parent = parent;
            Type = A2LType.IF_DATA;
            EndLine = endLine;
        }

        #endregion


        #region Methods

        /// <summary>
        /// Name is taken from the token just before startIndex, so startIndex must be at least 1;
        /// from A2LIF_DATA that token is the address-update keyword itself. Each keyword takes the
        /// next two tokens; a keyword too close to the end makes the list indexer throw. Unmatched
        /// tokens are skipped one at a time, and the method always returns true.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            Name = parameterList[startIndex - 1];
            int i = startIndex;
            while (i < parameterList.Count)
            {
                // The post-increment takes the keyword before the argument tokens are read, so the
                // initialisers below pick up the two tokens that follow it.
                switch (parameterList[i++])
                {
                    case A2LC_EPK_ADDRESS:
                        {
                            if (EPK_ADDRESS == null)
                            {
                                EPK_ADDRESS = new List<A2LCANAPE_ADDRESS_UPDATE.SymbolType>();
                            }
                            EPK_ADDRESS.Add(new SymbolType()
                            {
                                Name = parameterList[i++],
                                Offset = (UInt32)parameterList[i++].parse2IntVal()
                            });
                            break;
                        }
                    case "ECU_CALIBRATION_OFFSET":
                        ECU_CALIBRATION_OFFSET = new SymbolType()
                        {
                            Name = parameterList[i++],
                            Offset = (UInt32)parameterList[i++].parse2IntVal()
                        };
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// With neither property set, an empty string still reaches writeValue. Because the base
        /// call sits in finally, it runs after success and also while a WriterException is
        /// propagating.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                if (EPK_ADDRESS != null)
                {
                    foreach(SymbolType sym in EPK_ADDRESS)
                    {
                        // Example: Name "epk" and Offset 4096 append a space, the keyword, "epk"
                        // in quotes and 0x1000, all on one line with any other entries.
                        sb.Append($" {A2LC_EPK_ADDRESS} \"{sym.Name}\" 0x{sym.Offset:X}");
                    }
                }
                if(ECU_CALIBRATION_OFFSET != null)
                {
                    sb.Append($" ECU_CALIBRATION_OFFSET \"{ECU_CALIBRATION_OFFSET.Name}\" 0x{ECU_CALIBRATION_OFFSET.Offset:X}");
                }
                writeValue(wr, string.Empty, null, sb.ToString());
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

        #endregion


        #region CALIBRATION_METHOD

        /// <summary>
        /// A nested node that holds up to two optional symbol entries, each of which may carry
        /// extra sub-options.
        /// </summary>
        public sealed class CALIBRATION_METHOD : A2LNODE
        {
            #region Properties

            [Category("Data")]
            public ExSymbolType AutoSarSinglePointered { get; set; }

            [Category("Data")]
            public ExSymbolType InCircuit2 { get; set; }

            #endregion


            #region Constructors

            public CALIBRATION_METHOD()
            {
                Type = A2LType.CALIBRATION_METHOD;
            }

            /// <summary>
            /// This constructor leaves Type unset; only the parameterless one assigns it.
            /// </summary>
            internal CALIBRATION_METHOD(int startLine) : base(startLine)
            {
            }

            #endregion


            #region Methods

            /// <summary>
            /// Unlike the outer node, this sets no Name and reads nothing before startIndex.
            /// </summary>
            internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
            {
                int i = startIndex;
                while (i < parameterList.Count)
                {
                    string s;
                    switch (s = parameterList[i++])
                    {
                        case A2LC_AUTOSAR_SINGLE_POINTERED:
                            AutoSarSinglePointered = new ExSymbolType()
                            {
                                Name = parameterList[i++],
                                Offset = (UInt32)parameterList[i++].parse2IntVal()
                            };
                            // Needs at least three tokens left, for the keyword, name and offset.
                            // Example: Count 10 and i 7 gives 7 < 8, so tokens 7 to 9 are read;
                            // with i 8 the test fails and the outer loop treats token 8 as
                            // unrecognised.
                            if (i < parameterList.Count - 2 && parameterList[i] == A2LC_ORIGINAL_POINTER_TABLE)
                            {
                                i++;
                                AutoSarSinglePointered.OriginalPtrTable = new SymbolType() { Name = parameterList[i++], Offset = (UInt32)parameterList[i++].parse2IntVal() };
                            }
                            break;
                        case A2LC_InCircuit2:
                            InCircuit2 = new ExSymbolType()
                            {
                                Name = parameterList[i++],
                                Offset = (UInt32)parameterList[i++].parse2IntVal()
                            };
                            // Tokens keep being taken here until fewer than three remain, and
                            // unrecognised ones are skipped, so the outer switch only sees
                            // whatever tokens are left after this loop.
                            while (i < parameterList.Count - 2)
                            {
                                switch (s = parameterList[i++])
                                {
                                    case A2LC_ORIGINAL_POINTER_TABLE:
                                        InCircuit2.OriginalPtrTable = new SymbolType()
                                        {
                                            Name = parameterList[i++],
                                            Offset = (UInt32)parameterList[i++].parse2IntVal()
                                        };
                                        break;
                                    case A2LC_FLASH_SECTION:
                                        InCircuit2.FlashSection = new FlashSectionType()
                                        {
                                            Address = (UInt32)parameterList[i++].parse2IntVal(),
                                            Length = (UInt32)parameterList[i++].parse2IntVal(),
                                        };
                                        break;
                                }
                            }
                            break;
                    }
                }
                return true;
            }

            /// <summary>
            /// Both parts are written into one string for a single writeValue call, with a line
            /// break between them when both are present.
            /// </summary>
            internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
            {
                try
                {
                    StringBuilder sb = new StringBuilder();
                    var asp = AutoSarSinglePointered;
                    if (asp != null)
                    {
                        sb.Append($" {A2LC_AUTOSAR_SINGLE_POINTERED} \"{asp.Name}\" 0x{asp.Offset:X}");
                        var opt = asp.OriginalPtrTable;
                        if (opt != null)
                        {
                            sb.Append($" {A2LC_ORIGINAL_POINTER_TABLE} \"{opt.Name}\" 0x{opt.Offset:X}");
                        }
                    }
                    var ic2 = InCircuit2;
                    if (ic2 != null)
                    {
                        if (sb.Length > 0)
                        {
                            sb.AppendLine();
                        }
                        sb.Append($" {A2LC_InCircuit2} \"{ic2.Name}\" 0x{ic2.Offset:X}");
                        var opt = ic2.OriginalPtrTable;
                        if (opt != null)
                        {
                            sb.Append($" {A2LC_ORIGINAL_POINTER_TABLE} \"{opt.Name}\" 0x{opt.Offset:X}");
                        }
                        var fs = ic2.FlashSection;
                        if (fs != null)
                        {
                            sb.Append($" {A2LC_FLASH_SECTION} 0x{fs.Address:X} 0x{fs.Length:X}");
                        }
                    }
                    writeValue(wr, string.Empty, null, sb.ToString());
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

            #endregion
        }

        #endregion


        /// <summary>
        /// Shared base for nodes holding a first symbol, a last symbol and optional address
        /// mappings; the subclasses only choose the Type.
        /// </summary>
        public class FirstLastNode : A2LNODE
        {
            #region Properties

            [Category("Data")]
            public SymbolType First { get; set; }

            [Category("Data")]
            public SymbolType Last { get; set; }

            /// <summary>
            /// After parsing, this is null, never an empty array, when no mapping keyword was
            /// found.
            /// </summary>
            [Category("Data")]
            public AdrMapType[] AddressMappingXcp { get; set; }

            #endregion


            #region Constructors

            protected internal FirstLastNode()
            {
            }

            /// <summary>
            /// private protected limits this to derived types in the same assembly; Type is left
            /// for the caller to set.
            /// </summary>
            private protected FirstLastNode(int startLine) : base(startLine)
            {
            }

            #endregion


            #region Methods

            /// <summary>
            /// Mappings are collected in a local list and stored only at the end, so their order
            /// follows the token order.
            /// </summary>
            internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
            {
                int i = startIndex;
                List<AdrMapType> mappings = new List<AdrMapType>();
                while (i < parameterList.Count)
                {
                    switch (parameterList[i++])
                    {
                        case A2LC_FIRST:
                            First = new SymbolType()
                            {
                                Name = parameterList[i++],
                                Offset = (UInt32)parameterList[i++].parse2IntVal()
                            };
                            break;
                        case A2LC_LAST:
                            Last = new SymbolType()
                            {
                                Name = parameterList[i++],
                                Offset = (UInt32)parameterList[i++].parse2IntVal()
                            };
                            break;
                        case A2LC_ADDRESS_MAPPING_XCP:
                            mappings.Add(new AdrMapType() { Src = parameterList[i++], Dst = parameterList[i++] });
                            break;
                    }
                }
                // With no mappings, the property keeps its previous value, which is null on a
                // freshly built node.
                if (mappings.Count > 0)
                {
                    AddressMappingXcp = mappings.ToArray();
                }
                return true;
            }

            /// <summary>
            /// First and Last share one space-separated line. The mappings start on a new line only
            /// when text comes before them.
            /// </summary>
            internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
            {
                try
                {
                    StringBuilder sb = new StringBuilder();
                    if (First != null)
                    {
                        sb.Append($" {A2LC_FIRST} \"{First.Name}\" 0x{First.Offset:X}");
                    }
                    if (Last != null)
                    {
                        sb.Append($" {A2LC_LAST} \"{Last.Name}\" 0x{Last.Offset:X}");
                    }
                    if (AddressMappingXcp != null)
                    {
                        if(sb.Length > 0)
                        {
                            sb.AppendLine();
                        }
                        foreach (AdrMapType am in AddressMappingXcp)
                        {
                            // Each mapping ends with a line break and has no leading space.
                            // Example: Src "a" and Dst "b" give the mapping keyword followed by
                            // "a" and "b" in quotes.
                            sb.AppendLine($"ADDRESS_MAPPING_XCP \"{ am.Src}\" \"{am.Dst}\"");
                        }
                    }
                    writeValue(wr, string.Empty, null, sb.ToString());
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
            #endregion
        }


        #region SEGMENT

        /// <summary>
        /// Only the Type assigned by the parameterless constructor tells this apart from
        /// MAP_SYMBOL.
        /// </summary>
        public sealed class MEMORY_SEGMENT : FirstLastNode
        {
            #region Constructors

            public MEMORY_SEGMENT()
            {
                Type = A2LType.MEMORY_SEGMENT;
            }

            internal MEMORY_SEGMENT(int startLine) : base(startLine)
            {
            }

            #endregion
        }

        #endregion


        #region MAP_SYMBOL

        /// <summary>
        /// Parsing and writing both come from FirstLastNode; this type only sets Type to
        /// MAP_SYMBOL.
        /// </summary>
        public sealed class MAP_SYMBOL : FirstLastNode
        {
            #region Constructors

            public MAP_SYMBOL()
            {
                Type = A2LType.MAP_SYMBOL;
            }

            internal MAP_SYMBOL(int startLine) : base(startLine)
            {
            }

            #endregion
        }

        #endregion
    }
}
