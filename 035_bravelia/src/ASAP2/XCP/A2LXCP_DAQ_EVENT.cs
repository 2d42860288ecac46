/*
 * Represents an XCP DAQ_EVENT node whose first parameter is its name. The name may be followed by
 * EVENT keyword/number pairs. Parsing collects the distinct event numbers into an array, which
 * stays null when none appear. Writing emits one EVENT line per number before the base node
 * output. The copy constructor clones the array, so a copy never shares it with its source.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_DAQ_EVENT : A2LXCP_NAMEDNODE
    {
        public A2LXCP_DAQ_EVENT() :
            base()
        { this.Type = A2LType.DAQ_EVENT; }

        public A2LXCP_DAQ_EVENT(A2LXCP_DAQ_EVENT node, A2LNODE parent)
            : base(node, parent)
        {
            if (node.Events != null)
                Events = (ushort[])node.Events.Clone();
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string ind = getContextIndent(this, true);
            wr.WriteLine();
            if (Events != null && Events.Length > 0)
            {
                foreach (ushort evt in Events)
                {
                    wr.WriteLine(String.Format("{0}{1} {2}", ind, A2LC_EVENT, evt));
                }
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_DAQ_EVENT(int startLine) :
            base(startLine)
        {
            
        }

        [Description("Events of a fixed event list.")]
        [Category("Data")]
        public ushort[] Events
        { get; set; }

        /// <summary>
        /// The base call sets Name from parameterList[startIndex]. When the name equals the
        /// A2LC_VARIABLE keyword, event scanning is skipped. That comparison ignores case unless
        /// StrictParsing is on.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            if(this.Name.Equals(A2LC_VARIABLE,
                        parser.StrictParsing ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
                return true;

            // Optional event parameter
            HashSet<ushort> hsEvents = new HashSet<ushort>();
            // The scan starts after the name. Stopping one short of the end means an EVENT keyword
            // always has a value token after it, and an EVENT as the last token is ignored. For
            // example, [n, EVENT, 3, EVENT, 3] yields one event, 3.
            int idx = startIndex+1;
            while (idx < parameterList.Count-1)
            {
                if (parameterList[idx++] == A2LC_EVENT)
                {
                    hsEvents.Add((ushort)parameterList[idx++].parse2IntVal());
                }
            }
            // Events is assigned only if at least one number was found, so it keeps its previous
            // value, normally null, otherwise.
            if (hsEvents.Count > 0)
            {
                this.Events = new ushort[hsEvents.Count];
                hsEvents.CopyTo(Events);
            }

            return true;

        }
    }
}
