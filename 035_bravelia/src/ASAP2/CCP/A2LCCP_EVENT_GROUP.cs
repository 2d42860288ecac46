/*
 * Holds a CCP EVENT_GROUP entry made of a long and a short name. It reads both from consecutive
 * parameters and writes them back escaped, using the same wrap-and-continue write pattern as the
 * other CCP nodes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    public sealed class A2LCCP_EVENT_GROUP : A2LCCP_NODE
    {
        public A2LCCP_EVENT_GROUP() 
        {
            base.Type = A2LType.EVENT_GROUP;
        }

        /// <summary>
        /// The long name is written before the short name, matching the order the parser reads them
        /// in. Errors become a WriterException, and the base writer runs in either case.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string ind = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, ind, true, null, escapeStr(NameLong));
                write(wr, ind, true, null, escapeStr(NameShort));
            }
            catch (Exception ex)
            {
                throw new WriterException(this, String.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCCP_EVENT_GROUP(int startLine) :
            base(startLine)
        {
            
        }

        [Category("Data"), XmlAttribute()]
        public string NameLong
        { get; set; }

        [Category("Data"), XmlAttribute()]
        public string NameShort
        { get; set; }

        /// <summary>
        /// The first two parameters from startIndex are taken as strings exactly as given, with no
        /// unescaping.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            NameLong = parameterList[idx++];
            NameShort = parameterList[idx++];
            return true;
        }
    }
}
