/*
 * Records what DAQ timestamps relate to, as a single enum. It is read from and written as a
 * keyword followed by its value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_TIME_CORRELATION : A2LXCP_NODE
    {
        private XCP_TS_RELATION timestampsRelateTo;

        [XmlAttribute]
        [Category("Data")]
        [Description("")]
        public XCP_TS_RELATION TimestampsRelateTo
        {
            get
            {
                return timestampsRelateTo;
            }
            set
            {
                timestampsRelateTo = value;
            }
        }

        public A2LXCP_TIME_CORRELATION()
        {
            Startup.Initializer.Initialize();
            Type = A2LType.TIME_CORRELATION;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            // Always written, even when the enum holds its default value.
            writeValue(wr, indent, A2LC_DAQ_TIMESTAMPS_RELATE_TO, TimestampsRelateTo.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_TIME_CORRELATION(int startLine) : base(startLine)
        {
            Startup.Initializer.Initialize();
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Stopping one short of the end guarantees that a value token follows a matched
            // keyword. Other tokens are skipped one at a time, and a repeated keyword leaves the
            // last value.
            while (index < parameterList.Count - 1)
            {
                if (parameterList[index++] == A2LC_DAQ_TIMESTAMPS_RELATE_TO)
                {
                    TimestampsRelateTo = parameterList[index++].parseEnum<XCP_TS_RELATION>(parser, this, false);
                }
            }
            return true;
        }
    }
}
