/*
 * Represents an XCP EVENT_LIST node holding a list of event numbers taken from EVENT
 * keyword/number pairs. Every constructor creates the list, so parsing can add to it without a
 * null check. Writing emits one EVENT line per entry before the base node output.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_LIST : A2LXCP_NODE
    {
        public A2LXCP_EVENT_LIST()
        {
            this.Events = new List<ushort>();
        }

        public A2LXCP_EVENT_LIST(A2LXCP_EVENT_LIST node, A2LNODE parent)
            : base(node, parent)
        {
            this.Events = new List<ushort>();
            // The copy gets its own list with the source's numbers, so changes to one node do not
            // affect the other.
            Events = new List<ushort>(node.Events);
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string ind = getContextIndent(this, true);
            wr.WriteLine();
            // The null-conditional test covers a list replaced with null through the public
            // setter.
            if (Events?.Count > 0)
            {
                foreach (ushort evt in Events)
                {
                    wr.WriteLine(String.Format("{0}{1} {2}", ind, A2LC_EVENT, evt));
                }
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_EVENT_LIST(int startLine) :
            base(startLine)
        {
            this.Events = new List<ushort>();
        }

        [Category("Data"), Description("Events of a fixed event list.")]
        public List<ushort> Events
        { get; set; }

        /// <summary>
        /// Scanning starts at startIndex itself, because this node has no name parameter. Each
        /// value needs a token after its EVENT keyword. Repeated numbers are dropped and first-seen
        /// order is kept, so [EVENT, 1, EVENT, 2, EVENT, 1] gives [1, 2].
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            while (idx < parameterList.Count - 1)
            {
                if (parameterList[idx++] == A2LC_EVENT)
                {
                    ushort evt = (ushort)parameterList[idx++].parse2IntVal();
                    if (!Events.Contains(evt))
                        Events.Add(evt);
                }
            }
            return true;
        }
    }
}
