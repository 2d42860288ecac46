using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Defines a list of function names. FUNCTION may be used to define functional associations using the
    /// GROUP keyword. The function may define a context for a functional association of
    /// reference to a module characteristic or support a compliance requirement by specifying the
    /// organization by which functional information is presented and viewed within the CAP. The Description is
    /// a descriptive text and must have a length that is greater than zero and is limited to
    /// 255 characters.
    /// </summary>
    public sealed class A2LFUNCTION : A2LREFBASE
    {
        public A2LFUNCTION()
        {
            Type = A2LType.FUNCTION;
        }
        /// <summary>Copy constructor.</summary>
        public A2LFUNCTION(A2LFUNCTION node, A2LNODE parent) : base(node, parent)
        {
            Version   = node.Version;  
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tabs = getContextIndent(this, true);
                wr.WriteLine();
                // The description is written first and without a keyword. The version is written
                // only when non-empty, under the FUNCTION_VERSION keyword that parse looks for.
                write(wr, tabs, true, null, escapeStr(Description));
                if (!string.IsNullOrEmpty(Version))
                    write(wr, tabs, true, "FUNCTION_VERSION", Version);
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }
        internal A2LFUNCTION(int startLine) : base(startLine)
        {
        }
        /// <summary>
        /// Gets/sets the version identifier for a function.
        /// The FUNCTION_VERSION keyword allows to use different groups which have an equal name but 
        /// contain different, version-dependent functional definitions.
        /// </summary>
        [Category("Data")]
        public string Version { get; set; }
        /// <summary>
        /// Gets the list of referenced nodes, extended by the conversion references
        /// of all sub functions.
        /// </summary>
        [Category("Data"), Description("The list of refenced nodes within the ASAP2 hierarchy."), XmlIgnore]
        public override List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                // The list is computed once and cached. Sub functions added later are not
                // reflected until mReferencedNodes is cleared.
                if (mReferencedNodes != null)
                    return mReferencedNodes;
                mReferencedNodes = base.ReferencedNodes;
                // From sub functions, only conversion references are merged, and each one is added
                // once.
                foreach (A2LSUB_FUNCTION subFunc in getNodeList<A2LSUB_FUNCTION>(false))
                    foreach (A2LNAMEDNODE node in subFunc.ReferencedNodes)
                    {
                        A2LCONVERSION_REF iconv = node as A2LCONVERSION_REF;
                        if (iconv != null && !mReferencedNodes.Contains(iconv))
                            mReferencedNodes.Add(iconv);
                    }
                return mReferencedNodes;
            }
        }
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Name = parameterList[i++];
            Description = parameterList[i++].unescapeStr();
            // Tokens after the description are scanned one by one. Only FUNCTION_VERSION is taken,
            // together with the token after it, and a later occurrence overwrites an earlier one.
            while (i < parameterList.Count)
                if (parameterList[i++] == "FUNCTION_VERSION")
                    Version = parameterList[i++];
            return true;
        }
    }
}
