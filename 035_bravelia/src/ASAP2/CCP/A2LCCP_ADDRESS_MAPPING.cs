using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
	/// <summary>
	/// A2L CCP address mapping
	/// </summary>
	public sealed class A2LCCP_ADDRESS_MAPPING : A2LCCP_NAMEDNODE
	{
        /// <summary>
        /// A2LCCP_ADDRESS_MAPPING instance
        /// </summary>
        public A2LCCP_ADDRESS_MAPPING()
        {
            Type = A2LType.ADDRESS_MAPPING;
        }

        /// <summary>
        /// Write A2LCCP_ADDRESS_MAPPING to file
        /// </summary>
        /// <param name="wr"></param>
        /// <param name="filteredNodes"></param>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
                // The three values go out in the order parseParameters reads them, so a written
                // block parses back into the same fields.
                wr.Write(" " + toHex(BaseAddress) + " " + toHex(MapAddress) + " " + toHex(Length) + " ");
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
		/// A2LCCP_ADDRESS_MAPPING instance
		/// </summary>
		internal A2LCCP_ADDRESS_MAPPING(A2LNODE parent, int startLine, int endLine, A2LType subType) : 
            base(parent, startLine, endLine, subType) { }

        #region Properties
        /// <summary>
        /// Gets/Sets the address.
        /// </summary>
        [XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
        public uint BaseAddress { get; set; }

        /// <summary>
        /// Gets/Sets value to identify the mapping start destination.
        /// </summary>
        [XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
        public uint MapAddress { get; set; }

        /// <summary>
        /// Gets/Sets value to identify the mapping length.
        /// </summary>
        [XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Length { get; set; }
        #endregion

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Exactly three entries are read from startIndex, with no bounds check. A shorter list
            // makes the List indexer throw, and any entries after the third are ignored.
            BaseAddress = (uint)parameterList[i++].parse2IntVal();
            MapAddress = (uint)parameterList[i++].parse2IntVal();
            Length = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
