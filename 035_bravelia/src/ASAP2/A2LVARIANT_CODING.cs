/*
 * Holds variant coding settings: a separator string and a naming convention. parseParameterList
 * scans the tokens for the A2LC_VAR_SEPARATOR and A2LC_VAR_NAMING keywords and takes the token
 * after each as its value. writeNode writes each setting back only when it is set.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

using bravelia.ASAP2.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LVARIANT_CODING : A2LNODE
    {
        public A2LVARIANT_CODING() : base() { Type = A2LType.VARIANT_CODING; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // A null or empty separator counts as absent and is not written.
                if (!string.IsNullOrEmpty(this.VAR_SEPARATOR))
                    write(wr, indent, true, A2LC_VAR_SEPARATOR, VAR_SEPARATOR);
                // VarNamingType.NotSet counts as absent, so a node parsed without the naming
                // keyword writes none.
                if (this.VAR_NAMING != VarNamingType.NotSet)
                    writeValue(wr, indent, A2LC_VAR_NAMING, this.VAR_NAMING.ToString());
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

        internal A2LVARIANT_CODING(int startLine) : base(startLine) { }

        /// <summary>
        /// Separator used to build the names of the variants.
        /// </summary>
        public string VAR_SEPARATOR { get; set; }
        /// <summary>
        /// Naming convention of the variant identifiers.
        /// </summary>
        public VarNamingType VAR_NAMING { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            while (offset < parameterList.Count)
            {
                // Tokens that match neither keyword are consumed and ignored. If a keyword appears
                // twice, the later value overwrites the earlier one.
                switch (parameterList[offset++])
                {
                    case A2LC_VAR_SEPARATOR:
                        // The value is read without checking the list length, so each keyword must
                        // be followed by a token.
                        VAR_SEPARATOR = parameterList[offset++];
                        break;
                    case A2LC_VAR_NAMING:
                        VAR_NAMING = parameterList[offset++].parseEnum<VarNamingType>(parser, this, false);
                        break;
                }
            }
            return true;
        }

    }
}
