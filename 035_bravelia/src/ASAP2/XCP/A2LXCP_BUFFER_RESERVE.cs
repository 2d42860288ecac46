/*
 * Holds two byte-sized counts of an XCP node, ODT_DAQ and ODT_STIM, and moves them between A2L
 * text and the object model. parseParameterList reads them as two positional tokens starting at
 * startIndex, and writeNode emits them in that same order before handing the rest to the base
 * writer, so a parse followed by a write keeps each value in its position.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_BUFFER_RESERVE : A2LXCP_NODE
    {
        // base members
        public A2LXCP_BUFFER_RESERVE()
            : base()
        {
            Type = A2LType.BUFFER_RESERVE_EVENT;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            // ODT_DAQ has to be written before ODT_STIM because parseParameterList reads the
            // tokens by position in that order.
            writeValue(wr, tab, null, _ODT_DAQ.ToString());
            writeValue(wr, tab, null, _ODT_STIM.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        // node attributes
        private byte _ODT_DAQ;
        private byte _ODT_STIM;

        internal A2LXCP_BUFFER_RESERVE(int startLine) : base(startLine) { }


        [XmlAttribute]
        [Category("Data")]
        public byte ODT_DAQ
        {
            get { return _ODT_DAQ; }
            set
            {
                _ODT_DAQ = value;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte ODT_STIM
        {
            get { return _ODT_STIM; }
            set
            {
                _ODT_STIM = value;
            }
        }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // Values above 255 are capped before the byte cast, so a token of 300 is stored as
            // 255. Two tokens must exist from startIndex on, or the List indexer throws.
            ODT_DAQ = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            ODT_STIM = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            return true;
        }
    }
}
