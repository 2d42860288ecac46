/*
 * Declares the reference node kinds, each a subclass of A2LREFERENCE. Each public constructor sets
 * the node's Type to the matching A2LType value, and each internal constructor passes a start line
 * to the base. Most kinds differ only in that Type value. A2LSUB_FUNCTION flattens the nodes its
 * listed functions reference, and A2LVIRTUAL takes its name from its parent.
 * A2LDEPENDENT_CHARACTERISTIC reads and writes a leading formula before its references, and
 * A2LVIRTUAL_CHARACTERISTIC inherits that handling unchanged.
 */
namespace bravelia.ASAP2
{
    public sealed class A2LTRANSFORMER_IN_OBJECTS : A2LREFERENCE
    {
        public A2LTRANSFORMER_IN_OBJECTS() : base() { Type = A2LType.TRANSFORMER_IN_OBJECTS; }
        internal A2LTRANSFORMER_IN_OBJECTS(int startLine) : base(startLine) { }
    }

    public sealed class A2LTRANSFORMER_OUT_OBJECTS : A2LREFERENCE
    {
        public A2LTRANSFORMER_OUT_OBJECTS() : base() { Type = A2LType.TRANSFORMER_OUT_OBJECTS; }
        internal A2LTRANSFORMER_OUT_OBJECTS(int startLine) : base(startLine) { }
    }

    public sealed class A2LDEF_CHARACTERISTIC : A2LREFERENCE
    {
        public A2LDEF_CHARACTERISTIC() : base() { Type = A2LType.DEF_CHARACTERISTIC; }
        internal A2LDEF_CHARACTERISTIC(int startLine) : base(startLine) { }
    }

    public sealed class A2LREF_CHARACTERISTIC : A2LREFERENCE
    {
        public A2LREF_CHARACTERISTIC() : base() { Type = A2LType.REF_CHARACTERISTIC; }
        internal A2LREF_CHARACTERISTIC(int startLine) : base(startLine) { }
    }

    public sealed class A2LREF_MEASUREMENT : A2LREFERENCE
    {
        public A2LREF_MEASUREMENT() : base() { Type = A2LType.REF_MEASUREMENT; }
        internal A2LREF_MEASUREMENT(int startLine) : base(startLine) { }
    }

    public sealed class A2LREF_GROUP : A2LREFERENCE
    {
        public A2LREF_GROUP() : base() { Type = A2LType.REF_GROUP; }
        internal A2LREF_GROUP(int startLine) : base(startLine) { }
    }

    public sealed class A2LIN_MEASUREMENT : A2LREFERENCE
    {
        public A2LIN_MEASUREMENT() : base() { Type = A2LType.IN_MEASUREMENT; }
        internal A2LIN_MEASUREMENT(int startLine) : base(startLine) { }
    }

    public sealed class A2LOUT_MEASUREMENT : A2LREFERENCE
    {
        public A2LOUT_MEASUREMENT() : base() { Type = A2LType.OUT_MEASUREMENT; }
        internal A2LOUT_MEASUREMENT(int startLine) : base(startLine) { }
    }

    public sealed class A2LLOC_MEASUREMENT : A2LREFERENCE
    {
        public A2LLOC_MEASUREMENT() : base() { Type = A2LType.LOC_MEASUREMENT; }
        internal A2LLOC_MEASUREMENT(int startLine) : base(startLine) { }
    }

    public sealed class A2LSUB_GROUP : A2LREFERENCE
    {
        public A2LSUB_GROUP() : base() { Type = A2LType.SUB_GROUP; }
        internal A2LSUB_GROUP(int startLine) : base(startLine) { }
    }

    public sealed class A2LFUNCTION_LIST : A2LREFERENCE
    {
        public A2LFUNCTION_LIST() : base() { Type = A2LType.FUNCTION_LIST; }
        internal A2LFUNCTION_LIST(int startLine) : base(startLine) { }
    }

    /// <summary>
    /// The sub functions of a FUNCTION; yields the nodes the named functions reference.
    /// </summary>
    public sealed class A2LSUB_FUNCTION : A2LREFERENCE
    {
        public A2LSUB_FUNCTION() : base() { Type = A2LType.SUB_FUNCTION; }
        internal A2LSUB_FUNCTION(int startLine) : base(startLine) { }

        /// <summary>
        /// Builds a new list on every call and does not remove duplicates: a node referenced by two
        /// listed functions appears twice. An entry equal to Parent, the node that owns this list,
        /// is skipped, so the owner's own references are not added through itself.
        /// </summary>
        public override System.Collections.Generic.List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                var nodes = new System.Collections.Generic.List<A2LNAMEDNODE>();
                // The foreach casts every base entry to A2LREFBASE, so an entry of another type
                // throws InvalidCastException here.
                foreach (A2LREFBASE function in base.ReferencedNodes)
                    if (function != Parent)
                        nodes.AddRange(function.ReferencedNodes);
                return nodes;
            }
        }
    }

    /// <summary>
    /// The measurements a virtual MEASUREMENT is computed from; registered under the name of
    /// its measurement.
    /// </summary>
    public sealed class A2LVIRTUAL : A2LREFERENCE
    {
        public A2LVIRTUAL() : base() { Type = A2LType.VIRTUAL; }
        internal A2LVIRTUAL(int startLine) : base(startLine) { }

        /// <summary>
        /// The name is the parent's name, or "VIRTUAL" when there is no parent. The setter discards
        /// its value, so assigning a name during parsing or deserialization has no effect.
        /// </summary>
        public override string Name { get => Parent?.Name ?? Type.ToString(); set { } }
    }

    /// <summary>
    /// A formula followed by the characteristics it is computed from.
    /// </summary>
    public class A2LDEPENDENT_CHARACTERISTIC : A2LREFERENCE
    {
        public A2LDEPENDENT_CHARACTERISTIC() : base() { Type = A2LType.DEPENDENT_CHARACTERISTIC; }
        internal A2LDEPENDENT_CHARACTERISTIC(int startLine) : base(startLine) { }

        /// <summary>
        /// Category groups the property in a property grid, and XmlAttribute serializes the formula
        /// as an XML attribute rather than an element.
        /// </summary>
        [System.ComponentModel.Category(bravelia.Helpers.Constants.CATData), System.Xml.Serialization.XmlAttribute]
        public string Formula { get; set; }

        /// <summary>
        /// Writes an empty line, then the node header with the escaped formula as its only
        /// parameter, then the references at the same context indent with filteredNodes passed on,
        /// and finally the closing block.
        /// </summary>
        internal override void writeNode(System.IO.StreamWriter wr, int major, int minor, System.Collections.Generic.HashSet<string> filteredNodes)
        {
            wr.WriteLine();
            write(wr, getContextIndent(this, true), true, null, escapeStr(Formula));
            writeReferences(wr, getContextIndent(this, true), References, filteredNodes);
            endWrite(wr);
        }

        /// <summary>
        /// The parameter at startIndex is the formula and everything after it is handed to the base
        /// as references. For example, with parameters [F, A, B] and startIndex 0, Formula comes
        /// from F and the base parses A and B starting at index 1.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            Formula = bravelia.ASAP2.Helpers.Extensions.unescapeStr(parameterList[startIndex]);
            return base.parseParameterList(parser, ref parameterList, startIndex + 1);
        }
    }

    /// <summary>
    /// Only Type differs from the base class; formula parsing and writing are inherited.
    /// </summary>
    public sealed class A2LVIRTUAL_CHARACTERISTIC : A2LDEPENDENT_CHARACTERISTIC
    {
        public A2LVIRTUAL_CHARACTERISTIC() : base() { Type = A2LType.VIRTUAL_CHARACTERISTIC; }
        internal A2LVIRTUAL_CHARACTERISTIC(int startLine) : base(startLine) { }
    }
}
