/*
 * A base for XCP nodes identified by a name, which is the first parsed parameter. The name is
 * written on the node's opening line, after whatever the base writer emits. Copying carries the
 * name over.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

namespace bravelia.ASAP2.XCP
{
    public abstract class A2LXCP_NAMEDNODE : A2LXCP_NODE
    {
        protected A2LXCP_NAMEDNODE()
        {
            
        }

        protected internal A2LXCP_NAMEDNODE(A2LXCP_NAMEDNODE node, A2LNODE parent)
            : base(node, parent) 
        {
            Name = node.Name;
        }

        /// <summary>
        /// The name goes on the same line as the base opening, separated by a single space.
        /// </summary>
        internal override void beginWrite(StreamWriter wr)
        {
            base.beginWrite(wr);
            wr.Write(" " + this.Name);
        }
        
        protected internal A2LXCP_NAMEDNODE(int startLine) :
            base(startLine)
        {
            
        }

        [XmlAttribute()]
        [Category("Data"), Description("The unique name of the A2LXCP_NAMEDNODE.")]
        public sealed override string Name { get; set; }

        /// <summary>
        /// The base parse runs first, and the name is then taken from the startIndex parameter.
        /// Subclasses such as DAQ_EVENT rely on this, reading Name after they call this method.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            this.Name = parameterList[startIndex];
            return true;
        }
    }
}
