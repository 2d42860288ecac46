/*
 * Models an ASAP2 unit: a name, description, display string and unit type, plus an optional
 * referenced unit name, a two-number conversion and seven SI exponents. parseParameterList reads
 * the four fixed fields in order and then scans for optional keyword blocks. writeNode emits the
 * same fields in the same order and skips any optional block that is unset, so a parsed unit is
 * written back in the same shape. Unlike the typedefs, this class parses its own name and
 * description.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 unit
    /// </summary>
    public sealed class A2LUNIT : A2LNAMEDNODE, IA2LDescription
    {
        private string description;
        /// <summary>
        /// Backing field for Display.
        /// </summary>
        private string output; 
        private UNIT_TYPE unitType;
        private string refUnit;
        /// <summary>
        /// Null when absent; when set it must hold at least two entries, because writeNode reads
        /// indexes 0 and 1.
        /// </summary>
        private double[] unitConversion;
        /// <summary>
        /// Null when absent; when set it must hold at least seven entries, because writeNode reads
        /// indexes 0 to 6.
        /// </summary>
        private int[] siExponents;

        /// <summary>
        /// Constructor for A2LUNIT
        /// </summary>
        public A2LUNIT()
            : base()
        {
            this.Type = A2LType.UNIT;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // Only the description goes through escapeStr; Display is written exactly as
                // stored.
                write(wr, indent, true, null, escapeStr(this.Description));
                write(wr, indent, true, null, this.Display);
                // The unit type is written as its enum name, which parseEnum reads back on load.
                writeValue(wr, indent, null, this.UnitType.ToString());                
                if (!string.IsNullOrEmpty(this.RefUnit))
                    writeValue(wr, indent, A2LC_RefUnit, this.RefUnit);
                // Example: {1.0, 0.0} is written as the conversion keyword followed by toDec(1.0),
                // a space and toDec(0.0).
                if (this.UnitConversion != null)
                    writeValue(wr, indent, A2LC_UnitConv, toDec(this.UnitConversion[0]) + " " + toDec(this.UnitConversion[1]));
                if (this.SIExponents != null)
                    writeValue(wr, indent, A2LC_SIExponents, string.Format("{0} {1} {2} {3} {4} {5} {6}",
                        this.SIExponents[0], this.SIExponents[1], this.SIExponents[2], this.SIExponents[3],
                        this.SIExponents[4], this.SIExponents[5], this.SIExponents[6]));

            }
            catch (System.Exception ex)
            { throw new WriterException(this, string.Empty, ex); }
            finally
            { base.writeNode(wr, major, minor, filteredNodes); }
        }

        internal A2LUNIT(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor)), Category("Data")]
        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public string Display
        {
            get { return this.output; }
            set { this.output = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public UNIT_TYPE UnitType
        {
            get { return this.unitType; }
            set { this.unitType = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCUnitRef))]
        public string RefUnit
        {
            get { return this.refUnit; }
            set { this.refUnit = value; }
        }

        [Category("Data")]
        public double[] UnitConversion
        {
            get { return this.unitConversion; }
            set { this.unitConversion = value; }
        }

        [Category("Data")]
        public int[] SIExponents
        {
            get { return this.siExponents; }
            set { this.siExponents = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pos = startIndex;
            this.Name = parameterList[pos++];
            this.Description = parameterList[pos++].unescapeStr();
            this.Display = parameterList[pos++];
            // The four fixed positions must all be present; a shorter list throws on indexing.
            this.UnitType = parameterList[pos++].parseEnum<UNIT_TYPE>(parser, this);
            while (pos < parameterList.Count)
            {
                // Tokens that match none of the three keywords are skipped one at a time.
                switch (parameterList[pos++])
                {
                    case A2LC_RefUnit: this.RefUnit = parameterList[pos++]; break;
                    // C# evaluates array initializer elements left to right, so the first token
                    // after the keyword lands in index 0.
                    case A2LC_UnitConv: this.UnitConversion = new double[] { parameterList[pos++].parse2DoubleVal(), parameterList[pos++].parse2DoubleVal() }; break;
                    // Consumes exactly seven tokens, each cast to int, filling indexes 0 to 6 in
                    // order.
                    case A2LC_SIExponents: this.SIExponents = new int[] { (int)parameterList[pos++].parse2IntVal(), (int)parameterList[pos++].parse2IntVal(), (int)parameterList[pos++].parse2IntVal(), (int)parameterList[pos++].parse2IntVal(), (int)parameterList[pos++].parse2IntVal(), (int)parameterList[pos++].parse2IntVal(), (int)parameterList[pos++].parse2IntVal() }; break;
                }
            }
            return true;
        }

        /// <summary>
        /// Get concatenated Description and Annotation text
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Feeds this unit's Description into the shared helper, the same way the typedefs and
            // criteria do.
            return getDescriptionAndAnnotation(this.Description, addUserObjects, maxLines);
        }
    }
}
