using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using bravelia.Helpers;
using System.Globalization;

namespace bravelia.ASAP2
{
    public sealed class A2LCANAPE_EXT : A2LNODE
    {
        #region public members

        public A2LCANAPE_EXT()
        {
            Type = A2LType.IF_DATA;
        }

        /// <summary>
        /// Version = VERSION in A2L file
        /// </summary>
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public ushort Version { get; set; }

        [Category("Data")]
        public LinkMapType LinkMap { get; set; }

        [Category("Data")]
        public DisplayType Display { get; set; }

        [Category("Data")]
        public VirtualConvType VirtualConversion { get; set; }

        [XmlIgnore]
        [ReadOnly(true)]
        [Category("Data")]
        public override string Name 
        {
            get
            {
                // Fixed keyword used as the block tag when writing; it is read-only and not
                // serialized to XML.
                return A2LType.CANAPE_EXT.ToString();
            }
        }

        #endregion

        #region private members

        /// <summary>
        /// This block has no children; everything is written by writeNode.
        /// </summary>
        internal sealed override void beginWrite(StreamWriter wr)
        {
            // n/a
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // Version is written in plain decimal even though the property grid shows it in
                // hex.
                var s = new StringBuilder(string.Format(" {0} {1}", Name, Version));

                // Null sections were absent when read and are left out of the output.
                LinkMapType lk = this.LinkMap;
                if (lk != null)
                {
                    // The order must match readAttributes. Addresses, offsets, data type and bit
                    // offset are written in hex with a 0x prefix, for example 4096 becomes 0x1000,
                    // while the two flags stay decimal.
                    s.Append(string.Format(" {0} \"{1}\" 0x{2:X} 0x{3:X} {4} 0x{5:X} {6} 0x{7:X} 0x{8:X}",
                        A2LC_LINK_MAP, lk.Name, lk.BaseAddress, lk.BaseAddressExt, lk.IsAddressRelativeToDS,
                        lk.OffsetSegment, lk.IsDataTypeValid, lk.DataTypEnum, lk.BitOffset));
                }

                DisplayType d = this.Display;
                if (d != null)
                {
                    // Invariant culture keeps '.' as the decimal separator, so 1.5 is never
                    // written as 1,5 on machines with other regional settings.
                    s.Append(string.Format(" {0} {1} {2} {3}", A2LC_DISPLAY, d.Color,
                        d.Min.ToString(CultureInfo.InvariantCulture),
                        d.Max.ToString(CultureInfo.InvariantCulture)));
                }

                VirtualConvType v = this.VirtualConversion;
                if (v != null)
                {
                    s.Append(" VIRTUAL_CONVERSION " + "\"" + v.Name + "\"");
                }

                // Closes the block with the node's Type, which both public and parent constructors
                // set to IF_DATA.
                s.Append(string.Format(" {0} {1}", "/end", Type));

                // The whole block goes out as one line built above; there are no child nodes.
                writeValue(wr, string.Empty, null, s.ToString());
            }
            catch (Exception ex)
            {
                // Wraps any formatting failure together with this node so the error can be traced
                // to its block.
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Runs whether or not formatting succeeded, so the base node's output follows even
                // after a WriterException is raised.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCANAPE_EXT(int startLine) : base(startLine) { }

        /// <summary>
        /// Records the parent and the end line so the node can be placed in the tree after parsing.
        /// </summary>
        internal A2LCANAPE_EXT(A2LNODE parent, int startLine, int endLine) : base(startLine)
        {
            Parent = parent;
            Type = A2LType.IF_DATA;
            EndLine = endLine;
        }

        /// <summary>
        /// The token at startIndex is always the version; each keyword after it consumes a fixed
        /// number of tokens: LINK_MAP 8, DISPLAY 3, VIRTUAL_CONVERSION 1. Unrecognised tokens are
        /// skipped one at a time. A repeated keyword replaces the earlier one. A truncated list
        /// throws from the indexer.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Version = (ushort)parameterList[i++].parse2IntVal();

            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_LINK_MAP:
                        // Fields are read in the same order writeNode emits them. Plain casts
                        // narrow each value, so under the default unchecked setting 0x12345 read
                        // into a ushort field becomes 0x2345.
                        LinkMap = new LinkMapType()
                        {
                            Name = parameterList[i++],
                            BaseAddress = (uint)parameterList[i++].parse2IntVal(),
                            BaseAddressExt = (ushort)parameterList[i++].parse2IntVal(),
                            IsAddressRelativeToDS = (ushort)parameterList[i++].parse2IntVal(),
                            OffsetSegment = (int)parameterList[i++].parse2IntVal(),
                            IsDataTypeValid = (ushort)parameterList[i++].parse2IntVal(),
                            DataTypEnum = (ushort)parameterList[i++].parse2IntVal(),
                            BitOffset = (ushort)parameterList[i++].parse2IntVal()
                        };
                        break;
                    case A2LC_DISPLAY:
                        Display = new DisplayType()
                        {
                            Color = (int)parameterList[i++].parse2IntVal(),
                            Min = parameterList[i++].parse2DoubleVal(false),
                            Max = parameterList[i++].parse2DoubleVal(false)
                        };
                        break;
                    case A2LC_VIRTUAL_CONVERSION:
                        VirtualConversion = new VirtualConvType()
                        {
                            Name = parameterList[i++]
                        };
                        break;
                }
            }
            return true;
        }

        #endregion

        #region subclasses

        /// <summary>
        /// LINK_MAP
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class LinkMapType
        {
            public LinkMapType() { }

            /// <summary>
            /// LINK_MAP
            /// The corresponding ECU object name.A consistency check must be done between this keyword and the keyword MEASUREMENT or CHARATERISTIC in case of parameter"CAPTION"
            /// </summary>
            [XmlAttribute]
            public string Name { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 2
            /// Absolute address of the calibration object in ECU address space.
            /// </summary>
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint BaseAddress { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 3
            /// Address extension of the calibration constant in ECU address space.
            /// </summary>
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort BaseAddressExt { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 4
            /// Base address is relative to Default Segment set for the data base in Segment Info Configuration Window
            /// 1-Yes
            /// 0-No
            /// </summary>
            [XmlAttribute]
            public ushort IsAddressRelativeToDS { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 5
            /// Total Offset Segment for addressingmode 15.
            /// </summary>
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public int OffsetSegment { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 6
            /// Type of <attr> parameter In ECU memory
            /// 0-"None"
            /// 1-"Object is Symbol"
            /// 2-"Object is Label"
            /// </summary>
            [XmlAttribute]
            public ushort IsDataTypeValid { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 7
            /// Type of the data type described by <attr>
            /// (This is the DATATYPE enum value defined in DataTypeSet.h header file)
            /// </summary>
            [XmlAttribute]
            public ushort DataTypEnum { get; set; }

            /// <summary>
            /// LINK_MAP.Parameter 8
            /// Additional information if <attr> is BIT. Specifies the bit offset.
            /// </summary>
            [XmlAttribute]
            public ushort BitOffset { get; set; }
        }

        /// <summary>
        /// DISPLAY
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class DisplayType
        {
            public DisplayType() { }

            /// <summary>
            /// DISPLAY.Parameter1.Part 2
            /// </summary>
            [XmlAttribute]
            public int Color { get; set; }

            /// <summary>
            /// DISPLAY.Parameter2
            /// </summary>
            [XmlAttribute]
            public double Min { get; set; }

            /// <summary>
            /// DISPLAY.Parameter3
            /// </summary>
            [XmlAttribute]
            public double Max { get; set; }
        }

        /// <summary>
        /// VIRTUAL_CONVERSION
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class VirtualConvType
        {
            public VirtualConvType() { }

            /// <summary>
            /// VIRTUAL_CONVERSION
            /// The corresponding VMCD channel address name. With this name; channel will be associated to <attr> parameter.
            /// </summary>
            [XmlAttribute]
            public string Name { get; set; }
        }

        #endregion
    }
}
