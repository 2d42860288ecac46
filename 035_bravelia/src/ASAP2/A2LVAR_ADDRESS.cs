/*
 * Holds the address list of a variant-coding variant address. Every parameter token is parsed as
 * an address and kept in order. writeNode writes each address back as a hex value in that same
 * order.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 Variant Coding variant address
    /// </summary>
    public sealed class A2LVAR_ADDRESS : A2LNODE
    {
        /// <summary>
        /// Null until the first address is parsed or assigned; while it is null, writeNode writes
        /// nothing for this list.
        /// </summary>
        private List<uint> addresses;
        
        /// <summary>
        /// Constructor for A2LVAR_ADDRESS
        /// </summary>
        public A2LVAR_ADDRESS()
            : base()
        {
            this.Type = A2LType.VAR_ADDRESS;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                if (this.Addresses != null)
                    for (int i = 0; i < this.Addresses.Count; i++)
                        writeValue(wr, indent, null, toHex(this.Addresses[i]));
            }
            catch (System.Exception ex)
            { throw new WriterException(this, string.Empty, ex); }
            finally
            { base.writeNode(wr, major, minor, filteredNodes); }
        }
        
        internal A2LVAR_ADDRESS(int startLine) : base(startLine) { }

        [Category("Data")]
        public List<uint> Addresses
        {
            get { return this.addresses; }
            set { this.addresses = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Starts at startIndex because there is no name slot; every remaining token is an
            // address.
            int pos = startIndex;
            while (pos < parameterList.Count)
                (this.Addresses ?? (this.Addresses = new List<uint>())).Add((uint)parameterList[pos++].parse2IntVal());
            return true;
        }
    }
}
