/*
 * Reads and writes an MDF 4 conversion block that turns raw channel values into physical values or
 * texts, and applies that conversion in toPhysical. The reading constructor takes the fixed fields
 * after readHeader has filled this.links, then fills Params, KeyValuePairs, DefaultText or Formula
 * according to ConversionType, reads the text links and recursively loads any inverse block.
 * writeBlock first skips the block's own area and writes the text and inverse sub-blocks after it.
 * It then seeks back to fill in header, links and data, and leaves the stream after the last
 * sub-block. KeyValuePairs holds double-to-double, double-to-text or text-to-sRange entries
 * depending on the type.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;

namespace bravelia.MDF.V4
{
    public sealed class CCBLOCKV4 : BLOCKBASEV4, ICCBLOCK, IMDFComment, IMDFBlock
    {
        /// <summary>
        /// Addresses of the name, unit and comment text blocks and of the inverse conversion block,
        /// held in the first four links in that order; the inverse address is followed only when
        /// above zero.
        /// </summary>
        private long addrNamePtr,
                     addrUnitPtr,
                     addrCommentPtr,
                     addrInvCCBlockPtr;
        /// <summary>
        /// Coefficients built from Params, by Common.getCoefficients when reading or by
        /// recalcCoeffs, and used by toPhysical for the linear and rational types.
        /// </summary>
        private RationalCoeffs coeffs;

        #region Read
        /// <summary>
        /// readHeader must run before the link loop because this.links, which the later steps use,
        /// is read after it.
        /// </summary>
        public CCBLOCKV4(BinaryReader br)
        {
            Name = string.Empty;
            Comment = string.Empty;
            Unit = string.Empty;
            Min = double.NaN;
            Max = double.NaN;
            KeyValuePairs = new SortedList<object, object>();
            DefaultText = string.Empty;
            Formula = string.Empty;
            readHeader(br);

            // Only the first four links are given names; a block with fewer links leaves the
            // missing addresses at zero.
            long[] addrs = this.links;
            for (int i = 0; i < addrs.Length; i++)
            {
                long link = addrs[i];
                switch (i)
                {
                    case 0: addrNamePtr = link; break;
                    case 1: addrUnitPtr = link; break;
                    case 2: addrCommentPtr = link; break;
                    case 3: addrInvCCBlockPtr = link; break;
                }
            }

            // A type byte above 10 matches no case and leaves ConversionType at its enum default.
            byte b = br.ReadByte();
            switch (b) {
                case 0: ConversionType = ConversionType.None; break;
                case 1: ConversionType = ConversionType.ParametricLinear; break;
                case 2: ConversionType = ConversionType.Rational; break;
                case 3: ConversionType = ConversionType.TextFormula; break;
                case 4: ConversionType = ConversionType.TabInt; break;
                case 5: ConversionType = ConversionType.Tab; break;
                case 6: ConversionType = ConversionType.TabRange; break;
                case 7: ConversionType = ConversionType.TextTable; break;
                case 8: ConversionType = ConversionType.TextRange; break;
                case 9: ConversionType = ConversionType.TextToValue; break;
                case 10: ConversionType = ConversionType.TextToText; break;
            }
            Precision = br.ReadByte();
            Flags = (ConversionFlags) br.ReadUInt16();
            RefCount = br.ReadUInt16();
            TabSize = br.ReadUInt16();
            // The 16 bytes for the two limits are present either way, so they are skipped when the
            // flag is clear to keep the following fields in place; Min and Max then stay NaN.
            if (Flags.HasFlag(ConversionFlags.LimitRangeValid))
            {
                Min = br.ReadDouble();
                Max = br.ReadDouble();
            }
            else
                br.BaseStream.Position += 16;
            int paramLen = 0;
            switch (ConversionType)
            {
                case ConversionType.ParametricLinear:
                case ConversionType.Rational:
                    // TabSize counts coefficients here; they follow directly after the limits and
                    // are read after the switch, since this case reads nothing else first.
                    paramLen = TabSize;
                    break;
                case ConversionType.TextFormula:
                    // The formula text is the fifth link; without it Formula stays empty.
                    if (this.links.Length > 4)
                        Formula = new TXBLOCKV4(br, this.links[4]).Text;
                    break;
                case ConversionType.TabInt:
                case ConversionType.Tab:
                    // TabSize counts doubles, so TabSize/2 pairs are read; the key is read first
                    // because indexer arguments are evaluated before the assigned value. TabSize 4
                    // reads k0, v0, k1, v1, and a repeated key keeps its last value.
                    for (int i = 0; i < TabSize / 2; i++)
                        KeyValuePairs[br.ReadDouble()] = br.ReadDouble();
                    break;
                case ConversionType.TextTable:
                    // Here TabSize counts keys, one double each, while the texts come from the
                    // links.
                    double[] keys = new double[TabSize];
                    for (int i = 0; i < TabSize; i++)
                        keys[i] = br.ReadDouble();
                    // this.links from index 4 hold one text per key plus a final default text. For
                    // example, TabSize 3 gives 7 links: 4 fixed, 3 texts and 1 default.
                    string[] vals = new string[this.links.Length - 4];
                    for (int i = 0; i < vals.Length; i++)
                        vals[i] = new TXBLOCKV4(br, this.links[i + 4]).Text;
                    // Key i is paired with text i, and the last text, beyond the keys, becomes
                    // DefaultText.
                    for (int i = 0; i < TabSize; i++)
                        KeyValuePairs[keys[i]] = vals[i];
                    DefaultText = vals[vals.Length - 1];
                    break;
                case ConversionType.TextRange:
                    // TabSize counts doubles, two per range, so TabSize 4 gives two ranges.
                    sRange[] keys_range = new sRange[TabSize / 2];
                    for (int i=0, l=0; i < TabSize; i+=2, l++)
                        keys_range[l] = new sRange() { Min = br.ReadDouble(), Max = br.ReadDouble() };
                    vals = new string[this.links.Length - 4];
                    for (int i = 0; i < vals.Length; i++)
                        vals[i] = new TXBLOCKV4(br, this.links[i + 4]).Text;
                    // The direction is reversed: the text is the key and its range the value, so a
                    // text used for two ranges keeps only the last range, and entries are ordered
                    // by text.
                    for (int i = 0; i < vals.Length-1; i++)
                        KeyValuePairs[vals[i]] = keys_range[i];
                    DefaultText = vals[vals.Length - 1];
                    break;
                case ConversionType.None:
                case ConversionType.TabRange:
                case ConversionType.TextToValue:
                case ConversionType.TextToText:
                    break;
                default:
                    // Reached only for a ConversionType outside the listed cases.
                    throw new NotSupportedException(ConversionType.ToString());
            }
            // Only the linear and rational types set paramLen, so other types read no coefficients
            // and leave Params null.
            if (paramLen > 0)
                Params = Common.getCoefficients(br, paramLen, out coeffs);
            // The texts are read after the type-specific data; the inverse block is read last as a
            // full CCBLOCKV4, so its own inverse link is followed the same way.
            Name = new TXBLOCKV4(br, addrNamePtr).Text;
            Unit = new TXBLOCKV4(br, addrUnitPtr).Text;
            Comment = new TXBLOCKV4(br, addrCommentPtr).Text;
            if (addrInvCCBlockPtr > 0)
            {
                br.BaseStream.Position = addrInvCCBlockPtr;
                InvCCBlock = new CCBLOCKV4(br);
            }
        }
        #endregion

        #region Write
        /// <summary>
        /// Builds a block for writing; the 80 and 4 given to the base match the fixed size and link
        /// count writeBlock starts from. Comment and Precision stay empty and zero, as their
        /// get-only properties can only be set in a constructor. Limits are stored only when both
        /// are numbers, so one NaN leaves both NaN and the flag clear.
        /// </summary>
        public CCBLOCKV4(ConversionType conversionType, string unit, double min = double.NaN, double max = double.NaN) : base("CC", 80, 4)
        {
            Name = string.Empty;
            Comment = string.Empty;
            Unit = string.Empty;
            Min = double.NaN;
            Max = double.NaN;
            KeyValuePairs = new SortedList<object, object>();
            DefaultText = string.Empty;
            Formula = string.Empty;

            ConversionType = conversionType;
            Unit = unit;
            if (!double.IsNaN(min) && !double.IsNaN(max))
            {
                Flags |= ConversionFlags.LimitRangeValid;
                Min = min;
                Max = max;
            }
        }

        /// <summary>
        /// Sets every property to its neutral value without reading anything; ConversionType keeps
        /// its enum default.
        /// </summary>
        public CCBLOCKV4()
        {
            Name = string.Empty;
            Comment = string.Empty;
            Unit = string.Empty;
            Min = double.NaN;
            Max = double.NaN;
            KeyValuePairs = new SortedList<object, object>();
            DefaultText = string.Empty;
            Formula = string.Empty;
        }
        
        /// <summary>
        /// Returns the stream position where the block starts, for callers to store as its link,
        /// and leaves the stream after the last sub-block. TabSize and BlockSize are recomputed
        /// from Params and KeyValuePairs on each call, so those must be filled first.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            TabSize = 0;
            // 80 bytes cover the header and fixed fields before any type-specific data. this.lenLinks starts
            // at the 4 fixed links.
            BlockSize = 80;
            this.lenLinks = 4;    // this.links Count
            List<long> links = new List<long>();

            long pos = bw.BaseStream.Position;
            // Skipping the fixed area first lets the text blocks follow it and their addresses be
            // collected before the header is written.
            bw.BaseStream.Position = pos + BlockSize;
            if (TabSize == 0)
            switch (ConversionType)
            {
                case ConversionType.ParametricLinear:
                case ConversionType.Rational:
                    TabSize = (ushort)Params.Length;
                    // Each coefficient takes 8 bytes, so three coefficients add 24 and give a
                    // BlockSize of 104.
                    BlockSize += TabSize << 3;
                    bw.BaseStream.Position = pos + BlockSize;
                    break;
                case ConversionType.TextFormula:
                    BlockSize += 8;     // 1 Link
                    bw.BaseStream.Position = pos + BlockSize;
                    links.Add(new TXBLOCKV4(Formula, false).writeBlock(bw));
                    break;
                case ConversionType.TabInt:
                case ConversionType.Tab:
                    // Two doubles per entry: two entries give TabSize 4 and 32 extra bytes.
                    TabSize = (ushort)(KeyValuePairs.Count * 2);
                    BlockSize += TabSize << 3;
                    bw.BaseStream.Position = pos + BlockSize;
                    break;
                case ConversionType.TextTable:
                    TabSize = (ushort)KeyValuePairs.Count;
                    // Adds 8 bytes per key and 8 per text link, plus one link for DefaultText;
                    // three entries give 3*2*8+8 = 56 bytes. Texts are written in sorted key
                    // order, the same order the keys are written later.
                    BlockSize += (TabSize << 1) * 8 + 8;    // TXBLOCK this.links
                    bw.BaseStream.Position = pos + BlockSize;
                    foreach (string txt in KeyValuePairs.Values)
                        links.Add(new TXBLOCKV4(txt, false).writeBlock(bw));
                    links.Add(new TXBLOCKV4(DefaultText, false).writeBlock(bw));
                    break;
                case ConversionType.TextRange:
                    // Each range stores two doubles and one text link, and DefaultText adds one
                    // more link; two ranges give TabSize 4 and 32 + 24 = 56 bytes.
                    TabSize = (ushort)(KeyValuePairs.Count * 2);
                    BlockSize += (TabSize << 3) + (KeyValuePairs.Count + 1) * 8;
                    bw.BaseStream.Position = pos + BlockSize;
                    foreach (string txt in KeyValuePairs.Keys)
                        links.Add(new TXBLOCKV4(txt, false).writeBlock(bw));
                    links.Add(new TXBLOCKV4(DefaultText, false).writeBlock(bw));
                    break;
                case ConversionType.None:
                case ConversionType.TabRange:
                case ConversionType.TextToValue:
                case ConversionType.TextToText:
                    break;
                default:
                    throw new NotSupportedException(ConversionType.ToString());
            }

            // Sub Blocks
            if (this.links == null)
            {
                // A block built in memory has no links, so its non-empty texts are written here
                // and their addresses kept, while an empty text leaves its address at zero. A
                // block that was read calls TXBLOCKV4.skipBlock for each text instead.
                if (!string.IsNullOrEmpty(Name))
                    addrNamePtr = new TXBLOCKV4(Name, false).writeBlock(bw);
                if (!string.IsNullOrEmpty(Unit))
                    addrUnitPtr = new TXBLOCKV4(Unit, false).writeBlock(bw);
                if (!string.IsNullOrEmpty(Comment))
                    addrCommentPtr = new TXBLOCKV4(Comment, false).writeBlock(bw);
            }
            else
            {
                TXBLOCKV4.skipBlock(bw, Name, false);
                TXBLOCKV4.skipBlock(bw, Unit, false);
                TXBLOCKV4.skipBlock(bw, Comment, false);
            }
            // The inverse block is written after the texts and its start address becomes the
            // fourth link.
            if (InvCCBlock != null)
                addrInvCCBlockPtr = ((IMDFBlock) InvCCBlock).writeBlock(bw);

            // curPos marks the end of everything written so far and is restored at the end, so the
            // next block follows; lenLinks gains the collected links before base.writeBlock runs.
            long curPos = bw.BaseStream.Position;
            bw.BaseStream.Position = pos;
            this.lenLinks += (ulong) links.Count;
            base.writeBlock(bw);
            // this.links from index 4 are written in the order they were collected above.
            for (ulong i = 0; i < this.lenLinks && this.links == null; i++) {
                // Indices 0 to 3 write the fixed addresses and higher ones the collected links;
                // lenLinks 7 writes four addresses then links[0] to links[2].
                switch (i) {
                    case 0: bw.Write(addrNamePtr); break;
                    case 1: bw.Write(addrUnitPtr); break;
                    case 2: bw.Write(addrCommentPtr); break;
                    case 3: bw.Write(addrInvCCBlockPtr); break;
                    default: bw.Write(links[(int) (i-4)]); break;
                }
            }
            
            // Mirrors the byte mapping in the reading constructor, so a written block reads back
            // with the same type.
            byte Type = 0;
            switch (ConversionType)
            {
                case ConversionType.ParametricLinear: Type = 1; break;
                case ConversionType.Rational: Type = 2; break;
                case ConversionType.TextFormula: Type = 3; break;
                case ConversionType.TabInt: Type = 4; break;
                case ConversionType.Tab: Type = 5; break;
                case ConversionType.TabRange: Type = 6; break;
                case ConversionType.TextTable: Type = 7; break;
                case ConversionType.TextRange: Type = 8; break;
                case ConversionType.TextToValue: Type = 9; break;
                case ConversionType.TextToText: Type = 10; break;
                case ConversionType.None: Type = 0; break;
            }
            bw.Write(Type);
            bw.Write(Precision);
            // The flag is added whenever both limits are numbers, including limits set through Min
            // and Max after construction, and is never cleared here.
            if (!double.IsNaN(Min) && !double.IsNaN(Max))
                Flags |= ConversionFlags.LimitRangeValid;
            bw.Write((ushort) Flags);
            // The reading constructor reads this field into RefCount; here it holds the number of
            // links collected beyond the four fixed ones.
            bw.Write((ushort) links.Count);
            bw.Write(TabSize);
            if (Flags.HasFlag(ConversionFlags.LimitRangeValid))
            {
                bw.Write(Min);
                bw.Write(Max);
            }
            else
                bw.BaseStream.Position += 16;
            switch (ConversionType)
            {
                case ConversionType.ParametricLinear:
                case ConversionType.Rational:
                    foreach (double coeff in Params)
                        bw.Write(coeff);
                    break;
                case ConversionType.TabInt:
                case ConversionType.Tab:
                    // Keys and values are cast to double, so an entry of any other type throws
                    // InvalidCastException; pairs are written in sorted key order.
                    foreach (KeyValuePair<object, object> pair in KeyValuePairs)
                    {
                        bw.Write((double)pair.Key);
                        bw.Write((double)pair.Value);
                    }
                    break;
                case ConversionType.TextTable:
                    // Keys come out in the same sorted order used for the text links, so key i and
                    // text i stay paired.
                    foreach (double key in KeyValuePairs.Keys)
                        bw.Write(key);
                    break;
                case ConversionType.TextRange:
                    // Ranges come out in the sorted order of their text keys, matching the order
                    // of the text links written earlier.
                    foreach (sRange range in KeyValuePairs.Values)
                    {
                        bw.Write(range.Min);
                        bw.Write(range.Max);
                    }
                    break;
            }

            // Returns to the end of the sub-blocks so the caller writes on from there.
            bw.BaseStream.Position = curPos;
            return pos;
        }
        #endregion

        /// <summary>
        /// Comment, Unit, ConversionType, Precision, RefCount and InvCCBlock are get-only and can
        /// only be assigned in a constructor.
        /// </summary>
        [Category("Data")]
        public override string Name { get; protected set; }
        [Category("Data")]
        public string Comment { get; }
        [Category("Data")]
        public string Unit { get; }
        [Category("Data")]
        public ConversionType ConversionType { get; }
        [Category("Data")]
        public byte Precision { get; }
        [Category("Data")]
        public ConversionFlags Flags { get; private set; }

        [Category("Data.Limit")]
        public double Min { get; set; }
        [Category("Data.Limit")]
        public double Max { get; set; }

        /// <summary>
        /// Filled by the reading constructor and recomputed by writeBlock; its unit depends on
        /// ConversionType: coefficients, doubles or keys.
        /// </summary>
        [ReadOnly(true), Category("Data")]
        public ushort TabSize { get; internal set; }

        /// <summary>
        /// Null unless read from a linear or rational block or set by the caller; after changing
        /// it, call recalcCoeffs so toPhysical uses the new values.
        /// </summary>
        [Category("Data")]
        public double[] Params { get; set; }

        /// <summary>
        /// Kept sorted by key, which the interpolation in toPhysical and the write order of keys
        /// and text links both depend on.
        /// </summary>
        [Category("Data")]
        public SortedList<object, object> KeyValuePairs { get; set; }
        [ReadOnly(true), Category("Data")]
        public string DefaultText { get; set; }
        [ReadOnly(true), Category("Data")]
        public string Formula { get; set; }

        [Category("Data")]
        public ushort RefCount { get; }

        [Category("Data.Link")]
        public ICCBLOCK InvCCBlock { get; }

        /// <summary>
        /// Rebuilds coeffs from Params with Common.getCompuCoeffs.
        /// </summary>
        void ICCBLOCK.recalcCoeffs() => coeffs = Common.getCompuCoeffs(Params);
        /// <summary>
        /// Returns rawValue unchanged for text and other unhandled types, and also whenever a step
        /// throws, because the catch swallows every exception, including the NotSupportedException
        /// from the default case.
        /// </summary>
        public double toPhysical(double rawValue, bool useInversed = false)
        {
            double res = rawValue;
            try
            {
                switch (ConversionType)
                {
                    case ConversionType.ParametricLinear:
                        res = Common.toValue(rawValue, coeffs, useInversed);
                        break;
                    case ConversionType.Rational:
                        // The rational case passes the negation of useInversed to Common.toValue,
                        // unlike the linear case.
                        res = Common.toValue(rawValue, coeffs, !useInversed);
                        break;
                    case ConversionType.Tab:
                        object val;
                        // Only an exact key match converts; any other raw value is returned
                        // unchanged.
                        if (KeyValuePairs.TryGetValue(rawValue, out val))
                            res = (double) val;
                        break;
                    case ConversionType.TabInt:
                        // Interpolates linearly between neighbouring keys, with key_prev holding
                        // the raw value throughout. With entries 0→10 and 10→20, raw 5 gives
                        // (5-0)/(10-0)*(20-10)+10 = 15, raw -1 gives 10 and raw 15 gives 20. An
                        // empty table returns the raw value, and a single entry returns its value
                        // for any input.
                        double val_prev = res;
                        if (KeyValuePairs.Count > 0)
                        {
                            double key_prev = rawValue;
                            double key = (double)(KeyValuePairs.Keys[0]);
                            val_prev = (double)(KeyValuePairs.Values[0]);
                            for (int i = 1; i < KeyValuePairs.Values.Count; i++)
                            {
                                // Can only be true on the first pass, for a raw value below the
                                // first key, since on later passes the raw value already exceeds
                                // key.
                                if (key_prev < key)
                                    return val_prev;
                                double key_next = (double)(KeyValuePairs.Keys[i]);
                                double val_next = (double)(KeyValuePairs.Values[i]);
                                if (key_prev <= key_next)
                                    return (key_prev - key) / (key_next - key) * (val_next - val_prev) + val_prev;
                                key = key_next;
                                val_prev = val_next;
                            }
                        }
                        res = val_prev;
                        break;
                    case ConversionType.TextFormula:
                    case ConversionType.TextTable:
                    case ConversionType.TextRange:
                    case ConversionType.None:
                    case ConversionType.TabRange:
                    case ConversionType.TextToValue:
                    case ConversionType.TextToText:
                        break;
                    default:
                        throw new NotSupportedException(ConversionType.ToString());
                }
            }
            catch {}
            return res;
        }
    }
}
