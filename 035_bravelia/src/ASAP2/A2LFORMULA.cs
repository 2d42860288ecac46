/*
 * Holds a conversion formula string and an optional inverse formula. parseParameterList reads the
 * formula from the first token. If more tokens follow, it skips one token and takes the next as
 * the inverse. writeNode writes each string only when it is neither null nor empty, and prefixes
 * the inverse with A2LC_FormulaInv.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.ASAP2.Helpers;


namespace bravelia.ASAP2
{
    public class A2LFORMULA : A2LNODE
    {
        public A2LFORMULA() : base() { Type = A2LType.FORMULA; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                if (!String.IsNullOrEmpty(Formula)) write(wr, indent, true, null, Formula);
                if (!String.IsNullOrEmpty(FormulaInv)) write(wr, indent, true, A2LC_FormulaInv, FormulaInv);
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

        internal A2LFORMULA(int startLine) : base(startLine) { }
        /// <summary>
        /// Builds a complete single-line formula node without parsing. EndLine is set to startLine,
        /// and Type is set here because this constructor does not go through the public one.
        /// </summary>
        internal A2LFORMULA(int startLine, string formula) : base(startLine) { this.EndLine = startLine; this.Type = A2LType.FORMULA; this.Formula = formula; }

        /// <summary>
        /// String describing the conversion formula.
        /// </summary>
        [Category(bravelia.Helpers.Constants.CATData)]
        public string Formula { get; set; }
        /// <summary>
        /// Attribute StringSymbol describing the inverse conversion formula.
        /// </summary>
        [Category(bravelia.Helpers.Constants.CATData)]
        public string FormulaInv { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            this.Formula = parameterList[offset++];
            // When any token follows the formula, two are expected: the skipped one and the
            // inverse formula itself.
            if (parameterList.Count > offset)
            {
                ++offset;
                this.FormulaInv = parameterList[offset++];
            }
            return true;
        }
    }
}
