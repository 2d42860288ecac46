/*
 * Models a conversion block of an MDF file, which turns raw channel values into physical values.
 * The internal constructor reads one block from a BinaryReader: optional limits, a unit, a
 * conversion type and a table size, then data whose layout depends on the type. The public
 * constructor builds a block in memory, and writeBlock recomputes the table size and block size
 * from the current data before writing the same layout back. toPhysical applies the stored formula
 * or table to one raw value. For the two formula types that use it, toPhysical relies on the
 * rational coefficients filled while reading, or by recalcCoeffs after Params changes.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;
using System.Text;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// Formula types keep their coefficients in Params, table types in KeyValuePairs, and date and
    /// time types in Date and Time; which members matter depends on ConversionType.
    /// </summary>
    public sealed class CCBLOCK : BLOCKBASE, ICCBLOCK, IMDFComment, IMDFBlock
    {
        #region private / public - members
        
        /// <summary>
        /// Readonly and set once by a constructor; every switch in the class branches on it.
        /// </summary>
        private readonly ConversionType convType;
        private readonly string unit;
        /// <summary>
        /// NaN means no limit; writeBlock sets the limits flag only when both Min and Max are
        /// numbers.
        /// </summary>
        private double min;
        private double max;
        /// <summary>
        /// On read this is the entry count from the file; writeBlock overwrites it from the current
        /// data.
        /// </summary>
        private ushort tabSize;
        private double[] coefs;
        /// <summary>
        /// The key and value types depend on the conversion: double to double for Tab and TabInt,
        /// double to string for TextTable, and string to sRange for TextRange. The list is sorted
        /// by key, which TabInt interpolation needs.
        /// </summary>
        private SortedList<object, object> keyValuePairs;
        private string defaultText;
        private string formula;
        private readonly TimeType time;
        private readonly DateType date;
        /// <summary>
        /// Filled together with Params while reading, or by recalcCoeffs; only the ParametricLinear
        /// and Rational branches of toPhysical use it.
        /// </summary>
        private RationalCoeffs rational;

        /// <summary>
        /// ExpandableObjectConverter lets a property grid expand the nested fields.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class TimeType
        {
            public uint MS { get; }
            public byte Days { get; }
            public TimeType(uint ms, byte days)
            {
                this.MS = ms;
                this.Days = days;
            }

            /// <summary>
            /// Writes 4 bytes for MS and 1 byte for Days, matching the 5 bytes writeBlock adds for
            /// a time conversion.
            /// </summary>
            public void write(BinaryWriter bw)
            {
                bw.Write(this.MS);
                bw.Write(this.Days);
            }
        }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class DateType
        {
            public ushort MS { get; }
            public byte Minute { get; }
            public byte Hour { get; }
            public byte Day { get; }
            public byte Month { get; }
            public byte Year { get; }
            public DateType(ushort ms, byte minute, byte hour, byte day, byte month, byte year)
            {
                this.MS = ms;
                this.Minute = minute;
                this.Hour = hour;
                this.Day = day;
                this.Month = month;
                this.Year = year;
            }

            /// <summary>
            /// Writes a 2-byte MS followed by five single bytes, which is 7 bytes in total and
            /// matches writeBlock.
            /// </summary>
            public void write(BinaryWriter bw)
            {
                bw.Write(this.MS);
                bw.Write(this.Minute);
                bw.Write(this.Hour);
                bw.Write(this.Day);
                bw.Write(this.Month);
                bw.Write(this.Year);
            }
        }
        #endregion
        
        #region Construction

        /// <summary>
        /// Fields get their defaults before any reads, so a type whose case sets nothing keeps NaN
        /// limits and empty texts. readData reads the base part first, then the fields follow in
        /// file order.
        /// </summary>
        internal CCBLOCK(BinaryReader br, Encoding encoding) : base()
        {
            this.min = double.NaN;
            this.max = double.NaN;
            this.keyValuePairs = new SortedList<object, object>();
            this.defaultText = string.Empty;
            this.formula = string.Empty;
            readData(br);
            if (br.ReadUInt16() > 0) // limits exist?
            {
                this.min = br.ReadDouble();
                this.max = br.ReadDouble();
            }
            else
            {
                // With no limits the two doubles are still present and skipped, so the unit is
                // read at the same offset either way.
                br.BaseStream.Position += 16;
            }
            byte[] buffer = new byte[20];
            // The unit takes a fixed 20 bytes in the file, whatever its length.
            br.Read(buffer, 0, buffer.Length);
            this.unit = Common.getEncodedString(buffer, encoding);
            this.convType = (ConversionType)br.ReadUInt16();
            this.TabSize = br.ReadUInt16();

            int paramCount = 0;
            switch (this.ConversionType)
            {
                case ConversionType.ParametricLinear:
                case ConversionType.Polynomial:
                case ConversionType.Exponential:
                case ConversionType.Logarithmic:
                case ConversionType.Rational:
                    // For the five formula types TabSize is the coefficient count, and the
                    // coefficients are read after the switch.
                    paramCount = this.TabSize;
                    break;
                case ConversionType.TextFormula:
                    buffer = new byte[this.TabSize];
                    br.Read(buffer, 0, buffer.Length);
                    // The formula text is decoded with MDFReader.encodingFoundInIDBLOCK, not with
                    // the encoding parameter.
                    this.Formula = Common.getEncodedString(buffer, MDFReader.encodingFoundInIDBLOCK);
                    break;
                case ConversionType.TabInt:
                case ConversionType.Tab:
                    {
                        for (int i = 0; i < this.TabSize; i++)
                        {
                            // The indexer argument is evaluated before the right-hand side, so the
                            // key is read before the value. A repeated key overwrites the earlier
                            // pair.
                            this.keyValuePairs[br.ReadDouble()] = br.ReadDouble();
                        }
                        break;
                    }
                case ConversionType.TextTable:
                    {
                        for (int i = 0; i < this.TabSize; i++)
                        {
                            double key = br.ReadDouble();
                            // Each text table entry is a double key followed by a 32-byte text.
                            buffer = new byte[32];
                            br.Read(buffer, 0, buffer.Length);
                            this.keyValuePairs[key] = Common.getEncodedString(buffer, MDFReader.encodingFoundInIDBLOCK);
                        }
                        break;
                    }
                case ConversionType.TextRange:
                    {
                        // The first entry is the default entry: its range pair is read and
                        // discarded, and only its linked text is kept.
                        br.ReadDouble();
                        br.ReadDouble();
                        this.DefaultText = new TXBLOCK(br, br.ReadUInt32(), MDFReader.encodingFoundInIDBLOCK).Text;
                        // TabSize counts the default entry, so this loop reads the remaining ones.
                        // The subtraction is done in int, so a TabSize of 0 runs the loop zero
                        // times.
                        for (int i = 0; i < this.TabSize - 1; i++)
                        {
                            sRange value = new sRange() { Min = br.ReadDouble(), Max = br.ReadDouble() };
                            string key = new TXBLOCK(br, br.ReadUInt32(), MDFReader.encodingFoundInIDBLOCK).Text;
                            // The text is the key, so two entries with the same text keep only the
                            // last range.
                            this.keyValuePairs[key] = value;
                        }
                    }
                    break;
                case ConversionType.Date:
                    {
                        this.date = new DateType(br.ReadUInt16(), br.ReadByte(), br.ReadByte(), br.ReadByte(), br.ReadByte(), br.ReadByte());
                    }
                    break;
                case ConversionType.Time:
                    {
                        this.time = new TimeType(br.ReadUInt32(), br.ReadByte());
                    }
                    break;
                case ConversionType.None:   // 1:1, no parameters
                    break;
                default:
                    throw new NotSupportedException(this.ConversionType.ToString());
            }
            // paramCount is nonzero only for the formula types, so no other type reads
            // coefficients.
            if (paramCount > 0)
                this.Params = Common.getCoefficients(br, paramCount, out this.rational);
        }

        public CCBLOCK(ConversionType conversionType, string unit, double min = double.NaN, double max = double.NaN) : base("CC", 46)
        {
            this.min = double.NaN;
            this.max = double.NaN;
            this.keyValuePairs = new SortedList<object, object>();
            this.defaultText = string.Empty;
            this.formula = string.Empty;
            this.convType = conversionType;
            this.unit = unit;
            // A date or time conversion starts with zero fields, which writeBlock writes.
            if (conversionType == ConversionType.Date)
                this.date = new DateType(0, 0, 0, 0, 0, 0);
            if (conversionType == ConversionType.Time)
                this.time = new TimeType(0, 0);
            // Limits are stored only when both are given, so a single bound leaves both at NaN.
            if (!double.IsNaN(min) && !double.IsNaN(max))
            {
                this.Min = min;
                this.Max = max;
            }
        }

        #endregion
        
        #region Properties

        [Category("Data")]
        public ConversionType ConversionType => this.convType;

        [Category("Data")]
        public string Unit => this.unit;

        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        public double Min { get => this.min; set => this.min = value; }

        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        public double Max { get => this.max; set => this.max = value; }

        [Category("Data")]
        [ReadOnly(true)]
        public ushort TabSize { get => this.tabSize; internal set => this.tabSize = value; }

        [Category("Data")]
        public double[] Params { get => this.coefs; set => this.coefs = value; }

        [Category("Data")]
        public SortedList<object, object> KeyValuePairs { get => this.keyValuePairs; set => this.keyValuePairs = value; }

        [Category("Data")]
        [ReadOnly(true)]
        public string DefaultText { get => this.defaultText; set => this.defaultText = value; }

        [Category("Data")]
        [ReadOnly(true)]
        public string Formula { get => this.formula; set => this.formula = value; }

        [Category("Data")]
        [ReadOnly(true)]
        public TimeType Time => this.time;

        [Category("Data")]
        [ReadOnly(true)]
        public DateType Date => this.date;

        /// <summary>
        /// Always empty; this block keeps no comment.
        /// </summary>
        [Browsable(false)]
        public string Comment => string.Empty;

        /// <summary>
        /// Always null.
        /// </summary>
        [Browsable(false)]
        public ICCBLOCK InvCCBlock => null;

        #endregion

        #region public - functions

        /// <summary>
        /// The sizes are worked out before base.writeBlock runs, so BlockSize matches the data that
        /// follows. For example, three polynomial coefficients give 46 + 3*8 = 70, and two text
        /// table entries give 46 + 2*40 = 126.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // Reset so that a None conversion writes a table size of zero.
            this.TabSize = 0;
            BlockSize = 46;
            switch (this.ConversionType)
            {
                case ConversionType.ParametricLinear:
                case ConversionType.Polynomial:
                case ConversionType.Exponential:
                case ConversionType.Logarithmic:
                case ConversionType.Rational:
                    this.TabSize = (ushort)(this.Params.Length);
                    BlockSize += (ushort)(this.TabSize*8);
                    break;
                case ConversionType.TextFormula:
                    this.TabSize = (ushort)(this.Formula.Length);
                    BlockSize += (ushort)(this.TabSize + 1);
                    break;
                case ConversionType.TabInt:
                case ConversionType.Tab:
                    this.TabSize = (ushort)(this.KeyValuePairs.Count);
                    BlockSize += (ushort)(this.TabSize*16);
                    break;
                case ConversionType.TextTable:
                    this.TabSize = (ushort)(this.KeyValuePairs.Count);
                    BlockSize += (ushort)(this.TabSize*40);
                    break;
                case ConversionType.TextRange:
                    // The extra entry is the default text, and each entry takes 8 + 8 bytes of
                    // range plus a 4-byte link.
                    this.TabSize = (ushort)(this.KeyValuePairs.Count + 1);
                    BlockSize += (ushort) (this.TabSize*20);
                    break;
                case ConversionType.Date:
                    this.TabSize = 6;
                    BlockSize += 7;
                    break;
                case ConversionType.Time:
                    this.TabSize = 2;
                    BlockSize += 5;
                    break;
                case ConversionType.None:   // 1:1, no parameters
                    break;
                default:
                    throw new NotSupportedException(this.ConversionType.ToString());
            }
            // retVal is used below as this block's start offset when text links are computed.
            long retVal = base.writeBlock(bw);
            // The flag is 1 only when both limits are numbers, but both doubles are always written
            // so the layout stays fixed.
            bw.Write((ushort)(double.IsNaN(this.Min) || double.IsNaN(this.Max) ? 0 : 1));
            bw.Write(this.Min);
            bw.Write(this.Max);
            Common.setStringBytes(out var ascii20, 20, this.Unit); bw.Write(ascii20);
            bw.Write((UInt16)this.ConversionType);
            bw.Write(this.TabSize);
            switch (this.ConversionType)
            {
                case ConversionType.ParametricLinear:
                case ConversionType.Polynomial:
                case ConversionType.Exponential:
                case ConversionType.Logarithmic:
                case ConversionType.Rational:
                    foreach (double d in this.Params)
                    {
                        bw.Write(d);
                    }
                    break;
                case ConversionType.TextFormula:
                    // The formula is written into a 256-byte field.
                    Common.setStringBytes(out var ascii256, 256, this.Formula); bw.Write(ascii256);
                    break;
                case ConversionType.TabInt:
                case ConversionType.Tab:
                    // Keys and values are cast to double, so every entry must hold boxed doubles
                    // or the cast throws.
                    foreach (KeyValuePair<object, object> kv in this.KeyValuePairs)
                    {
                        bw.Write((double)kv.Key);
                        bw.Write((double)kv.Value);
                    }
                    break;
                case ConversionType.TextTable:
                    // Values must be strings, each written into a 32-byte field after its key.
                    foreach (KeyValuePair<object, object> kv in this.KeyValuePairs)
                    {
                        bw.Write((double)kv.Key);
                        Common.setStringBytes(out var ascii32, 32, ((string)kv.Value)); bw.Write(ascii32);
                    }
                    break;
                case ConversionType.TextRange:
                    {
                        // The default entry gets a 0.0/0.0 range. Each entry links to its text block;
                        // the text blocks follow this block in entry order.
                        var texts = new List<TXBLOCK> { new TXBLOCK(this.DefaultText) };
                        // The first text block starts right after this block.
                        long link = retVal + BlockSize;
                        bw.Write(0.0); // Range (use 0.0/0.0 and refer to first crossRef)
                        bw.Write(0.0);
                        bw.Write((uint)link);    // reference 0 index
                        foreach (KeyValuePair<object, object> kv in this.KeyValuePairs)
                        {
                            string txt = (string)kv.Key;
                            sRange val = (sRange)kv.Value;
                            // The link moves on by the size of the previously added text before
                            // the next text is added. For example, with the block at 1000 and
                            // BlockSize 86, the default text links to 1086; if that text block is
                            // 10 bytes, the next entry links to 1096.
                            link += texts[texts.Count - 1].BlockSize;
                            texts.Add(new TXBLOCK(txt));
                            bw.Write(val.Min);
                            bw.Write(val.Max);
                            bw.Write((uint)link);
                        }
                        // Texts are written after all entries, in the same order their links were
                        // computed.
                        foreach (TXBLOCK tx in texts)
                            tx.writeBlock(bw);
                    }

                    break;
                case ConversionType.Date:
                    this.Date.write(bw);
                    break;
                case ConversionType.Time:
                    this.Time.write(bw);
                    break;
                case ConversionType.None:   // 1:1, no parameters
                    break;
                default:
                    throw new NotSupportedException(this.ConversionType.ToString());
            }
            return retVal;
        }

        /// <summary>
        /// Explicit interface member, callable only through ICCBLOCK. Params must be set first, and
        /// after any change to Params it must run again or toPhysical keeps using the old rational
        /// coefficients.
        /// </summary>
        void ICCBLOCK.recalcCoeffs()
        {
            this.rational = Common.getCompuCoeffs(this.Params);
        }

        /// <summary>
        /// Returns the raw value unchanged for text, date, time and None conversions, when a table
        /// lookup misses, and when an exception is thrown before a result is assigned.
        /// </summary>
        public double toPhysical(double rawValue, bool useInversed = false)
        {
            double value = rawValue;
            try
            {
                switch (ConversionType)
                {
                    case ConversionType.ParametricLinear:
                        value = Common.toValue(rawValue, rational, useInversed);
                        break;
                    case ConversionType.Rational:
                        // Rational passes the inverted flag, so by default it goes through the
                        // opposite direction from ParametricLinear.
                        value = Common.toValue(rawValue, rational, !useInversed);
                        break;
                    case ConversionType.Tab:
                        // Only an exact key match converts; any other raw value is returned
                        // unchanged.
                        if (this.keyValuePairs.TryGetValue(rawValue, out var val))
                        {
                            value = (double) val;
                        }
                        break;
                    case ConversionType.TabInt:
                        // With an empty table the raw value falls through unchanged.
                        double retValTab = value;
                        if (this.keyValuePairs.Count > 0)
                        {
                            double curKey = rawValue;
                            double lastKey = (double)this.keyValuePairs.Keys[0];    
                            retValTab = (double)this.keyValuePairs.Values[0];
                            for (int i = 1; i < this.keyValuePairs.Values.Count; i++)
                            {
                                // A raw value below the first key returns the first value without
                                // interpolating.
                                if (curKey < lastKey)
                                    return retValTab;
                                
                                double nextKey = (double)this.keyValuePairs.Keys[i];
                                double nextVal = (double) this.keyValuePairs.Values[i];
                                if (curKey <= nextKey)
                                {
                                    // Linear interpolation between the two bounding entries. With
                                    // entries 0 to 0 and 10 to 100, a raw value of 5 gives (5 -
                                    // 0)/(10 - 0) * (100 - 0) + 0 = 50.
                                    return ((curKey - lastKey)/(nextKey - lastKey))*(nextVal - retValTab) + retValTab;
                                }
                                lastKey = nextKey;
                                retValTab = nextVal;
                            }
                            
                        }
                        // Reached with a single entry or a raw value above the last key; both
                        // return the last table value. With the table above, a raw value of 20
                        // gives 100.
                        value = retValTab;
                        break;
                    case ConversionType.Polynomial:
                        // Computes (P1 - P3*t) / (P2*t - P0), where t = raw - P4 - P5. A zero
                        // denominator gives an infinity or NaN rather than an exception, because
                        // the arithmetic is double.
                        var fb0x = rawValue - Params[4] - Params[5];
                        var fb1x = Params[2] * fb0x - Params[0];
                        value = ((Params[1] - Params[3] * fb0x) / fb1x);
                        break;
                    case ConversionType.Exponential:
                        // Only the cases where Params[0] or Params[3] is zero are handled; if
                        // neither is zero, the raw value is kept. Math.Log of a negative argument
                        // gives NaN and does not throw.
                        if (Params[0] == 0)
                            value = Math.Log(((Params[2] / (rawValue - Params[6]) - Params[5]) /
                                                     Params[3])) / Params[4];
                        else if (Params[3] == 0)
                            value = Math.Log(((rawValue - Params[6]) * Params[5] -
                                               Params[2]) / Params[0]) / Params[1];
                        break;
                    case ConversionType.Logarithmic:
                        // Same as the exponential case, with Math.Exp in place of Math.Log. If
                        // neither Params[0] nor Params[3] is zero, the raw value is kept.
                        if (Params[0] == 0)
                            value = Math.Exp(((Params[2] / (rawValue - Params[6]) - Params[5]) /
                                                     Params[3])) / Params[4];
                        else if (Params[3] == 0)
                            value = Math.Exp(((rawValue - Params[6]) * Params[5] -
                                               Params[2]) / Params[0]) / Params[1];
                        break;
                    // Text, date and time conversions have no numeric result, so the raw value is
                    // returned.
                    case ConversionType.TextFormula:
                        break;
                    case ConversionType.TextTable:
                        break;
                    case ConversionType.TextRange:
                        break;
                    case ConversionType.Date:
                        break;
                    case ConversionType.Time:
                        break;
                }
            }
            catch
            {
                // empty
            }
            // The empty catch means that, for example, a Params array that is null or too short
            // makes the method return the raw value instead of throwing.
            return value;
        }


        #endregion
    }
}
