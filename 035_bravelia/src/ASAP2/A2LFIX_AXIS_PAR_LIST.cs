/*
 * Holds a fixed axis as an ordered list of double values. parseParameterList appends every token
 * from startIndex to the end of the list as a number. writeNode writes each value with toDec in
 * the same order.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LFIX_AXIS_PAR_LIST : A2LNODE
    {
        public A2LFIX_AXIS_PAR_LIST()
            : base()
        {
            // Every constructor creates Values and the setter is private, so parsing appends to
            // this list rather than replacing it.
            Values = new List<double>();
            Type = A2LType.FIX_AXIS_PAR_LIST;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                foreach (double d in this.Values)
                {
                    writeValue(wr, indent, null, toDec(d));
                }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LFIX_AXIS_PAR_LIST(int startLine) : base(startLine) { Values = new List<double>(); }

        /// <summary>
        /// List of values of the distribution.
        /// </summary>
        [Category(Constants.CATData)]
        public List<double> Values { get; private set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            while (offset < parameterList.Count)
            {
                // If there are no tokens after startIndex, the list stays empty and writeNode
                // writes no values.
                Values.Add(parameterList[offset++].parse2DoubleVal(false));
            }
            return true;
        }
    }
}
