using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;


namespace bravelia.ASAP2
{
    /// <summary>
    /// Frame entry: description, scaling unit, rate and the names of the measurements in the frame.
    /// </summary>
    public sealed class A2LFRAME : A2LNAMEDNODE, IA2LDescription
    {
        public A2LFRAME() : base() { Type = A2LType.FRAME; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, indent, true, null, escapeStr(Description));
                writeValue(wr, indent, null, ScalingUnit.ToString());
                writeValue(wr, indent, null, Rate.ToString());
                if (null != References)
                {
                    for (int i = 0; i < References.Count; i++)
                    {
                        // The FRAME_MEASUREMENT keyword is written only before the first name. The
                        // names after it follow as plain values.
                        writeValue(wr, indent, i == 0 ? "FRAME_MEASUREMENT" : null, References[i]);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LFRAME(int startLine) : base(startLine) { }

        /// <summary>
        /// Attribute describing the comment set in dedicated fields in the A2L interface.
        /// </summary>
        [Category(Constants.CATData)]
        [XmlAttribute]
        [Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description { get; set; }
        /// <summary>
        /// Attribute describing the scaling unit of the rate.
        /// </summary>
        [Category(Constants.CATData)]
        [XmlAttribute]
        public int ScalingUnit { get; set; }
        ///<summary>
        /// Attribute describing the rate in units of the scaling unit.
        /// </summary>
        [Category(Constants.CATData)]
        [XmlAttribute]
        public long Rate { get; set; }
        /// <summary>
        /// List of the names of the measurements contained in the frame.
        /// </summary>
        [Category(Constants.CATData)]
        public List<string> References { get; set; }
        /// <summary>
        /// Gets references nodes for this node type within the ASAP2 hierarchy.
        /// </summary>
        [Category(Constants.CATData)]
        [XmlIgnore]
        [Description("The list of refenced nodes within the ASAP2 hierarchy.")]
        public A2LNODE[] ReferencedNodes
        {
            get
            {
                // An empty array is returned when References is null.
                var nodes = new List<A2LNODE>(null == this.References ? 0 : this.References.Count);
                if (null == this.References)
                    return nodes.ToArray();
                A2LPROJECT project = this.getParent<A2LPROJECT>();
                // The nodes follow the order of References. A name not found in the project's
                // measurement dictionary is skipped and stays in References.
                for (int i = 0; i < this.References.Count; i++)
                {
                    A2LMEASUREMENT m;
                    if (project.MeasDict.TryGetValue(this.References[i], out m))
                        nodes.Add(m);
                }
                return nodes.ToArray();
            }
        }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            // Name, description, scaling unit and rate are positional and must come first, in this
            // order.
            base.Name = parameterList[offset++];
            Description = parameterList[offset++].unescapeStr();
            ScalingUnit = (int)parameterList[offset++].parse2IntVal();
            Rate = parameterList[offset++].parse2IntVal();
            while (offset < parameterList.Count)
            {
                if (parameterList[offset++] == "FRAME_MEASUREMENT")
                {
                    References = new List<string>();
                    // i and offset advance together. Every token after FRAME_MEASUREMENT becomes a
                    // reference, and the outer loop then ends.
                    for (int i = offset; i < parameterList.Count; i++)
                    {
                        References.Add(parameterList[offset++]);
                    }
                }

            }
            return true;
        }

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
            => getDescriptionAndAnnotation(this.Description, addUserObjects, maxLines);
    }
}
