/*
 * Abstract base for type definitions that carry a conversion reference, a physical unit, a byte
 * order, a format and a lower/upper limit pair. Its writeBaseValues forms the shared tail of a
 * derived node's output: the limit pair as one positional value, then what the next base class
 * writes, then the optional format, unit and byte-order keywords. Derived classes fill these
 * properties while parsing, and call writeBaseValues after writing their own positional values.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    // DATA TYPES - CONVERSION / LIMIT / FORMAT
    public abstract class A2LTYPEDEF_CONVERSION_REF : A2LTYPEDEF
    {
        string m_Conversion;
        string m_PhysUnit;
        BYTEORDER_TYPE m_ByteOrder;
        /// <summary>
        /// Both limits stay 0.0 until a derived parser or caller sets them.
        /// </summary>
        double m_LowerLimit;
        double m_UpperLimit;
        string m_Format;


        protected A2LTYPEDEF_CONVERSION_REF()
        { }


        protected internal override void writeBaseValues(StreamWriter wr, string indent)
        {
            // Lower and upper are written on one line, separated by a space; this is the pair the
            // derived parsers read as two consecutive tokens.
            writeValue(wr, indent, null, A2LNODE.toDec(LowerLimit) + " " + A2LNODE.toDec(UpperLimit));

            base.writeBaseValues(wr, indent);
            // Optional entries are skipped when empty or NotSet, so a node parsed without them
            // writes none back.
            if (!string.IsNullOrEmpty(Format))
                write(wr, indent, true, A2LC_Format, Format);
            if (!string.IsNullOrEmpty(PhysUnit))
                write(wr, indent, true, A2LC_PhysUnit, PhysUnit);
            if (ByteOrder != BYTEORDER_TYPE.NotSet)
                write(wr, indent, false, A2LC_ByteOrder, ByteOrder.ToString());
        }


        protected A2LTYPEDEF_CONVERSION_REF(int startLine) : base(startLine)
        { }




        [XmlAttribute]
        [TypeConverter(typeof(Helpers.TCConversionRef))]
        [Category ("Data")]
        public string Conversion
        {
            get { return m_Conversion; }
            set { m_Conversion = value; }
        }


        [XmlAttribute]
        [TypeConverter(typeof(Helpers.TCUnitRef))]
        [Category ("Data")]
        public string PhysUnit
        {
            get { return m_PhysUnit; }
            set { m_PhysUnit = value; }
        }


        [XmlAttribute]
        [TypeConverter(typeof(TCByteOrderWithNotSet))]
        [Category("Data")]
        public BYTEORDER_TYPE ByteOrder
        {
            get { return m_ByteOrder; }
            set { m_ByteOrder = value; }
        }


        [XmlAttribute]
        [Category("Data.Limit")]
        public double LowerLimit
        {
            get { return m_LowerLimit; }
            set { m_LowerLimit = value; }
        }


        [XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimit
        {
            get { return m_UpperLimit; }
            set { m_UpperLimit = value; }
        }


        [XmlAttribute]
        [TypeConverter(typeof(Helpers.TCFormatRef))]
        [Category ("Data")]
        public string Format
        {
            get { return m_Format; }
            set { m_Format = value; }
        }
    }
}
