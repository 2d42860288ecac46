/*
 * Models one component of a structure type definition: a name, a referenced typedef name, an
 * address offset, and an optional layout, matrix dimension and symbol-type link.
 * parseParameterList fills it from a flat token list whose first three entries are positional and
 * whose remaining entries are keyword-led. writeNode emits the same fields in the same order, and
 * writes the optional ones only when they are set. RefTypedef resolves the typedef name lazily
 * against the project's TypeDefDict and keeps the result until TypedefName changes.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Serialization;


namespace bravelia.ASAP2
{
    public sealed class A2LSTRUCTURE_COMPONENT : A2LNAMEDNODE
    {
        /// <summary>
        /// Name of the referenced typedef; RefTypedef uses it as the lookup key.
        /// </summary>
        string m_TypedefName;
        /// <summary>
        /// Cached lookup result. The TypedefName setter clears it, so a renamed reference is
        /// resolved again on the next read.
        /// </summary>
        A2LTYPEDEF m_RefTypedef;
        uint m_Offset;
        INDEX_MODE m_Layout;
        int[] m_MatrixDim;
        string m_SymbolTypeLink;


        public A2LSTRUCTURE_COMPONENT()
        {
            // UInt32.MaxValue matches the DefaultValue on AddressOffset, so an offset that was
            // never set counts as the default.
            m_Offset = UInt32.MaxValue;
            Type = A2LType.STRUCTURE_COMPONENT;
        }


        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // Positional values come first, in the order the parser reads them: typedef name,
                // then the offset in hex. The optional keywords follow only when they differ from
                // their unset state.
                var indent = getContextIndent(this, true);
                wr.WriteLine();
                writeValue(wr, indent, null, m_TypedefName);
                writeValue(wr, indent, null, A2LNODE.toHex(AddressOffset));
                if (m_Layout != INDEX_MODE.NotSet)
                    write(wr, indent, false, A2LNODE.A2LC_Layout, m_Layout.ToString());
                if (MatrixDim != null)
                    writeMatrixDim(wr, major, minor, indent, MatrixDim);
                if (!String.IsNullOrEmpty(SymbolTypeLink))
                    write(wr, indent, false, A2LNODE.A2LC_SymbolTypeLink, SymbolTypeLink);
            }
            catch (Exception e)
            {
                throw new WriterException(this, string.Empty, e);
            }
            finally
            {
                // Runs even when a write above fails, before the wrapped WriterException leaves
                // the method.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }


        internal A2LSTRUCTURE_COMPONENT(int startLine) : base(startLine)
        {
            // Keeps the same offset default and type as the public constructor.
            m_Offset = UInt32.MaxValue;
            Type = A2LType.STRUCTURE_COMPONENT;
        }


        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(UInt32), "0xFFFFFFFF")]
        [XmlAttribute]
        [Category("Data")]
        public UInt32 AddressOffset
        {
            get { return m_Offset; }
            set { m_Offset = value; }
        }


        [XmlAttribute]
        [TypeConverter(typeof(Helpers.TCTypedefRef))]
        [Category("Data")]
        public string TypedefName
        {
            get { return m_TypedefName; }
            set
            {
                m_TypedefName = value;
                m_RefTypedef = null;
            }
        }


        [DefaultValue(INDEX_MODE.NotSet)]
        [Category("Data")]
        [XmlAttribute]
        public INDEX_MODE Layout
        {
            get { return m_Layout; }
            set { m_Layout = value; }
        }


        [Category("Data")]
        public int[] MatrixDim
        {
            get { return m_MatrixDim; }
            set { m_MatrixDim = value; }
        }


        [XmlIgnore]
        [ReadOnly(true)]
        [Category("Data")]
        public A2LTYPEDEF RefTypedef
        {
            get
            {
                // While the cache stays null, each read repeats the lookup, so a typedef added to
                // the project later is still found.
                if (m_RefTypedef == null)
                    getParent<A2LPROJECT>().TypeDefDict.TryGetValue(m_TypedefName, out m_RefTypedef);
                return m_RefTypedef;
            }
        }


        [XmlAttribute]
        [Category("Data.Link")]
        public string SymbolTypeLink
        {
            get { return m_SymbolTypeLink; }
            set { m_SymbolTypeLink = value; }
        }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The three entries from startIndex are positional: name, typedef name and address
            // offset.
            Name = parameterList[i++];
            // Assigned to the field, bypassing the setter, which would only clear a cache that is
            // still empty at this point.
            m_TypedefName = parameterList[i++];
            AddressOffset = (uint)parameterList[i++].parse2IntVal();

            while (i < parameterList.Count)
            {
                // Each keyword is consumed together with its value. With LAYOUT at index 3, its
                // value is read at 4 and the loop resumes at 5. A keyword not listed here consumes
                // only itself and is skipped.
                switch (parameterList[i++])
                {
                    case A2LC_Layout:
                        Layout = parameterList[i++].parseEnum<INDEX_MODE>(parser, this, false);
                        break;
                    case A2LC_MatrixDim:
                        // i is passed by reference, so parseIntArray decides where the loop
                        // resumes.
                        MatrixDim = A2LParser.parseIntArray(ref i, ref parameterList);
                        break;
                    case A2LC_SymbolTypeLink:
                        SymbolTypeLink = parameterList[i++];
                        break;
                }
            }

            return true;
        }

    }
}
