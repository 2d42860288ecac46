/*
 * Models one ASAP2 RECORD_LAYOUT block: it parses the block's keyword list into layout
 * descriptors, keeps them, writes them back as A2L text, and compares whole layouts so that equal
 * ones can be merged. parseParameterList fills per-axis arrays (slot 0..4 for X, Y, Z, 4, 5) plus
 * single descriptors and flags. LayoutEntries gathers every present descriptor into one list
 * sorted by position, and writeNode prints that list after the alignments and FIX_NO_AXIS_PTS
 * values. Alignments fall back from the layout's own values to the module's common values and then
 * to library defaults. The nested ItemLayoutDesc classes hold each entry and produce its text
 * line.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;
using A2LExtensions = bravelia.ASAP2.Helpers.Extensions;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Each descriptor array has five slots, one per axis, and a null slot means the keyword was
    /// not given; the same index mapping is used by parsing, writing and comparison.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class A2LRECORD_LAYOUT : A2LNAMEDNODE
    {
        public A2LRECORD_LAYOUT()
        {
            // Sets the node kind tag so the node is identified as a RECORD_LAYOUT.
            Type = A2LType.RECORD_LAYOUT;
        }

        /// <summary>
        /// Deep-copies every descriptor through its copy constructor so the copy can be edited
        /// without touching the source. The two lazy caches are not copied, so they are rebuilt on
        /// first read. Alignments_ is assigned, not cloned, so both nodes share the same explicit
        /// alignment array.
        /// </summary>
        public A2LRECORD_LAYOUT(A2LRECORD_LAYOUT node, A2LNODE parent) : base(node, parent)
        {
            Alignments_ = node.Alignments_;
            if (node.FncValues != null) FncValues = new FncValuesLayoutDesc(node.FncValues);
            dup(AxisPts, node.AxisPts);
            dup(NoAxisPts, node.NoAxisPts);
            // Cloned so that writing FIX_NO_AXIS_PTS into the copy does not change the source
            // layout.
            FixNoAxisPts = (int[])node.FixNoAxisPts.Clone();
            dup(SrcAddress, node.SrcAddress);
            if (node.AxisRescaleX != null) AxisRescaleX = new AxisRescaleLayoutDesc(node.AxisRescaleX);
            if (node.NoRescaleX != null) NoRescaleX = new NoAxisPtsLayoutDesc(node.NoRescaleX);
            dup(Offset, node.Offset);
            dup(DistOp, node.DistOp);
            dup(RipAddr, node.RipAddr);
            dup(ShiftOp, node.ShiftOp);
            foreach (var r in node.Reserved)
                Reserved.Add(new NoAxisPtsLayoutDesc(r));
            if (node.Identification != null) Identification = new NoAxisPtsLayoutDesc(node.Identification);
            if (node.RipAddrW != null) RipAddrW = new NoAxisPtsLayoutDesc(node.RipAddrW);
            StaticRecordLayout = node.StaticRecordLayout;
            StaticAddressOffsets = node.StaticAddressOffsets;
        }

        /// <summary>
        /// Copies each slot by calling the one-argument copy constructor of the slot's runtime
        /// type, so a derived descriptor keeps its own type and fields. NonPublic is needed because
        /// the copy constructors are internal. Null slots stay null, and target must be at least as
        /// long as source; here both are the five-slot arrays.
        /// </summary>
        private static void dup<T>(T[] target, T[] source) where T : ItemLayoutDesc, new()
        {
            for (int i = 0; i < source.Length; i++)
                target[i] = source[i] != null ? (T)Activator.CreateInstance(source[i].GetType(), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { source[i] }, null) : default(T);
        }

        /// <summary>
        /// Writes the alignments first, then the FIX_NO_AXIS_PTS values, then the layout entries in
        /// position order, then IDENTIFICATION and the static flags. Any failure is wrapped in a
        /// WriterException, and the finally block still runs the base writer.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string prefix = getContextIndent(this, true);
                wr.WriteLine();

                if (Alignments_ != null)
                    writeAlignments(wr, major, minor, prefix, Alignments_);

                // A value of -1 marks an axis without FIX_NO_AXIS_PTS. The index is turned back
                // into its axis suffix, so i=2 with v=3 writes FIX_NO_AXIS_PTS_Z 3.
                for (int i = 0; i < FixNoAxisPts.Length; i++)
                {
                    int v = FixNoAxisPts[i];
                    if (v != -1)
                        write(wr, prefix, false, string.Format("FIX_NO_AXIS_PTS_{0}", i == 3 ? '4' : i == 2 ? 'Z' : i == 1 ? 'Y' : i == 0 ? 'X' : '5'), v.ToString());
                }

                // Each entry's ToString supplies the keyword and its values. Identification is
                // skipped here because it is written below with its own fixed keyword.
                foreach (ItemLayoutDesc nld in LayoutEntries)
                    if (nld != Identification)
                        write(wr, prefix, false, null, nld.ToString());

                if (Identification != null)
                    write(wr, prefix, false, "IDENTIFICATION", string.Format("{0} {1}", Identification.Position, Identification.DataType));

                if (StaticRecordLayout) writeValue(wr, prefix, null, A2LC_STATIC_RECORD_LAYOUT);
                if (StaticAddressOffsets) writeValue(wr, prefix, null, A2LC_STATIC_ADDRESS_OFFSETS);
            }
            catch (Exception exc) { throw new WriterException(this, string.Empty, exc); }
            finally { base.writeNode(wr, major, minor, filteredNodes); }
        }

        /// <summary>
        /// Compares layout content only; the node name and StaticAddressOffsets are not part of it.
        /// Reserved and Alignments_ are compared only when both sides have them, so a layout with
        /// explicit alignments is not rejected against one that inherits them. Each nullable
        /// descriptor must be null on both sides or equal by its typed equals overload.
        /// </summary>
        private bool equals(A2LRECORD_LAYOUT other, StringComparison comparison)
        {
            if (StaticRecordLayout != other.StaticRecordLayout) return false;
            if ((FncValues == null && other.FncValues != null) || (FncValues != null && !FncValues.equals(other.FncValues))) return false;
            if ((AxisRescaleX == null && other.AxisRescaleX != null) || (AxisRescaleX != null && !AxisRescaleX.equals(other.AxisRescaleX))) return false;
            if ((NoRescaleX == null && other.NoRescaleX != null) || (NoRescaleX != null && !NoRescaleX.equals(other.NoRescaleX))) return false;
            if (Reserved != null && other.Reserved != null && !Reserved.SequenceEqual(other.Reserved)) return false;
            if ((Identification == null && other.Identification != null) || (Identification != null && !Identification.equals(other.Identification))) return false;
            if ((RipAddrW == null && other.RipAddrW != null) || (RipAddrW != null && !RipAddrW.equals(other.RipAddrW))) return false;
            if (Alignments_ != null && other.Alignments_ != null && !Alignments_.SequenceEqual(other.Alignments_)) return false;
            // Walks all five axis slots. FixNoAxisPts is compared by value, so -1 (absent) matches
            // only -1.
            for (int i = 0; i < 5; i++)
            {
                if (FixNoAxisPts[i].CompareTo(other.FixNoAxisPts[i]) != 0) return false;
                if ((AxisPts[i] == null && other.AxisPts[i] != null) || (AxisPts[i] != null && !AxisPts[i].equals(other.AxisPts[i]))) return false;
                if ((NoAxisPts[i] == null && other.NoAxisPts[i] != null) || (NoAxisPts[i] != null && !NoAxisPts[i].equals(other.NoAxisPts[i]))) return false;
                if ((SrcAddress[i] == null && other.SrcAddress[i] != null) || (SrcAddress[i] != null && !SrcAddress[i].equals(other.SrcAddress[i]))) return false;
                if ((Offset[i] == null && other.Offset[i] != null) || (Offset[i] != null && !Offset[i].equals(other.Offset[i]))) return false;
                if ((DistOp[i] == null && other.DistOp[i] != null) || (DistOp[i] != null && !DistOp[i].equals(other.DistOp[i]))) return false;
                if ((RipAddr[i] == null && other.RipAddr[i] != null) || (RipAddr[i] != null && !RipAddr[i].equals(other.RipAddr[i]))) return false;
                if ((ShiftOp[i] == null && other.ShiftOp[i] != null) || (ShiftOp[i] != null && !ShiftOp[i].equals(other.ShiftOp[i]))) return false;
            }
            return true;
        }

        /// <summary>
        /// Scans the dictionary in enumeration order and stops at this instance, so only layouts
        /// that come before it are candidates. The first equal one sets equalName to its key and
        /// returns true, which lets later duplicates be mapped onto the first. Reaching itself
        /// returns false, because equalName is set only on the path that returns true. If this node
        /// is not in the dictionary, every entry is tried.
        /// </summary>
        internal bool tryOptimize(IDictionary<string, A2LRECORD_LAYOUT> list, StringComparison c, out string equalName)
        {
            equalName = null;
            foreach (KeyValuePair<string, A2LRECORD_LAYOUT> r in list)
            {
                if (r.Value == this) return equalName != null;
                if (equals(r.Value, c)) { equalName = r.Key; return true; }
            }
            return false;
        }

        /// <summary>
        /// Used by the parser; startLine records where the block begins.
        /// </summary>
        internal A2LRECORD_LAYOUT(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Cache of the resolved alignments; it is filled on the first read of Alignments and
        /// cleared by its setter.
        /// </summary>
        private int[] m_Alignments;
        /// <summary>
        /// Cache of the sorted entry list; it is built on the first read of LayoutEntries, and
        /// nothing in this class resets it, so descriptors changed afterwards are not reflected.
        /// </summary>
        private List<ItemLayoutDesc> _layoutEntries;

        /// <summary>
        /// Besides the indexes listed in the description, index 6 holds the FLOAT16 alignment,
        /// which is written during parsing and read by getAlignment.
        /// </summary>
        [XmlIgnore, Category("Data"), ReadOnly(true), Description("The alignments mapped into indizes: BYTE=0, WORD=1, LONG=2, FLOAT32_IEEE=3, FLOAT64_IEEE=4, INT64=5.")]
        public int[] Alignments
        {
            // Resolves alignments on the first read: explicit Alignments_, else the module's
            // MOD_COMMON values through RefModCommon, else the shared A2LNODE defaults. The array
            // is returned as is, not copied.
            get
            {
                if (m_Alignments == null)
                {
                    if (Alignments_ != null) m_Alignments = Alignments_;
                    else m_Alignments = getParent<A2LMODULE>().RefModCommon?.Alignments ?? A2LNODE.Alignments;
                }
                return m_Alignments;
            }
            set
            {
                // Clearing the cache makes the next read resolve again from the new explicit
                // value.
                m_Alignments = null;
                Alignments_ = value;
            }
        }

        /// <summary>
        /// Holds only explicitly stated alignments and is null when they are inherited; writeNode
        /// prints only this array.
        /// </summary>
        [Browsable(false), DefaultValue(null)]
        public int[] Alignments_ { get; set; }
        [Category("Data"), ReadOnly(true), DefaultValue(null)]
        public FncValuesLayoutDesc FncValues { get; set; }

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public AxisPtsLayoutDesc[] AxisPts { get; set; } = new AxisPtsLayoutDesc[5];

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] NoAxisPts { get; set; } = new NoAxisPtsLayoutDesc[5];

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public int[] FixNoAxisPts { get; set; } = (int[])DefaultIntArray.Clone();

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] SrcAddress { get; set; } = new NoAxisPtsLayoutDesc[5];

        [Category("Data"), ReadOnly(true), DefaultValue(null), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public AxisRescaleLayoutDesc AxisRescaleX { get; set; }

        [Category("Data"), ReadOnly(true), DefaultValue(null), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc NoRescaleX { get; set; }

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] Offset { get; set; } = new NoAxisPtsLayoutDesc[5];

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] DistOp { get; set; } = new NoAxisPtsLayoutDesc[5];

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] RipAddr { get; set; } = new NoAxisPtsLayoutDesc[5];

        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] ShiftOp { get; set; } = new NoAxisPtsLayoutDesc[5];

        /// <summary>
        /// Entries are kept in parse order, and several RESERVED entries may exist.
        /// </summary>
        [Category("Data"), ReadOnly(true)]
        public List<NoAxisPtsLayoutDesc> Reserved { get; set; } = new List<NoAxisPtsLayoutDesc>();

        [Category("Data"), ReadOnly(true), DefaultValue(null)]
        public NoAxisPtsLayoutDesc Identification { get; set; }

        [Category("Data"), ReadOnly(true), DefaultValue(null)]
        public NoAxisPtsLayoutDesc RipAddrW { get; set; }

        /// <summary>
        /// Both flags are set only by their STATIC_ keywords and are written as bare keywords.
        /// </summary>
        [Category("Data"), DefaultValue(false)]
        public bool StaticRecordLayout { get; set; }

        [Category("Data"), DefaultValue(false)]
        public bool StaticAddressOffsets { get; set; }

        /// <summary>
        /// Collects every non-null descriptor, including Identification and FncValues, and sorts it
        /// by Position. List.Sort is not stable, so the order of entries with equal positions is
        /// not fixed.
        /// </summary>
        [XmlIgnore, Browsable(false)]
        public IList<ItemLayoutDesc> LayoutEntries
        {
            get
            {
                if (_layoutEntries == null)
                {
                    _layoutEntries = new List<ItemLayoutDesc>();
                    foreach (NoAxisPtsLayoutDesc item in NoAxisPts)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (AxisPtsLayoutDesc item in AxisPts)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (NoAxisPtsLayoutDesc item in SrcAddress)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (NoAxisPtsLayoutDesc item in Offset)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (NoAxisPtsLayoutDesc item in DistOp)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (NoAxisPtsLayoutDesc item in RipAddr)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (NoAxisPtsLayoutDesc item in ShiftOp)
                        if (item != null)
                            _layoutEntries.Add(item);
                    foreach (NoAxisPtsLayoutDesc item in Reserved)
                        _layoutEntries.Add(item);
                    if (AxisRescaleX != null)
                        _layoutEntries.Add(AxisRescaleX);
                    if (NoRescaleX != null)
                        _layoutEntries.Add(NoRescaleX);
                    if (Identification != null)
                        _layoutEntries.Add(Identification);
                    if (RipAddrW != null)
                        _layoutEntries.Add(RipAddrW);
                    if (FncValues != null)
                        _layoutEntries.Add(FncValues);
                    _layoutEntries.Sort((x, y) => x.Position.CompareTo(y.Position));
                }
                return _layoutEntries;
            }
        }

        /// <summary>
        /// Parses one position and warns, but still records it, when it is not greater than the
        /// previously parsed position. Positions 1, 2, 2 warn on the third value with the pair (2,
        /// 2). Positions are checked in the order the keywords appear, across all keyword kinds.
        /// </summary>
        private int parseValue(A2LParser parser, List<int> indizes, string str)
        {
            int pos = (int)str.parse2IntVal();
            if (indizes.Count > 0 && indizes[indizes.Count - 1] >= pos)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Properties.Resources.strInvalidLayoutPos, pos, indizes[indizes.Count - 1])));
            indizes.Add(pos);
            return pos;
        }

        /// <summary>
        /// Takes the first token as the name, then dispatches each keyword on its first six
        /// characters. Each case consumes exactly the number of argument tokens that keyword takes.
        /// A token shorter than six characters makes Substring throw. A token whose prefix matches
        /// no case is passed over without consuming anything.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            Name = parameterList[index++];
            int position;
            var indizes = new List<int>();
            while (index < parameterList.Count)
            {
                string curToken = parameterList[index++];
                switch (curToken.Substring(0, 6))
                {
                    case "ALIGNM":
                        // When no explicit alignments exist yet, the inherited array is cloned
                        // into Alignments_, so one ALIGNMENT_ keyword overrides just its slot and
                        // the module or default array is never changed. For example, inherited
                        // values plus ALIGNMENT_WORD 2 give a copy with index 1 set to 2.
                        if (Alignments_ == null) Alignments = (int[])Alignments.Clone();
                        switch (curToken)
                        {
                            case A2LC_AlByte: Alignments_[0] = (int)parameterList[index++].parse2IntVal(); break;
                            case A2LC_AlWord: Alignments_[1] = (int)parameterList[index++].parse2IntVal(); break;
                            case A2LC_AlLong: Alignments_[2] = (int)parameterList[index++].parse2IntVal(); break;
                            case A2LC_AlFloat32: Alignments_[3] = (int)parameterList[index++].parse2IntVal(); break;
                            case A2LC_AlFloat64: Alignments_[4] = (int)parameterList[index++].parse2IntVal(); break;
                            case A2LC_AlInt64: Alignments_[5] = (int)parameterList[index++].parse2IntVal(); break;
                            case A2LC_AlFloat16: Alignments_[6] = (int)parameterList[index++].parse2IntVal(); break;
                        }
                        break;
                    // FNC_VALUES takes four arguments: position, data type, index mode and address
                    // type.
                    case "FNC_VA":
                        position = parseValue(parser, indizes, parameterList[index++]);
                        DATA_TYPE dataType = A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false);
                        INDEX_MODE indexMode = A2LExtensions.parseEnum<INDEX_MODE>(parameterList[index++], parser, this, false);
                        // Under strict parsing an index mode that parses to NotSet is replaced
                        // with COLUMN_DIR.
                        if (indexMode == INDEX_MODE.NotSet && parser.StrictParsing) indexMode = INDEX_MODE.COLUMN_DIR;
                        ADDR_TYPE adressType = A2LExtensions.parseEnum<ADDR_TYPE>(parameterList[index++], parser, this, false);
                        FncValues = new FncValuesLayoutDesc(position, dataType, indexMode, adressType);
                        break;
                    // The axis comes from the keyword's last character, so FIX_NO_AXIS_PTS_Y
                    // stores its value in slot 1.
                    case "FIX_NO":
                        FixNoAxisPts[axisToInt(curToken)] = (int)parameterList[index++].parse2IntVal();
                        break;
                    case "SRC_AD":
                        position = parseValue(parser, indizes, parameterList[index++]);
                        // The source address descriptor is built without an axis index, so its
                        // AxisIdx stays -1.
                        SrcAddress[axisToInt(curToken)] = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false));
                        break;
                    // AXIS_PTS_x takes four arguments: position, data type, index order and
                    // address type. Its axis index is kept in the descriptor.
                    case "AXIS_P":
                        int i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        AxisPts[i] = new AxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), A2LExtensions.parseEnum<INDEX_ORDER>(parameterList[index++], parser, this, false), A2LExtensions.parseEnum<ADDR_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "NO_AXI":
                        i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        NoAxisPts[i] = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "AXIS_R":
                        i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        // AXIS_RESCALE takes five arguments in this order: position, data type,
                        // max rescale pairs, index order and address type. It is stored in the
                        // single AxisRescaleX field whatever the axis suffix, though the suffix is
                        // kept as AxisIdx.
                        AxisRescaleX = new AxisRescaleLayoutDesc(position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), (int)parameterList[index++].parse2IntVal(), A2LExtensions.parseEnum<INDEX_ORDER>(parameterList[index++], parser, this, false), A2LExtensions.parseEnum<ADDR_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "NO_RES":
                        i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        NoRescaleX = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "OFFSET":
                        i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        Offset[i] = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "DIST_O":
                        i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        DistOp[i] = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "RIP_AD":
                        position = parseValue(parser, indizes, parameterList[index++]);
                        // A trailing W selects the single RIP_ADDR_W entry. Any other suffix is
                        // read as an axis and fills RipAddr.
                        if (curToken[curToken.Length - 1] == 'W')
                            RipAddrW = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false));
                        else
                        {
                            i = axisToInt(curToken);
                            RipAddr[i] = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), i);
                        }
                        break;
                    case "SHIFT_":
                        i = axisToInt(curToken);
                        position = parseValue(parser, indizes, parameterList[index++]);
                        ShiftOp[i] = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false), i);
                        break;
                    case "RESERV":
                        position = parseValue(parser, indizes, parameterList[index++]);
                        // RESERVED takes a data size (BYTE, WORD or LONG) instead of a data type;
                        // the descriptor turns it into an unsigned data type.
                        Reserved.Add(new NoAxisPtsLayoutDesc(position, A2LExtensions.parseEnum<DATA_SIZE>(parameterList[index++], parser, this, false)));
                        break;
                    case "IDENTI":
                        position = parseValue(parser, indizes, parameterList[index++]);
                        Identification = new NoAxisPtsLayoutDesc(curToken, position, A2LExtensions.parseEnum<DATA_TYPE>(parameterList[index++], parser, this, false));
                        break;
                    // Only the two known STATIC_ keywords set flags; other tokens starting with
                    // STATIC take no arguments and are ignored.
                    case "STATIC":
                        switch (curToken)
                        {
                            case A2LC_STATIC_RECORD_LAYOUT: StaticRecordLayout = true; break;
                            case A2LC_STATIC_ADDRESS_OFFSETS: StaticAddressOffsets = true; break;
                        }
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Maps the keyword's last character to a slot: "NO_AXIS_PTS_Z" gives 2 and "OFFSET_5"
        /// gives 4. Any other suffix throws ArgumentException, which ends the parse.
        /// </summary>
        private static int axisToInt(string token)
        {
            switch (token[token.Length - 1])
            {
                case 'X': return 0;
                case 'Y': return 1;
                case 'Z': return 2;
                case '4': return 3;
                case '5': return 4;
                default: throw new ArgumentException("wrong axis parameter: " + token);
            }
        }

        /// <summary>
        /// Picks the alignment slot for a data type from the resolved Alignments; signed and
        /// unsigned variants share a slot, so SWORD and UWORD both read index 1. Types without a
        /// case throw NotSupportedException.
        /// </summary>
        public int getAlignment(DATA_TYPE dataType)
        {
            var aligns = Alignments;
            switch (dataType)
            {
                case DATA_TYPE.UBYTE:
                case DATA_TYPE.SBYTE: return aligns[0]; //A2LC_AlByte;
                case DATA_TYPE.UWORD:
                case DATA_TYPE.SWORD: return aligns[1]; // A2LC_AlWord;
                case DATA_TYPE.ULONG:
                case DATA_TYPE.SLONG: return aligns[2]; // A2LC_AlLong;
                case DATA_TYPE.FLOAT16_IEEE: return aligns[6]; // A2LC_AlFloat16;
                case DATA_TYPE.FLOAT32_IEEE: return aligns[3]; // A2LC_AlFloat32;
                case DATA_TYPE.FLOAT64_IEEE: return aligns[4]; // A2LC_AlFloat64;
                case DATA_TYPE.A_INT64:
                case DATA_TYPE.A_UINT64: return aligns[5]; // A2LC_AlInt64;
                default: throw new NotSupportedException(dataType.ToString());
            }
        }

        /// <summary>
        /// Lazily yields the project's characteristics whose RefRecordLayout is this exact
        /// instance; the filter runs when the result is enumerated.
        /// </summary>
        public override IEnumerable<A2LNODE> getRefNodes()
        {
            return getParent<A2LPROJECT>().CharDict.Values.Where(t => t.RefRecordLayout == this);
        }

        /// <summary>
        /// Eagerly collects the project functions whose ReferencedNodes contain this layout.
        /// </summary>
        public sealed override IEnumerable<A2LREFBASE> getRefFunctions()
        {
            var p = getParent<A2LPROJECT>();
            var fnc_list = new List<A2LREFBASE>();
            foreach (var item in p.FuncDict.Values)
                if (item.ReferencedNodes.Contains(this)) fnc_list.Add(item);
            return fnc_list;
        }

        /// <summary>
        /// Base of all layout entries: the keyword name, the position used for sorting, the data
        /// type, and an axis index that is -1 when the entry has no axis.
        /// </summary>
        public abstract class ItemLayoutDesc
        {
            protected internal ItemLayoutDesc()
            {
                // -1 marks that the entry belongs to no axis.
                AxisIdx = -1;
            }

            protected internal ItemLayoutDesc(ItemLayoutDesc node)
            {
                AxisIdx = -1;
                Name = node.Name;
                Position = node.Position;
                DataType = node.DataType;
                AxisIdx = node.AxisIdx;
            }

            protected internal ItemLayoutDesc(string name, int position, DATA_TYPE dataType, int axisIdx = -1)
            {
                AxisIdx = -1;
                Name = name;
                Position = position;
                DataType = dataType;
                AxisIdx = axisIdx;
            }

            [XmlAttribute]
            public string Name { get; set; }
            [XmlAttribute]
            public int Position { get; set; }
            [XmlAttribute]
            public DATA_TYPE DataType { get; set; }
            [XmlAttribute, DefaultValue(-1)]
            public int AxisIdx { get; set; }
            public abstract override string ToString();

            /// <summary>
            /// Null-safe on the argument and ignores AxisIdx, so entries that differ only in axis
            /// index compare equal.
            /// </summary>
            protected internal bool equals(ItemLayoutDesc y) =>
                y != null && Name == y.Name && Position == y.Position && DataType == y.DataType;
        }

        /// <summary>
        /// The FNC_VALUES entry, which always carries that keyword as its name.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class FncValuesLayoutDesc : ItemLayoutDesc
        {
            public FncValuesLayoutDesc() { }

            internal FncValuesLayoutDesc(FncValuesLayoutDesc node) : base(node) { IndexMode = node.IndexMode; AdressType = node.AdressType; }

            public FncValuesLayoutDesc(int position, DATA_TYPE dataType, INDEX_MODE indexMode, ADDR_TYPE adressType) : base("FNC_VALUES", position, dataType) { IndexMode = indexMode; AdressType = adressType; }
            [XmlAttribute]
            public INDEX_MODE IndexMode { get; set; }
            [XmlAttribute]
            public ADDR_TYPE AdressType { get; set; }

            internal bool equals(FncValuesLayoutDesc other)
            {
                if (!equals((ItemLayoutDesc)other)) return false;
                return IndexMode == other.IndexMode && AdressType == other.AdressType;
            }

            /// <summary>
            /// Position 1, UWORD and COLUMN_DIR give "FNC_VALUES 1 UWORD COLUMN_DIR" followed by
            /// the address type name.
            /// </summary>
            public override string ToString() => string.Format("{0} {1} {2} {3} {4}", Name, Position, DataType, IndexMode, AdressType);
        }

        /// <summary>
        /// Left unsealed so AxisRescaleLayoutDesc can derive from it; dup keeps that derived type
        /// when copying.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public class AxisPtsLayoutDesc : ItemLayoutDesc
        {
            public AxisPtsLayoutDesc() { }

            internal AxisPtsLayoutDesc(AxisPtsLayoutDesc node) : base(node) { IndexOrder = node.IndexOrder; AdressType = node.AdressType; }

            public AxisPtsLayoutDesc(string name, int position, DATA_TYPE dataType, INDEX_ORDER indexOrder, ADDR_TYPE adressType, int axisIdx) : base(name, position, dataType, axisIdx) { IndexOrder = indexOrder; AdressType = adressType; }

            [XmlAttribute]
            public INDEX_ORDER IndexOrder { get; set; }
            [XmlAttribute]
            public ADDR_TYPE AdressType { get; set; }

            internal bool equals(AxisPtsLayoutDesc other)
            {
                if (!equals((ItemLayoutDesc)other)) return false;
                return IndexOrder == other.IndexOrder && AdressType == other.AdressType;
            }

            public override string ToString() => string.Format("{0} {1} {2} {3} {4}", Name, Position, DataType, IndexOrder, AdressType);
        }

        [TypeConverter(typeof(ExpandableObjectConverter)), DefaultValue(null)]
        public sealed class AxisRescaleLayoutDesc : AxisPtsLayoutDesc
        {
            public AxisRescaleLayoutDesc() { }

            internal AxisRescaleLayoutDesc(AxisRescaleLayoutDesc node) : base(node) { MaxNoRescalePairs = node.MaxNoRescalePairs; }

            /// <summary>
            /// The name is always AXIS_RESCALE_X, whatever axis index is passed.
            /// </summary>
            public AxisRescaleLayoutDesc(int position, DATA_TYPE dataType, int maxNoRescalePairs, INDEX_ORDER indexOrder, ADDR_TYPE adressType, int axisIdx) : base("AXIS_RESCALE_X", position, dataType, indexOrder, adressType, axisIdx) { MaxNoRescalePairs = maxNoRescalePairs; }

            [XmlAttribute]
            public int MaxNoRescalePairs { get; set; }

            internal bool equals(AxisRescaleLayoutDesc other)
            {
                if (!equals((AxisPtsLayoutDesc)other)) return false;
                return MaxNoRescalePairs == other.MaxNoRescalePairs;
            }

            /// <summary>
            /// MaxNoRescalePairs comes before the index order, the same argument order the parser
            /// reads.
            /// </summary>
            public override string ToString() => string.Format("{0} {1} {2} {3} {4} {5}", Name, Position, DataType, MaxNoRescalePairs, IndexOrder, AdressType);
        }

        /// <summary>
        /// Used for entries that have only a position and a data type, and for RESERVED entries.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter)), DefaultValue(null)]
        public sealed class NoAxisPtsLayoutDesc : ItemLayoutDesc
        {
            public NoAxisPtsLayoutDesc() { }

            internal NoAxisPtsLayoutDesc(NoAxisPtsLayoutDesc node) : base(node) { }

            public NoAxisPtsLayoutDesc(string name, int position, DATA_TYPE dataType, int axisIdx = -1) : base(name, position, dataType, axisIdx) { }

            /// <summary>
            /// Maps the RESERVED size to an unsigned type. A size with no case keeps the UBYTE set
            /// by the base call.
            /// </summary>
            public NoAxisPtsLayoutDesc(int position, DATA_SIZE dataSize) : base("RESERVED", position, DATA_TYPE.UBYTE, -1)
            {
                switch (dataSize)
                {
                    case DATA_SIZE.BYTE: DataType = DATA_TYPE.UBYTE; break;
                    case DATA_SIZE.WORD: DataType = DATA_TYPE.UWORD; break;
                    case DATA_SIZE.LONG: DataType = DATA_TYPE.ULONG; break;
                }
            }

            /// <summary>
            /// Derived from DataType: one-byte types give BYTE, two-byte types give WORD, and the
            /// four-byte types, FLOAT32 included, give LONG. Any other type throws
            /// NotSupportedException.
            /// </summary>
            [XmlAttribute]
            public DATA_SIZE DataSize
            {
                get
                {
                    switch (DataType)
                    {
                        case DATA_TYPE.UBYTE:
                        case DATA_TYPE.SBYTE: return DATA_SIZE.BYTE; //A2LC_AlByte;
                        case DATA_TYPE.UWORD:
                        case DATA_TYPE.SWORD: return DATA_SIZE.WORD; // A2LC_AlWord;
                        case DATA_TYPE.ULONG:
                        case DATA_TYPE.SLONG:
                        case DATA_TYPE.FLOAT32_IEEE: return DATA_SIZE.LONG;
                        default: throw new NotSupportedException(DataType.ToString());
                    }
                }
            }

            public override string ToString()
            {
                // RESERVED entries print their size keyword instead of the data type, so UWORD at
                // position 3 gives "RESERVED 3 WORD".
                if (Name == "RESERVED") return string.Format("{0} {1} {2}", Name, Position, DataSize);
                return string.Format("{0} {1} {2}", Name, Position, DataType);
            }
        }
    }
}
