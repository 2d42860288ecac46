/*
 * Extends the blob typedef with a consistent-exchange flag and an optional symbol type link. Both
 * are emitted through the writeBaseValues hook, so they are written after the description and
 * before the size. The children of this node are what A2LTYPEDEF.getRefNodes scans as structure
 * components.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 typedef structure
    /// </summary>
    public sealed class A2LTYPEDEF_STRUCTURE : A2LTYPEDEF_BLOB
    {
        private bool consistentExchange;
        private string symbolTypeLink;

        /// <summary>
        /// Constructor for A2LTYPEDEF_STRUCTURE
        /// </summary>
        public A2LTYPEDEF_STRUCTURE()
            : base()
        {
            this.Type = A2LType.TYPEDEF_STRUCTURE;
        }

        protected internal override void writeBaseValues(StreamWriter wr, string indent)
        {
            base.writeBaseValues(wr, indent);
            // The flag is a bare keyword with no value; false writes nothing.
            if (this.ConsistentExchange)
                write(wr, indent, false, null, A2LC_CONSISTENT_EXCHANGE);
            // A null or empty link is left out entirely.
            if (!string.IsNullOrEmpty(this.SymbolTypeLink))
                write(wr, indent, false, A2LC_SymbolTypeLink, this.SymbolTypeLink);
        }

        internal A2LTYPEDEF_STRUCTURE(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(false)]
        public bool ConsistentExchange
        {
            get { return this.consistentExchange; }
            set { this.consistentExchange = value; }
        }
        
        [XmlAttribute]
        [Category("Data.Link")]
        public string SymbolTypeLink
        {
            get { return this.symbolTypeLink; }
            set { this.symbolTypeLink = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // The blob parser runs first and reads the size and any address type. Its keyword loop
            // skips the two keywords handled here.
            base.parseParameterList(parser, ref parameterList, startIndex);
            // Restarts at startIndex + 2, so the size token is visited again; it matches no
            // keyword and is skipped. The blob's address-type keyword is skipped the same way.
            int pos = startIndex + 2;
            while (pos < parameterList.Count)
            {
                switch (parameterList[pos++])
                {
                    case A2LC_CONSISTENT_EXCHANGE: this.ConsistentExchange = true; break;
                    // The link consumes the next token as its value, while the exchange flag
                    // consumes only itself.
                    case A2LC_SymbolTypeLink: this.SymbolTypeLink = parameterList[pos++]; break;
                }
            }
            return true;
        }
    }
}
