/*
 * Supplies the shared part of ASAP2 typedef nodes: a name and a description parsed from the first
 * two parameters, a writeBaseValues hook that derived typedefs override to add fields, and a
 * search for the nodes that point at a typedef. Derived parsers call this parseParameterList first
 * and then read their own values from startIndex + 2. The two-slot layout it consumes is therefore
 * a contract with every subclass.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Abstract base class for a typedef
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class A2LTYPEDEF : A2LNAMEDNODE, IA2LDescription
    {
        private string description;
        
        /// <summary>
        /// Constructor for A2LTYPEDEF
        /// </summary>
        protected A2LTYPEDEF() : base() { }

        /// <summary>
        /// Write base information for typedef
        /// </summary>
        protected internal virtual void writeBaseValues(StreamWriter wr, string indent)
        { }

        /// <summary>
        /// Constructor for A2LTYPEDEF
        /// </summary>
        protected A2LTYPEDEF(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor)), Category("Data")]
        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }
        
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pos = startIndex;
            // Reads exactly two entries without a bounds check, so a list with fewer than
            // startIndex + 2 tokens throws here.
            this.Name = parameterList[pos++];
            // The description is unescaped on read; writers pass it through escapeStr on the way
            // out.
            this.Description = parameterList[pos++].unescapeStr();
            return true;
        }

        /// <summary>
        /// Get concatenated Description and Annotation text
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(this.Description, addUserObjects, maxLines);
        }
        

        /// <summary>
        /// Get References to this typedef
        /// Either INSTANCE or STRUCTURE_COMPONENT
        /// </summary>
        public sealed override IEnumerable<A2LNODE> getRefNodes()
        {
            // Requires an A2LPROJECT ancestor. The project is scanned again on every call rather
            // than cached, so the result reflects the model as it is now.
            A2LPROJECT project = this.getParent<A2LPROJECT>();
            List<A2LNODE> refs = new List<A2LNODE>();
            // Instances are matched by object identity with their resolved typedef, not by name.
            foreach (A2LINSTANCE inst in project.InstanceDict.Values)
                if (inst.RefTypedef == this)
                    refs.Add(inst);
            // Only structure typedefs that are direct children of a module are searched, and every
            // child of such a structure is treated as an A2LSTRUCTURE_COMPONENT.
            foreach (A2LMODULE module in project.getNodeList<A2LMODULE>())
                foreach (A2LNODE node in module.Childs)
                    if (node is A2LTYPEDEF_STRUCTURE && node.Childs != null)
                        foreach (A2LNODE comp in node.Childs)
                            if ((comp as A2LSTRUCTURE_COMPONENT).RefTypedef == this)
                                refs.Add(comp);
            return refs;
        }
    }
}
