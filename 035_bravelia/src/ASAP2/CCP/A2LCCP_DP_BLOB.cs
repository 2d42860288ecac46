using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// A2L CCP defined program data BLOB
    /// </summary>
    public class A2LCCP_DP_BLOB : A2LCCP_NAMEDNODE
    {
        /// <summary>
        /// A2LCCP_DP_BLOB instance
        /// </summary>
        public A2LCCP_DP_BLOB()
        {
            Type = A2LType.DP_BLOB;
        }

        public A2LCCP_DP_BLOB(A2LCCP_DP_BLOB node, A2LNODE parent) : base(node, parent)
        {
            // base(node, parent) runs first and copies SubType. The three block values are copied
            // here.
            Address = node.Address;
            AddressExt = node.AddressExt;
            Size = node.Size;
        }

        #region Methods
        /// <summary>
        /// Write A2LCCP_DP_BLOB to file
        /// </summary>
        /// <param name="wr"></param>
        /// <param name="filteredNodes"></param>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
                // AddressExt is written first, then Address and Size. This matches the read order
                // in parseParameters, so a written block parses back into the same values.
                wr.Write(" " + toHex(AddressExt) + " " + toHex(Address) + " " + toHex(Size) + " ");
			}
			catch (Exception ex)
			{
				throw new WriterException(this, string.Empty, ex);
			}
			finally
			{
				// This runs in finally, so the base part is written even when the line above
				// throws. An exception thrown here replaces the WriterException.
				base.writeNode(wr, major, minor, filteredNodes);
			}
		}

        /// <summary>
        /// A2LCCP_DP_BLOB instance
        /// </summary>
        internal A2LCCP_DP_BLOB(A2LNODE parent, int startLine, int endLine, A2LType subType) :
            base(parent, startLine, endLine, subType) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets/Sets value to identify the address extension.
        /// </summary>
        [XmlAttribute, DefaultValue((ushort)0x0000), TypeConverter(typeof(TCHexType)), Category("Data")]
        public ushort AddressExt { get; set; }

        /// <summary>
        /// Gets/Sets the offset to segment/page base pointer.
        /// </summary>
        [XmlAttribute,TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Address { get; set; }

        /// <summary>
        /// Gets/Sets value to identify the data size.
        /// </summary>
        [XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Size { get; set; }
        #endregion

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Three entries are read from startIndex, with no bounds check. A shorter list makes
            // the List indexer throw. AddressExt is narrowed to ushort.
            AddressExt = (ushort)parameterList[i++].parse2IntVal();
            Address = (uint)parameterList[i++].parse2IntVal();
            Size = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
