/*
 * Stores the read and write memory access rights as two XCP_MEMORY_ACCESS values. In A2L text each
 * value carries a keyword prefix. writeNode prepends READ_ACCESS_ or WRITE_ACCESS_ to the enum
 * name, and parseParameterList strips those prefixes by length before parsing the remainder as the
 * enum.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_ECU_STATES_MEMORY_ACCESS : A2LXCP_NODE
    {
        // base members
        public A2LXCP_ECU_STATES_MEMORY_ACCESS()
            : base()
        {
            Type = A2LType.MEMORY_ACCESS;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, tab, null, "READ_ACCESS_" + ReadAccess.ToString());
            writeValue(wr, tab, null, "WRITE_ACCESS_" + WriteAccess.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        // node attributes
        XCP_MEMORY_ACCESS m_ReadAccess;
        XCP_MEMORY_ACCESS m_WriteAccess;

        internal A2LXCP_ECU_STATES_MEMORY_ACCESS(int startLine) : base(startLine) { }

        [XmlAttribute]
        [DefaultValue(XCP_MEMORY_ACCESS.NOT_ALLOWED)]
        public XCP_MEMORY_ACCESS ReadAccess
        {
            get { return m_ReadAccess; }
            set { m_ReadAccess = value; }
        }

        [XmlAttribute]
        [DefaultValue(XCP_MEMORY_ACCESS.NOT_ALLOWED)]
        public XCP_MEMORY_ACCESS WriteAccess
        {
            get { return m_WriteAccess; }
            set { m_WriteAccess = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // Substring(12) removes the 12-character READ_ACCESS_ prefix, so
            // READ_ACCESS_NOT_ALLOWED becomes NOT_ALLOWED. A token shorter than 12 characters
            // makes Substring throw.
            ReadAccess = parameterList[idx++].Substring(12).parseEnum<XCP_MEMORY_ACCESS>(parser, this, false);
            // Substring(13) removes the 13-character WRITE_ACCESS_ prefix in the same way, and the
            // read token must come before the write token.
            WriteAccess = parameterList[idx++].Substring(13).parseEnum<XCP_MEMORY_ACCESS>(parser, this, false);
            return true;
        }
    }
}
