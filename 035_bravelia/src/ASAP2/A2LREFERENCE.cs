/*
 * Lists the names of other model nodes and resolves them on demand against the enclosing project's
 * dictionaries, picking the dictionary by the block's type. Names come in from the parsed
 * parameters, go out through writeNode, and are removed when a node is deleted. An unresolved name
 * raises ParserException, which carries the offending node.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Thrown when a node names another node the model does not hold.
    /// </summary>
    public sealed class ParserException : System.ApplicationException
    {
        public A2LNODE Node { get; }

        internal ParserException(A2LNODE node, string message) : base(message) { Node = node; }
    }

    /// <summary>
    /// Base of the blocks that only list the names of other nodes (REF_CHARACTERISTIC,
    /// REF_MEASUREMENT, SUB_GROUP, DEF_CHARACTERISTIC, IN_MEASUREMENT, ...).
    /// </summary>
    public abstract class A2LREFERENCE : A2LNODE
    {
        protected internal A2LREFERENCE() { }
        /// <summary>Copy constructor.</summary>
        protected internal A2LREFERENCE(A2LREFERENCE node, A2LNODE parent) : base(node, parent)
        {
            // The copy gets its own list, so edits to it leave the source untouched; a null list
            // stays null.
            References = node.References == null ? null : new List<string>(node.References);
        }
        protected internal A2LREFERENCE(int startLine) : base(startLine) { }

        /// <summary>
        /// The names of the referenced nodes.
        /// </summary>
        [Category(Constants.CATData)]
        public List<string> References { get; set; } = new List<string>();

        /// <summary>
        /// The referenced nodes, looked up by name in the project; a name the project does not
        /// hold raises a ParserException.
        /// </summary>
        [Category(Constants.CATData), Description("The list of refenced nodes within the ASAP2 hierarchy."), XmlIgnore]
        public virtual List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                var nodes = new List<A2LNAMEDNODE>();
                A2LPROJECT project = getParent<A2LPROJECT>();
                // With no project ancestor or no list, the result is empty instead of an
                // exception.
                if (project == null || References == null)
                    return nodes;
                foreach (string name in References)
                {
                    A2LNAMEDNODE node = find(project, name);
                    if (node == null)
                        throw new ParserException(this, string.Format(Properties.Resources.strUndefinedFormula, name));
                    nodes.Add(node);
                }
                return nodes;
            }
        }

        private A2LNAMEDNODE find(A2LPROJECT project, string name)
        {
            // Measurement-like, group and function blocks search only their own dictionary and
            // return null on a miss, which the getter turns into a ParserException.
            switch (Type)
            {
                case A2LType.REF_MEASUREMENT:
                case A2LType.IN_MEASUREMENT:
                case A2LType.OUT_MEASUREMENT:
                case A2LType.LOC_MEASUREMENT:
                case A2LType.VIRTUAL:
                    return project.MeasDict.TryGetValue(name, out var m) ? m : null;
                case A2LType.REF_GROUP:
                case A2LType.SUB_GROUP:
                    return project.GroupDict.TryGetValue(name, out var g) ? g : null;
                case A2LType.SUB_FUNCTION:
                case A2LType.FUNCTION_LIST:
                    return project.FuncDict.TryGetValue(name, out var f) ? f : null;
                // Transformer objects may name either kind, so a miss in MeasDict falls through to
                // the characteristic lookup below.
                case A2LType.TRANSFORMER_IN_OBJECTS:
                case A2LType.TRANSFORMER_OUT_OBJECTS:
                    if (project.MeasDict.TryGetValue(name, out var tm))
                        return tm;
                    break;
            }
            // Every type not listed above, such as REF_CHARACTERISTIC, resolves only against
            // characteristics.
            return project.CharDict.TryGetValue(name, out var c) ? c : null;
        }

        /// <summary>
        /// Resolves the list again on each call, so it can throw the same ParserException.
        /// </summary>
        public override IEnumerable<A2LNODE> getRefNodes() => ReferencedNodes;

        /// <summary>
        /// Removes the node's name from the list (the node was deleted from the model).
        /// </summary>
        public void deleteNode(A2LNAMEDNODE node)
        {
            // List.Remove drops only the first matching name. The parent's cached node list is
            // cleared only when a name was actually removed, so the next read rebuilds it.
            if (References != null && References.Remove(node.Name) && Parent is A2LREFBASE refBase)
                refBase.mReferencedNodes = null;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                wr.WriteLine();
                // Passes filteredNodes on to writeReferences.
                writeReferences(wr, getContextIndent(this, true), References, filteredNodes);
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // In finally, so the base part is written even when writing the names fails,
                // before the WriterException propagates.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Every parameter from startIndex to the end becomes a name; for example, five
            // parameters with startIndex 2 give three names.
            References = parameterList.GetRange(startIndex, parameterList.Count - startIndex);
            return true;
        }
    }
}
