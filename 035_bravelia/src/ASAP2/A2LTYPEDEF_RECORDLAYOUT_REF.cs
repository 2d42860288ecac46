/*
 * Abstract base that adds a record layout reference, a max-diff value, extended limits and a step
 * size on top of the conversion-reference base. Its writeBaseValues first writes everything the
 * conversion-reference base writes. It then adds the extended limits and the step size only when
 * they carry information. Extended limits are written when they differ from the normal limit pair,
 * and the step size when it is not NaN.
 */
using bravelia.ASAP2;
using bravelia.Helpers;

using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    // DATA TYPES - CONVERSION / LIMIT / FORMAT/ RECORDLAYOUT / MAXDIFF / STEP SIZE
    public abstract class A2LTYPEDEF_RECORDLAYOUT_REF : A2LTYPEDEF_CONVERSION_REF
    {
        string m_RecordLayout;
        double m_MaxDiff;
        /// <summary>
        /// Defaults to 0.0, like the normal limits, so a node whose limits were never set writes no
        /// extended limits.
        /// </summary>
        double m_LowerLimitEx;
        double m_UpperLimitEx;
        /// <summary>
        /// NaN marks an absent step size; any number, zero included, is written.
        /// </summary>
        double m_StepSize = double.NaN;


        protected A2LTYPEDEF_RECORDLAYOUT_REF()
        { }


        protected internal override void writeBaseValues(StreamWriter wr, string indent)
        {
            base.writeBaseValues(wr, indent);
            // One differing bound is enough to write both extended bounds. A derived parser that
            // copies the normal limits into the extended ones keeps this line out of the output.
            if (LowerLimitEx != LowerLimit || UpperLimit != UpperLimitEx)
                writeValue(wr, indent, null, "EXTENDED_LIMITS " + A2LNODE.toDec(LowerLimitEx) + " " + A2LNODE.toDec(UpperLimitEx));
            if (!double.IsNaN(StepSize))
                writeValue(wr, indent, A2LC_StepSize, A2LNODE.toDec(StepSize));
        }


        protected A2LTYPEDEF_RECORDLAYOUT_REF(int startLine) : base(startLine)
        { }

        
        [XmlAttribute]
        [Category ("Data")]
        public string RecordLayout
        {
            get { return m_RecordLayout; }
            set { m_RecordLayout = value; }
        }


        [XmlAttribute]
        [Category ("Data")]
        public double MaxDiff
        {
            get { return m_MaxDiff; }
            set { m_MaxDiff = value; }
        }


        [XmlAttribute]
        [Category("Data.Limit")]
        public double LowerLimitEx
        {
            get { return m_LowerLimitEx; }
            set { m_LowerLimitEx = value; }
        }


        [XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimitEx
        {
            get { return m_UpperLimitEx; }
            set { m_UpperLimitEx = value; }
        }


        [XmlAttribute]
        [Category("Data")]
        public double StepSize
        {
            get { return m_StepSize; }
            set { m_StepSize = value; }
        }
    }
}
