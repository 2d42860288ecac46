/*
 * Holds the description, conversion type and default-value text shared by the conversion table
 * blocks. It reads the first three positional parameters of such a block and writes its opening
 * lines. Derived tables call writeBase before writing their own entries, and they rely on
 * parseParameterList having consumed exactly three parameters.
 */
using bravelia.ASAP2.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Base class of the ASAP2 conversion table blocks
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class A2LCOMPU_TAB_BASE : A2LNAMEDNODE, IA2LDescription
    {
        #region Constructor
        protected internal A2LCOMPU_TAB_BASE()
        {
        }

        /// <summary>
        /// Copies only the shared fields; each derived copy constructor copies its own table
        /// contents.
        /// </summary>
        protected internal A2LCOMPU_TAB_BASE(A2LCOMPU_TAB_BASE node, A2LNODE parent) : base(node, parent) // copy
        {
            Description = node.Description;
            ConversionType = node.ConversionType;
            DefaultValue = node.DefaultValue;
        }

        protected internal void writeBase(StreamWriter wr)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            write(wr, indent, true, null, escapeStr(Description));
            // A2LCOMPU_VTAB_RANGE blocks get no conversion type line, while every other table gets
            // one.
            if (!(this is A2LCOMPU_VTAB_RANGE))
            {
                writeValue(wr, indent, null, ConversionType.ToString());
            }
        }
        #endregion

        internal A2LCOMPU_TAB_BASE(Int32 startLine) : base(startLine) { }

        [Category("Data"), XmlAttribute]
        [Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description { get; set; }

        [Category("Data"), XmlAttribute]
        public CONVERSION_TYPE ConversionType { get; set; }

        [Category("Data"), XmlAttribute]
        [DefaultValue(null)]
        public string DefaultValue { get; set; }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, Int32 startIndex)
        {
            int i = startIndex;
            Name = parameterList[i++];
            Description = parameterList[i++].unescapeStr();
            ConversionType = parameterList[i++].parseEnum<CONVERSION_TYPE>(parser, this, false);
            return true;
        }

        public override IEnumerable<A2LNODE> getRefNodes()
        {
            // Filters the project's CompDict lazily for methods whose RefCompuTab is this node.
            // Enumerating the result makes each method resolve its table reference if it is not
            // already cached.
            return this.getParent<A2LPROJECT>().CompDict.Values.Where(c => c.RefCompuTab == this);
        }

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }
    }
}
