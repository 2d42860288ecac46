/*
 * Carries six numeric figures between A2L text and the object model: a 32-bit DAQMemoryLimit and
 * five 16-bit sizes. parseParameterList reads six positional tokens from startIndex and caps each
 * at its type's maximum. writeNode writes them back in the same order before passing on to the
 * base writer, so the two lists of statements must stay in step. Every property is tagged as
 * XCPplus data with a serialization default of 0.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_DAQ_MEMORY_CONSUMPTION : A2LXCP_NODE
    {
        // base members
        public A2LXCP_DAQ_MEMORY_CONSUMPTION()
            : base()
        {
            Type = A2LType.DAQ_MEMORY_CONSUMPTION;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            // The six values go out in the fixed order parseParameterList reads them. Reordering
            // these lines would shift every value into the wrong slot on the next parse.
            writeValue(wr, tab, null, DAQMemoryLimit.ToString());
            writeValue(wr, tab, null, DAQSize.ToString());
            writeValue(wr, tab, null, ODTSize.ToString());
            writeValue(wr, tab, null, ODTEntrySize.ToString());
            writeValue(wr, tab, null, ODTDAQBufferElementSize.ToString());
            writeValue(wr, tab, null, ODTSTIMBufferElementSize.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        // node attributes
        private uint _DAQMemoryLimit;
        /// <summary>
        /// The five sizes are 16-bit, so parsed tokens for them are capped at 0xFFFF. Only the
        /// memory limit uses the 32-bit range.
        /// </summary>
        private ushort _DAQSize;
        private ushort _ODTSize;
        private ushort _ODTEntrySize;
        private ushort _ODTDAQBufferElementSize;
        private ushort _ODTSTIMBufferElementSize;

        internal A2LXCP_DAQ_MEMORY_CONSUMPTION(int startLine) : base(startLine) { }

        /// <summary>
        /// With a DefaultValue of 0, XmlSerializer leaves the attribute out when the value is 0, so
        /// an absent attribute reads back as 0.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0")]
        [Description("Requires IF_DATA defined as XCPplus")]
        [Category("Data.XCPpLus")]
        public uint DAQMemoryLimit
        {
            get { return _DAQMemoryLimit; }
            set
            {
                _DAQMemoryLimit = value;
            }
        }

        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort DAQSize
        {
            get { return _DAQSize; }
            set
            {
                _DAQSize = value;
            }
        }

        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort ODTSize
        {
            get { return _ODTSize; }
            set
            {
                _ODTSize = value;
            }
        }

        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort ODTEntrySize
        {
            get { return _ODTEntrySize; }
            set
            {
                _ODTEntrySize = value;
            }
        }

        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort ODTDAQBufferElementSize
        {
            get { return _ODTDAQBufferElementSize; }
            set
            {
                _ODTDAQBufferElementSize = value;
            }
        }

        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort ODTSTIMBufferElementSize
        {
            get { return _ODTSTIMBufferElementSize; }
            set
            {
                _ODTSTIMBufferElementSize = value;
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // The first token is capped at 0xFFFFFFFF before the cast to uint.
            DAQMemoryLimit = (uint)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFFFFFF);
            // Each size is capped at 0xFFFF, so a token of 70000 is stored as 65535. Six tokens
            // must follow startIndex, otherwise the List indexer throws
            // ArgumentOutOfRangeException.
            DAQSize = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
            ODTSize = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
            ODTEntrySize = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
            ODTDAQBufferElementSize = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
            ODTSTIMBufferElementSize = (ushort)Math.Min(parameterList[idx++].parse2IntVal(), 0xFFFF);
            return true;
        }
    }
}
