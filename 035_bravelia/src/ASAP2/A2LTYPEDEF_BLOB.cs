/*
 * Models a blob typedef: a name and a description, a size, and an address type declared to default
 * to DIRECT. Parsing and writing mirror each other. The size is the first value after the base
 * fields. The address-type keyword is written only when its value differs from DIRECT.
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
    /// ASAP2 typedef blob
    /// </summary>
    public class A2LTYPEDEF_BLOB : A2LTYPEDEF
    {
        private uint size;
        /// <summary>
        /// Parsed from the address-type keyword when present; otherwise it keeps whatever value it
        /// already has.
        /// </summary>
        private ADDR_TYPE addrType;

        /// <summary>
        /// Constructor for A2LTYPEDEF_BLOB
        /// </summary>
        public A2LTYPEDEF_BLOB()
            : base()
        {
            this.Type = A2LType.TYPEDEF_BLOB;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // The order is description, then the writeBaseValues hook, then the size in hex.
                // This lets the structure subclass insert its fields ahead of the size.
                write(wr, indent, true, null, escapeStr(this.Description));
                this.writeBaseValues(wr, indent);
                writeValue(wr, indent, null, toHex(this.Size));
                // DIRECT is declared as the default, so it is left out of the output.
                if (this.AddrType != ADDR_TYPE.DIRECT)
                    write(wr, indent, false, A2LC_ADDRESS_TYPE, this.AddrType.ToString());
            }
            catch (System.Exception ex)
            { throw new WriterException(this, string.Empty, ex); }
            finally
            { base.writeNode(wr, major, minor, filteredNodes); }
        }

        internal A2LTYPEDEF_BLOB(int startLine) : base(startLine) { }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Size
        {
            get { return this.size; }
            set { this.size = value; }
        }
        
        [XmlAttribute]
        [DefaultValue(ADDR_TYPE.DIRECT),Category("Data")]
        public ADDR_TYPE AddrType
        {
            get { return this.addrType; }
            set { this.addrType = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // Skips the name and description slots already consumed by the base parser.
            int pos = startIndex + 2;
            this.Size = (uint)parameterList[pos++].parse2IntVal();
            // Remaining tokens are scanned as keywords. Unrecognised tokens are skipped one at a
            // time, and the address-type keyword also consumes the token after it as its value.
            while (pos < parameterList.Count)
            {
                switch (parameterList[pos++])
                {
                    case A2LC_ADDRESS_TYPE:
                        this.AddrType = parameterList[pos++].parseEnum<ADDR_TYPE>(parser, this);
                        break;
                }
            }
            return true;
        }
    }
}
