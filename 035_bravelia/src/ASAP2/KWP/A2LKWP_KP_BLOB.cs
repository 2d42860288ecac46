using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
	/// <summary>
	/// A2L KWP2000 calibration data BLOB
	/// </summary>
	public sealed class A2LKWP_KP_BLOB : A2LKWP_NAMEDNODE
	{
        /// <summary>
        /// A2LKWP_KP_BLOB instance
        /// </summary>
        public A2LKWP_KP_BLOB()
        {
            Type = A2LType.KP_BLOB;
        }

        #region Methods
        /// <summary>
        /// Write A2LKWP_KP_BLOB to file
        /// </summary>
        /// <param name="wr"></param>
        /// <param name="filteredNodes"></param>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
                // Only Address is written in hex. Location goes out as its enum name and Size as a
                // plain number, in the order parseParameters reads them back.
                wr.Write($" {toHex(Address)} {Location} {Size} ");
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
		/// A2LKWP_KP_BLOB instance
		/// </summary>
		internal A2LKWP_KP_BLOB(A2LNODE parent, int startLine, int endLine, A2LType subType) :
            base(parent, startLine, endLine, subType) { }
        #endregion

        #region Properties
        /// <summary>
        /// Gets/Sets the address of the flash memory location used to store a blob of calibration data.
        /// </summary>
        [XmlAttribute, TypeConverter(typeof(TCHexType)), Category("Data")]
        public uint Address { get; set; }

        /// <summary>
        /// Gets/Sets the location of the flash memory.
        /// </summary>
        [XmlAttribute, Category("Data")]
        public AddressLocation Location { get; set; }

        /// <summary>
        /// Gets/Sets value to identify the data size (in bytes).
        /// </summary>
        [XmlAttribute, Category("Data")]
        public uint Size { get; set; }
        #endregion

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Address = (uint)parameterList[i++].parse2IntVal();
            // The middle entry must be an AddressLocation name rather than a number, so its
            // position between the two numeric values has to match the write order.
            Location = parameterList[i++].parseEnum<AddressLocation>(parser, this, false);
            Size = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
