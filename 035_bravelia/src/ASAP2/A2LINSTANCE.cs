/*
 * Represents an instance of a named typedef placed at an address. Parsing reads the typedef name
 * and address by position, then optional keywords, and writing emits them back in that order.
 * RefTypedef caches the typedef found in the project's TypeDefDict, and setting TypedefName clears
 * that cache. The description fallback and the search for generated nodes in getRefNodes both
 * build on this link.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public sealed class A2LINSTANCE : A2LADDRESS
    {
        /// <summary>
        /// Parsing assigns this field directly rather than through TypedefName, so the cached
        /// reference is not cleared there.
        /// </summary>
        string mTypedefName;
        /// <summary>
        /// Holds the cached result of the TypeDefDict lookup; null means it has not been looked up
        /// yet or was not found.
        /// </summary>
        A2LTYPEDEF mRefTypedef;

        public A2LINSTANCE()
        {
            Type = A2LType.INSTANCE;
        }

        /// <summary>
        /// Writes the description, typedef name and hex address by position, then the base values.
        /// After that come the layout, the read-write flag and the matrix dimensions, each only
        /// when set. Errors are wrapped in a WriterException, and base.writeNode runs in finally
        /// regardless.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string s = getContextIndent(this, true);

                wr.WriteLine();
                write(wr, s, true, null, escapeStr(Description));
                writeValue(wr, s, null, TypedefName);
                writeValue(wr, s, null, toHex(Address));
                writeBaseValues(wr, s);
                if (Layout != INDEX_MODE.NotSet) { write(wr, s, false, A2LC_Layout, Layout.ToString()); }
                if (ReadWrite) { write(wr, s, false, null, A2LC_ReadWrite); }
                if (MatrixDim != null) { writeMatrixDim(wr, major, minor, s, MatrixDim); }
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

        internal A2LINSTANCE(int startLine) : base(startLine)
        {
        }

        [Category("Data")]
        [TypeConverter(typeof(TCTypedefRef))]
        [XmlAttribute]
        public string TypedefName
        {
            get { return mTypedefName; }
            set
            {
                mTypedefName = value;
                // Dropping the cached reference makes the next RefTypedef read look up the new
                // name.
                mRefTypedef = null;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(INDEX_MODE.NotSet)]
        public INDEX_MODE Layout { get; set; }

        [DefaultValue(false)]
        [Category("Data")]
        [XmlAttribute]
        public bool ReadWrite { get; set; }

        [Category("Data")]
        public int[] MatrixDim { get; set; }

        [XmlIgnore, ReadOnly(true)]
        [Category("Data")]
        public A2LTYPEDEF RefTypedef
        {
            get
            {
                // A failed lookup leaves the reference null, so every read repeats the lookup
                // until a typedef with that name exists.
                if (mRefTypedef == null)
                    getParent<A2LPROJECT>().TypeDefDict.TryGetValue(mTypedefName, out mRefTypedef);
                return mRefTypedef;
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            int i = startIndex + 2;

            // The typedef name and the address sit at fixed positions, two tokens past startIndex
            // and before any keywords.
            mTypedefName = parameterList[i++];
            Address = (uint)parameterList[i++].parse2IntVal();

            while (i < parameterList.Count)
            {
                string token = parameterList[i++];

                switch (token)
                {
                    case A2LC_Layout:
                        Layout = bravelia.ASAP2.Helpers.Extensions.parseEnum<INDEX_MODE>(parameterList[i++], parser, this);
                        break;
                    case A2LC_EcuAdrExt:
                        AddressExtension = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_DisplayId:
                        mDisplayName = parameterList[i++];
                        break;
                    case A2LC_MaxRefresh:
                        MaxRefreshUnit = (ScalingUnits)(int)parameterList[i++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[i++];
                        SymbolOffset = (int)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_ModelLink:
                        ModelLink = parameterList[i++];
                        break;
                    case A2LC_CalAccess:
                        CalibAccess = bravelia.ASAP2.Helpers.Extensions.parseEnum<CALIBRATION_ACCESS>(parameterList[i++], parser, this);
                        break;
                    // This is a flag keyword with no argument, so no extra token is consumed.
                    case A2LC_ReadWrite:
                        ReadWrite = true;
                        break;
                    case A2LC_MatrixDim:
                        // parseIntArray moves i past the integers it consumes, because i is passed
                        // by ref.
                        MatrixDim = A2LParser.parseIntArray(ref i, ref parameterList); ;
                        break;
                }
            }
            return true;
        }

        public override int getMemorySize()
        {
            return 0;
        }

        string getDefaultDescription()
        {
            string s = Description;
            // Falls back to the typedef's description only when this node's own description is
            // null or empty and the typedef resolves. Otherwise it returns the node's own value,
            // which may be empty.
            if (string.IsNullOrEmpty(s) && RefTypedef != null)
            {
                return RefTypedef.Description;
            }
            return s;
        }
        /// <summary>
        /// Collects the direct children of every module in the project that are marked IsInstanced
        /// and whose RefInstance is this node. Each such child is cast to A2LADDRESS, so an
        /// instanced child of another type would throw InvalidCastException. Nodes nested below the
        /// module's children are not searched.
        /// </summary>
        public sealed override IEnumerable<A2LNODE> getRefNodes()
        {
            List<A2LNODE> list = new List<A2LNODE>();
            foreach (A2LMODULE module in getParent<A2LPROJECT>().getNodeList<A2LMODULE>())
            {
                foreach (A2LNODE node in module.Childs)
                {
                    if (node.IsInstanced && ((A2LADDRESS)node).RefInstance == this)
                        list.Add(node);
                }
            }
            return list;
        }
        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Passes the fallback description, so an instance without its own text shows its
            // typedef's description.
            return getDescriptionAndAnnotation(getDefaultDescription(), addUserObjects, maxLines);                
        }
    }
}
