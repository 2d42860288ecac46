/*
 * Holds a named user-rights entry with a single read-only flag. parseParameterList takes the first
 * token as the name. It sets ReadOnly when any later token equals A2LC_ReadOnly. writeNode writes
 * that keyword only when the flag is set.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.ASAP2.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LUSER_RIGHTS : A2LNAMEDNODE
    {
        public A2LUSER_RIGHTS() : base() { Type = A2LType.USER_RIGHTS; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // A false flag writes nothing, so reading the output back again gives false.
                if (this.ReadOnly)
                    writeValue(wr, indent, null, A2LNODE.A2LC_ReadOnly);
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

        internal A2LUSER_RIGHTS(int startLine) : base(startLine) { }

        /// <summary>
        /// Keyword marking a user group that is allowed to read only but not write to an assigned function.
        /// </summary>
        [Category(bravelia.Helpers.Constants.CATData)]
        public bool ReadOnly { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            base.Name = parameterList[offset++];
            while (offset < parameterList.Count)
            {
                // All other tokens are skipped. Parsing only ever sets the flag and never clears
                // it, so a repeated keyword has no further effect.
                if (parameterList[offset++] == A2LC_ReadOnly)
                {
                    ReadOnly = true;
                }
            }
            return true;
        }
    }
}
