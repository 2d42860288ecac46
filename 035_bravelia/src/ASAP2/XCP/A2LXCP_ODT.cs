using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms.Design;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// Specifies the properties of an A2L XCP node.
    /// </summary>
    public sealed class A2LXCP_ODT : A2LXCP_NODE
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_ODT"/> class.
        /// </summary>
        public A2LXCP_ODT()
        {
            // Both constructors create the list, so a new node can write and parse without a null
            // list.
            ODTEntries = new List<ODT_ENTRY>();
            Type = A2LType.ODT;
        }

        /// <summary>
        /// <see cref="A2LNODE.writeToA2L(StreamWriter, int, int, HashSet{string})"/>
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, tab, null, ODTNo.ToString());
            if (ODTEntries?.Count > 0)
            {
                foreach (var item in ODTEntries)
                {
                    // Each entry is one ODT_ENTRY line. The entry number is in decimal, followed
                    // by address, extension, size and bit offset as 0x-prefixed hex, in the order
                    // the parser reads them.
                    write(wr, tab, false, A2LC_ODT_ENTRY, $"{item.OdtEntryNo} 0x{item.Address:X} 0x{item.AddressExtension:X} 0x{item.Size:X} 0x{item.BitOffset:X}");
                }
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LXCP_ODT"/> class.
        /// </summary>
        internal A2LXCP_ODT(int startLine) : base(startLine)
        {
            ODTEntries = new List<ODT_ENTRY>();
        }

        /// <summary>
        /// A unique ODT number within a DAQ list: UBYTE [0-DAQ_, ODT_ENTRIES_COUNT-1] (Granule size = 1 only).
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        public byte ODTNo { get; set; }

        /// <summary>
        /// List of ODT entries (Optional - only List of one single parameter possible on CAN).
        /// </summary>
        [Category("Data")]
        public List<ODT_ENTRY> ODTEntries { get; set; }

        /// <summary>
        /// <see cref="A2LNODE.parseNode(A2LParser, ref List{string}, int)"/>
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            ODTNo = (byte)parameterList[idx++].parse2IntVal();
            // An ODT_ENTRY keyword needs five value tokens after it, so scanning stops once fewer
            // than six tokens remain. With 8 tokens and the keyword at index 2, values are read
            // from indexes 3 to 7. Shorter trailing runs are never examined.
            while (idx < parameterList.Count - 5)
            {
                switch (parameterList[idx++])
                {
                    case A2LC_ODT_ENTRY:
                        // The public setter can replace the list with null, so it is recreated
                        // here.
                        if (ODTEntries == null)
                            ODTEntries = new List<ODT_ENTRY>();
                        // Entry number, extension, size and bit offset are cast to byte without
                        // clamping, so 0x1FF becomes 0xFF.
                        ODTEntries.Add(new ODT_ENTRY(
                            (byte)parameterList[idx++].parse2IntVal(),
                            (uint)parameterList[idx++].parse2IntVal(),
                            (byte)parameterList[idx++].parse2IntVal(),
                            (byte)parameterList[idx++].parse2IntVal(),
                            (byte)parameterList[idx++].parse2IntVal()
                            ));
                        break;
                }
            }
            return true;
        }

        #region --- Subclassses -----------------------------------------------

        /// <summary>
        /// Lets a property grid expand each entry into its fields.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class ODT_ENTRY
        {
            /// <summary>
            /// Parameterless constructor, needed for XML serialization.
            /// </summary>
            public ODT_ENTRY() { }

            internal ODT_ENTRY(
                byte odtEntryNo, 
                uint address,
                byte addressExtension,
                byte size, 
                byte bitOffset)
            {
                OdtEntryNo = odtEntryNo;
                Address = address;
                AddressExtension = addressExtension;
                Size = size;
                BitOffset = bitOffset;
            }

            /// <summary>
            /// ODT entries number within given ODT: UBYTE from 0 to ODT_ENTRIES_COUNT - 1.
            /// </summary>
            [XmlAttribute]
            public byte OdtEntryNo { get; set; }

            /// <summary>
            /// ODT entry start address: ULONG.
            /// </summary>
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint Address { get; set; }

            /// <summary>
            /// Memory space ID: UBYTE.
            /// </summary>
            [XmlAttribute]
            [DefaultValue(typeof(byte), "0")]
            [TypeConverter(typeof(TCHexType))]
            public byte AddressExtension { get; set; } = 0;

            /// <summary>
            /// ODT entry size in bytes (optional): UBYTE.
            /// </summary>
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public byte Size { get; set; }

            /// <summary>
            /// ODT entry bit offset: SBYTE (optional).
            /// </summary>
            [XmlAttribute]
            [DefaultValue(typeof(byte), "0")]
            [TypeConverter(typeof(TCHexType))]
            public byte BitOffset { get; set; }
        }
        #endregion
    }
}
