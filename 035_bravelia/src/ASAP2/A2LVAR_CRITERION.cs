/*
 * Models a variant-coding criterion: a name, a description, an optional measurement and selection
 * characteristic given by name, and a list of value names. The names are stored as strings and
 * resolved lazily against the project's measurement and characteristic dictionaries. Setting a
 * name clears the cached object, so the next read looks it up again. The parser treats the two
 * keywords as key/value pairs and every other token as a criterion value. writeNode emits the
 * description, then the keyword pairs, then the values.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 Variant Coding criterion
    /// </summary>
    public sealed class A2LVAR_CRITERION : A2LNAMEDNODE, IA2LDescription
    {
        private string varMeasurement;
        private string varSelectionCharacteristic;
        /// <summary>
        /// Cache for VarMeasurement, filled on the first successful read of RefVarMeasurement.
        /// </summary>
        private A2LMEASUREMENT refVarMeasurement;
        /// <summary>
        /// Typed as A2LRECORD_LAYOUT_REF because it is the out argument of CharDict.TryGetValue,
        /// which needs the dictionary's exact value type.
        /// </summary>
        private A2LRECORD_LAYOUT_REF refVarSelectionCharacteristic;
        private string description;
        private List<string> criterionValues;

        /// <summary>
        /// Constructor for A2LVAR_CRITERION
        /// </summary>
        public A2LVAR_CRITERION()
            : base()
        {
            this.Type = A2LType.VAR_CRITERION;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // A null or empty description is written as an empty string instead of being
                // passed to escapeStr.
                write(wr, indent, true, null, string.IsNullOrEmpty(this.Description) ? string.Empty : escapeStr(this.Description));
                if (!string.IsNullOrEmpty(this.VarMeasurement))
                    writeValue(wr, indent, A2LC_VAR_MEASUREMENT, this.VarMeasurement);
                if (!string.IsNullOrEmpty(this.VarSelectionCharacteristic))
                    writeValue(wr, indent, A2LC_VAR_SELECTION_CHARACTERISTIC, this.VarSelectionCharacteristic);
                // Values go through writeReferences together with filteredNodes, unlike the plain
                // writeValue loops in the other variant-coding nodes.
                writeReferences(wr, indent, this.CriterionValues, filteredNodes);
            }
            catch (System.Exception ex)
            { throw new WriterException(this, string.Empty, ex); }
            finally
            { base.writeNode(wr, major, minor, filteredNodes); }
        }

        internal A2LVAR_CRITERION(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor)), Category("Data")]
        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }

        [Category("Data")]
        public List<string> CriterionValues
        {
            get { return this.criterionValues; }
            set { this.criterionValues = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public string VarMeasurement
        {
            get { return this.varMeasurement; }
            // Clearing the cache forces RefVarMeasurement to look up the new name on its next
            // read.
            set { this.varMeasurement = value; this.refVarMeasurement = null; }
        }

        [Category("Data")]
        [XmlAttribute()]
        public string VarSelectionCharacteristic
        {
            get { return this.varSelectionCharacteristic; }
            set { this.varSelectionCharacteristic = value; this.refVarSelectionCharacteristic = null; }
        }

        [Category("Data")]
        [ReadOnly(true), XmlIgnore]
        public A2LMEASUREMENT RefVarMeasurement
        {
            get
            {
                // A failed lookup leaves the cache null, so each later read tries again. A null or
                // empty name returns null without touching the project. A set name requires an
                // A2LPROJECT ancestor.
                if (this.refVarMeasurement == null && !string.IsNullOrEmpty(this.varMeasurement))
                    this.getParent<A2LPROJECT>().MeasDict.TryGetValue(this.varMeasurement, out this.refVarMeasurement);
                return this.refVarMeasurement;
            }
        }

        [ReadOnly(true)]
        [Category("Data")]
        [XmlIgnore]
        public A2LCHARACTERISTIC RefVarSelectionCharacteristic
        {
            get
            {
                if (this.refVarSelectionCharacteristic == null && !string.IsNullOrEmpty(this.varSelectionCharacteristic))
                    this.getParent<A2LPROJECT>().CharDict.TryGetValue(this.varSelectionCharacteristic, out this.refVarSelectionCharacteristic);
                // The found entry must be an A2LCHARACTERISTIC for this cast; any other
                // A2LRECORD_LAYOUT_REF under the same name would make it throw.
                return (A2LCHARACTERISTIC)this.refVarSelectionCharacteristic;
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pos = startIndex;
            this.Name = parameterList[pos++];
            this.Description = parameterList[pos++].unescapeStr();
            while (pos < parameterList.Count)
            {
                // Peeks without advancing. Keyword cases step onto the value with ++pos, read it,
                // then step past it; the default case consumes one token. Example: name, desc,
                // A2LC_VAR_MEASUREMENT, m1, v1, v2 sets VarMeasurement to m1 and CriterionValues
                // to v1 and v2.
                switch (parameterList[pos])
                {
                    // A keyword given again overwrites the earlier name. A keyword as the last
                    // token throws when reading the value after it.
                    case A2LC_VAR_MEASUREMENT: this.VarMeasurement = parameterList[++pos]; pos++; break;
                    case A2LC_VAR_SELECTION_CHARACTERISTIC: this.VarSelectionCharacteristic = parameterList[++pos]; pos++; break;
                    default:
                        // Created on the first value, so a criterion with no values keeps a null
                        // list.
                        if (this.CriterionValues == null) this.CriterionValues = new List<string>();
                        this.CriterionValues.Add(parameterList[pos++]);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Get concatenated Description and Annotation text
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(this.Description, addUserObjects, maxLines);
        }
    }
}
