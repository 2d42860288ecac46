/*
 * Represents a variant-coding characteristic: a name followed by a list of criterion names. The
 * parser takes the first token as the name and every further token as a criterion entry. writeNode
 * writes those entries back in list order, one writeValue call each.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 Variant Coding characteristic
    /// </summary>
    public sealed class A2LVAR_CHARACTERISTIC : A2LNAMEDNODE
    {
        /// <summary>
        /// Stays null when no tokens follow the name.
        /// </summary>
        private List<string> criterionValues;

        /// <summary>
        /// Constructor for A2LVAR_CHARACTERISTIC
        /// </summary>
        public A2LVAR_CHARACTERISTIC()
            : base()
        {
            this.Type = A2LType.VAR_CHARACTERISTIC;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // A null list writes nothing, so a name-only characteristic round-trips with no
                // entries.
                if (this.CriterionValues != null)
                    for (int i = 0; i < this.CriterionValues.Count; i++)
                        writeValue(wr, indent, null, this.CriterionValues[i]);
            }
            catch (System.Exception ex)
            { throw new WriterException(this, string.Empty, ex); }
            finally
            { base.writeNode(wr, major, minor, filteredNodes); }
        }

        internal A2LVAR_CHARACTERISTIC(int startLine) : base(startLine) { }

        [Category("Data")]
        public List<string> CriterionValues
        {
            get { return this.criterionValues; }
            set { this.criterionValues = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pos = startIndex;
            this.Name = parameterList[pos++];
            while (pos < parameterList.Count)
                (this.CriterionValues ?? (this.CriterionValues = new List<string>())).Add(parameterList[pos++]);
            return true;
        }
    }
}
