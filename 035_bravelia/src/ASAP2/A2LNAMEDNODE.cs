using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Base of every node carrying its own name; the name follows the keyword on the /begin line.
    /// </summary>
    public abstract class A2LNAMEDNODE : A2LNODE
    {
        protected internal A2LNAMEDNODE() { }
        /// <summary>Copy constructor.</summary>
        protected internal A2LNAMEDNODE(A2LNAMEDNODE node, A2LNODE parent) : base(node, parent) { Name = node.Name; }
        protected internal A2LNAMEDNODE(int startLine) : base(startLine) { }
        protected internal A2LNAMEDNODE(int startLine, string name) : base(startLine) { Name = name; }

        /// <summary>
        /// The identifier of the node.
        /// </summary>
        [XmlAttribute, Category(Constants.CATData)]
        public override string Name { get; set; }

        /// <summary>
        /// The name to display; nodes without a DISPLAY_IDENTIFIER show their name.
        /// </summary>
        [XmlIgnore, Browsable(false)]
        public virtual string DisplayName { get => Name; set { } }

        internal override void beginWrite(StreamWriter wr)
        {
            base.beginWrite(wr);
            wr.Write(" " + Name);
        }
    }

    /// <summary>
    /// Base of FUNCTION and GROUP: a named, described node whose reference blocks list other nodes.
    /// </summary>
    public abstract class A2LREFBASE : A2LNAMEDNODE, IA2LDescription
    {
        protected internal List<A2LNAMEDNODE> mReferencedNodes;

        protected internal A2LREFBASE() { }
        /// <summary>Copy constructor.</summary>
        protected internal A2LREFBASE(A2LREFBASE node, A2LNODE parent) : base(node, parent) { Description = node.Description; }
        protected internal A2LREFBASE(int startLine) : base(startLine) { }

        [Category(Constants.CATData), XmlAttribute]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description { get; set; }

        /// <summary>
        /// The characteristics and measurements the reference blocks of this node name (sub
        /// functions and groups not included). Computed once and cached.
        /// </summary>
        [Category(Constants.CATData), Description("The list of refenced nodes within the ASAP2 hierarchy."), XmlIgnore]
        public virtual List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                if (mReferencedNodes != null)
                    return mReferencedNodes;
                var nodes = new List<A2LNAMEDNODE>();
                foreach (A2LREFERENCE r in enumChildNodes<A2LREFERENCE>())
                {
                    switch (r.Type)
                    {
                        case A2LType.SUB_FUNCTION:
                        case A2LType.SUB_GROUP:
                        case A2LType.FUNCTION_LIST:
                        case A2LType.REF_GROUP:
                            continue;
                    }
                    foreach (A2LNAMEDNODE n in r.ReferencedNodes)
                        if (!nodes.Contains(n))
                            nodes.Add(n);
                }
                return mReferencedNodes = nodes;
            }
        }

        public override IEnumerable<A2LNODE> getRefNodes() => ReferencedNodes;

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
            => getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
    }

    /// <summary>
    /// A GROUP: a description, an optional ROOT flag, and reference blocks
    /// (REF_CHARACTERISTIC, REF_MEASUREMENT, SUB_GROUP, FUNCTION_LIST).
    /// </summary>
    public sealed class A2LGROUP : A2LREFBASE
    {
        public A2LGROUP() { Type = A2LType.GROUP; }
        /// <summary>Copy constructor.</summary>
        public A2LGROUP(A2LGROUP node, A2LNODE parent) : base(node, parent) { Root = node.Root; }
        internal A2LGROUP(int startLine) : base(startLine) { }

        /// <summary>
        /// Set if the group is a root of the group hierarchy.
        /// </summary>
        [Category(Constants.CATData), XmlAttribute, DefaultValue(false)]
        public bool Root { get; set; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tabs = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, tabs, true, null, escapeStr(Description));
                if (Root)
                    wr.WriteLine(tabs + "ROOT");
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

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Name = parameterList[i++];
            Description = parameterList[i++].unescapeStr();
            while (i < parameterList.Count)
                if (parameterList[i++] == "ROOT")
                    Root = true;
            return true;
        }
    }
}
