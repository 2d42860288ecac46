using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
	/// <summary>
	/// A2L KWP2000 defined program data BLOB
	/// </summary>
	public sealed class A2LKWP_DP_BLOB : A2LKWP_NAMEDNODE
	{
        /// <summary>
        /// A2LKWP_DP_BLOB instance
        /// </summary>
        public A2LKWP_DP_BLOB()
        {
            Type = A2LType.DP_BLOB;
        }

        #region Methods
        /// <summary>
        /// Write A2LKWP_DP_BLOB to file
        /// </summary>
        /// <param name="wr"></param>
        /// <param name="filteredNodes"></param>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
                // Address comes before Length, matching the read order in parseParameters, so a
                // written block parses back into the same fields.
                wr.Write(" " + toHex(Address) + " " + toHex(Length) + " ");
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
		/// A2LKWP_DP_BLOB instance
		/// </summary>
		internal A2LKWP_DP_BLOB(A2LNODE parent, int startLine, int endLine, A2LType subType) : 
            base(parent, startLine, endLine, subType) { }
        #endregion

        #region Properties
        /// <summary>
        /// Gets/Sets the address.
        /// </summary>
        [XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Address { get; set; }

        /// <summary>
        /// Gets/Sets value to identify the data size.
        /// </summary>
        [XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Length { get; set; }
        #endregion

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Two entries are read from startIndex, with no bounds check. A shorter list makes the
            // List indexer throw.
            Address = (uint)parameterList[i++].parse2IntVal();
            Length = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
