/*
 * Models a measurement type definition. Data type, conversion, resolution, accuracy and limits are
 * positional values; format, unit, byte order, bit mask, error mask, a discrete flag, layout,
 * address type and matrix dimension are optional keywords. parseParameterList calls the base
 * parse, reads six positional values starting two entries after startIndex, then walks the
 * remaining tokens as keywords. writeNode writes the description and the positional values in the
 * same order, and hands the limits and the format, unit and byte-order keywords to
 * writeBaseValues. It then writes each of its own optional keywords only when the value differs
 * from its default.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    // MEASUREMENT type definition
    public sealed class A2LTYPEDEF_MEASUREMENT : A2LTYPEDEF_CONVERSION_REF
    {
        DATA_TYPE m_DataType;
        int m_Resolution;
        double m_Accuracy;
        /// <summary>
        /// All bits set is the default, and the writer omits the bit-mask keyword at that value.
        /// </summary>
        UInt64 m_BitMask;
        /// <summary>
        /// Zero is the default and is not written.
        /// </summary>
        UInt64 m_ErrorMask;
        /// <summary>
        /// A flag keyword that carries no value token.
        /// </summary>
        bool m_Discrete = false;
        int[] m_MatrixDim = null;
        INDEX_MODE m_Layout;
        ADDR_TYPE m_AddrType;


        public A2LTYPEDEF_MEASUREMENT()
        {
            // Resolution 1 and an all-ones bit mask match the DefaultValue attributes on
            // Resolution and BitMask, so an untouched node serializes without them.
            m_Resolution = 1;
            m_BitMask = UInt64.MaxValue;
            Type = A2LType.TYPEDEF_MEASUREMENT;
        }


        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                var indent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, indent, true, null, A2LNODE.escapeStr(Description));
                writeValue(wr, indent, null, DataType.ToString());
                writeValue(wr, indent, null, Conversion);
                // Resolution and accuracy share one output line, in the order the parser reads
                // them as consecutive tokens.
                writeValue(wr, indent, null, string.Format("{0} {1}", Resolution, A2LNODE.toDec(Accuracy)));

                // Emits the sorted limit pair, then the format, unit and byte-order keywords from
                // the base class.
                writeBaseValues(wr, indent);
                if (Layout != INDEX_MODE.NotSet)
                    write(wr, indent, false, A2LC_Layout, Layout.ToString());
                if (BitMask != UInt64.MaxValue)
                    write(wr, indent, false, A2LC_BitMask, A2LNODE.toHex(BitMask));
                // UInt64.MinValue is zero, which is the ErrorMask default.
                if (ErrorMask != UInt64.MinValue)
                    write(wr, indent, false, A2LC_ErrorMask, A2LNODE.toHex(ErrorMask));
                // Written as a bare keyword, because its presence alone carries the value.
                if (Discrete) write(wr, indent, false, null, A2LC_Discrete);
                if (MatrixDim != null)
                    writeMatrixDim(wr, major, minor, indent, MatrixDim);
                // DIRECT is the default address type and is left out.
                if (AddrType != ADDR_TYPE.DIRECT)
                    write(wr, indent, false, A2LC_ADDRESS_TYPE, AddrType.ToString());
            }
            catch (Exception e)
            {
                throw new WriterException(this, string.Empty, e);
            }
            finally
            {
                // Runs even when a write above fails.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }


        internal A2LTYPEDEF_MEASUREMENT(int startLine) : base(startLine)
        {
            // Repeats the public constructor's defaults, so a parsed node with no bit-mask keyword
            // still matches the writer's skip condition.
            m_Resolution = 1;
            m_BitMask = UInt64.MaxValue;
        }


        [ReadOnly(true)]
        [XmlAttribute]
        [Category ("Data")]
        public DATA_TYPE DataType
        {
            get { return m_DataType; }
            set { m_DataType = value; }
        }


        [XmlAttribute]
        [DefaultValue(1)]
        [Category ("Data")]
        public int Resolution
        {
            get { return m_Resolution; }
            set { m_Resolution = value; }
        }


        [XmlAttribute]
        [DefaultValue(0.0)]
        [Category ("Data")]
        public double Accuracy
        {
            get { return m_Accuracy; }
            set { m_Accuracy = value; }
        }


        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(UInt64), "0xFFFFFFFFFFFFFFFF")]
        [Category ("Data")]
        public UInt64 BitMask
        {
            get { return m_BitMask; }
            set { m_BitMask = value; }
        }


        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(UInt64), "0x0000000000000000")]
        [Category ("Data")]
        public UInt64 ErrorMask
        {
            get { return m_ErrorMask; }
            set { m_ErrorMask = value; }
        }


        [XmlAttribute]
        [DefaultValue(false)]
        [Category ("Data")]
        public bool Discrete
        {
            get { return m_Discrete; }
            set { m_Discrete = value; }
        }


        [Category ("Data")]
        public int[] MatrixDim
        {
            get { return m_MatrixDim; }
            set { m_MatrixDim = value; }
        }


        [XmlAttribute]
        [DefaultValue(INDEX_MODE.NotSet)]
        [Category("Data")]
        public INDEX_MODE Layout
        {
            get { return m_Layout; }
            set { m_Layout = value; }
        }


        [XmlAttribute]
        [DefaultValue(ADDR_TYPE.DIRECT)]
        [Category("Data")]
        public ADDR_TYPE AddrType
        {
            get { return m_AddrType; }
            set { m_AddrType = value; }
        }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);

            // The entries at startIndex and startIndex + 1 are left to the base parse.
            int i = startIndex + 2;
            DataType = parameterList[i++].parseEnum<DATA_TYPE>(parser, this, false);
            Conversion = parameterList[i++];
            Resolution = (int)parameterList[i++].parse2IntVal();
            Accuracy = parameterList[i++].parse2DoubleVal(false);
            // The limits are sorted into order: l = 255 and u = 0 give LowerLimit 0 and UpperLimit
            // 255. There are no extended limits on this type.
            double l = parameterList[i++].parse2DoubleVal(false);
            double u = parameterList[i++].parse2DoubleVal(false);
            LowerLimit = Math.Min(l, u);
            UpperLimit = Math.Max(l, u);

            while (i < parameterList.Count)
            {
                // Each keyword is read together with its value; an unlisted keyword consumes only
                // itself.
                switch (parameterList[i++])
                {
                    case A2LC_Format:
                        Format = parameterList[i++];
                        break;
                    case A2LC_PhysUnit:
                        PhysUnit = parameterList[i++];
                        break;
                    case A2LC_ByteOrder:
                        ByteOrder = parameterList[i++].parseEnum<BYTEORDER_TYPE>(parser, this, true);
                        break;
                    case A2LC_BitMask:
                        BitMask = (UInt64)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_ErrorMask:
                        ErrorMask = (UInt64)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_Discrete:
                        // Takes no value token, so i is not advanced again.
                        Discrete = true;
                        break;
                    case A2LC_Layout:
                        Layout = parameterList[i++].parseEnum<INDEX_MODE>(parser, this, false);
                        break;
                    case A2LC_ADDRESS_TYPE:
                        AddrType = parameterList[i++].parseEnum<ADDR_TYPE>(parser, this, false);
                        break;
                    case A2LC_MatrixDim:
                        // i is passed by reference, so parseIntArray decides where the loop
                        // resumes.
                        MatrixDim = A2LParser.parseIntArray(ref i, ref parameterList);
                        break;
                }
            }

            return true;
        }
    }

}
