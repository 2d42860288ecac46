/*
 * Describes a characteristic type definition: character type, record layout, max diff, conversion
 * and limits, plus an optional mask, number, matrix dimensions, discrete flag and text encoding.
 * The parser reads the fixed fields by position and then optional keywords. writeNode writes the
 * positional fields in the same order and emits each optional keyword only when its value differs
 * from its default, so defaults are left out. Bitmask uses ulong.MaxValue as its no-mask default,
 * set in both constructors.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public sealed class A2LTYPEDEF_CHARACTERISTIC : A2LTYPEDEF_RECORDLAYOUT_REF
    {
        public A2LTYPEDEF_CHARACTERISTIC()
        {
            Bitmask = ulong.MaxValue;
            Type = A2LType.TYPEDEF_CHARACTERISTIC;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string s = getContextIndent(this, true);

                wr.WriteLine();
                write(wr, s, true, null, escapeStr(Description));
                writeValue(wr, s, null, CharType.ToString());
                writeValue(wr, s, null, RecordLayout);
                writeValue(wr, s, null, toDec(MaxDiff));
                writeValue(wr, s, null, Conversion);
                writeBaseValues(wr, s);
                // An all-ones mask counts as no mask and is not written; any other value is
                // written in hex.
                if (Bitmask != ulong.MaxValue)
                {
                    writeValue(wr, s, A2LC_BitMask, toHex(Bitmask));
                }
                if (Number != 0)
                {
                    write(wr, s, false, A2LC_Number, Number.ToString());
                }
                if (MatrixDim != null)
                {
                    writeMatrixDim(wr, major, minor, s, MatrixDim);
                }
                if (Discrete)
                {
                    write(wr, s, false, null, A2LC_Discrete);
                }
                if (Encoding != EncodingType.ASCII)
                {
                    write(wr, s, false, A2LC_ENCODING, Encoding.ToString());
                }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Runs in finally, so the base part is written even when the lines above threw.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LTYPEDEF_CHARACTERISTIC(int startLine) : base(startLine)
        {
            // This constructor chains to the base, not to the parameterless one, so it sets the
            // no-mask default itself.
            Bitmask = ulong.MaxValue;
        }

        [Category("Data")]
        [XmlAttribute]
        public CHAR_TYPE CharType { get; set; }
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(ulong), "0xFFFFFFFFFFFFFFFF")]
        [TypeConverter(typeof(TCHexType))]
        public ulong Bitmask { get; set; }
        [DefaultValue(0)]
        [Category("Data")]
        [XmlAttribute]
        public int Number { get; set; }
        [DefaultValue(false)]
        [Category("Data")]
        [XmlAttribute]
        public bool Discrete { get; set; }

        /// <summary>
        /// The property has no XmlAttribute, so XmlSerializer writes it as a child element rather
        /// than as an attribute.
        /// </summary>
        [Description("Encoding to use for ASCII-typed characteristics.")]
        [Category("Data")]
        [DefaultValue(EncodingType.ASCII)]
        public EncodingType Encoding { get; set; }

        [Category("Data")]
        public int[] MatrixDim { get; set; }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // The fixed fields start two tokens past startIndex and must appear in this order:
            // type, record layout, max diff, conversion, then the two limits.
            int i = startIndex + 2;

            // type
            CharType = bravelia.ASAP2.Helpers.Extensions.parseEnum<CHAR_TYPE>(parameterList[i++], parser, this);

            // Deposit (RecordLayout)
            RecordLayout = parameterList[i++];

            // MaxDiff
            MaxDiff = parameterList[i++].parse2DoubleVal();

            // Conversion
            Conversion = parameterList[i++];

            // Lower limit
            double l1 = (parameterList[i++]).parse2DoubleVal();
            double l2 = (parameterList[i++]).parse2DoubleVal();
            // Extended limits start equal to the normal limits and change only if the
            // extended-limits keyword follows. For example, limits 10 and 0 give 0 to 10 for both
            // pairs, and a later extended pair of 50 and -20 widens only the extended pair, to -20
            // to 50.
            LowerLimitEx = LowerLimit = Math.Min(l1, l2);
            UpperLimitEx = UpperLimit = Math.Max(l1, l2);

            while (i < parameterList.Count)
            {
                string token = parameterList[i++];

                switch (token)
                {
                    // This is a flag keyword with no argument, so no further token is consumed.
                    case A2LC_Discrete:
                        Discrete = true;
                        break;
                    case A2LC_Format:
                        Format = parameterList[i++];
                        break;
                    case A2LC_PhysUnit:
                        PhysUnit = parameterList[i++];
                        break;
                    case A2LC_ByteOrder:
                        ByteOrder = bravelia.ASAP2.Helpers.Extensions.parseEnum<bravelia.Helpers.BYTEORDER_TYPE>(parameterList[i++], parser, this, true);
                        break;
                    case A2LC_StepSize:
                        StepSize = parameterList[i++].parse2DoubleVal();
                        break;
                    case A2LC_ENCODING:
                        Encoding = bravelia.ASAP2.Helpers.Extensions.parseEnum<EncodingType>(parameterList[i++], parser, this);
                        break;
                    case A2LC_ExLimits:
                        // Reuses l1 and l2 from the positional limits, and the values are again
                        // ordered with Min and Max.
                        l1 = (parameterList[i++]).parse2DoubleVal();
                        l2 = (parameterList[i++]).parse2DoubleVal();
                        LowerLimitEx = Math.Min(l1, l2);
                        UpperLimitEx = Math.Max(l1, l2);
                        break;
                    case A2LC_Number:
                        Number = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_BitMask:
                        // A parsed mask equal to ulong.MaxValue cannot be told apart from the
                        // default, so it is dropped on writing.
                        Bitmask = (ulong)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_DisplayId:
                        // Set through the DisplayName property here, whereas the BLOB and INSTANCE
                        // parsers assign the mDisplayName field directly.
                        DisplayName = parameterList[i++];
                        break;
                    case A2LC_MatrixDim:
                        // parseIntArray moves i past the integers it reads, because i is passed by
                        // ref.
                        MatrixDim = A2LParser.parseIntArray(ref i, ref parameterList); ;
                        break;
                }
            }
            return true;
        }
    }
}
