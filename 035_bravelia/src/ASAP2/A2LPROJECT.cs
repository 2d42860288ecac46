/*
 * The root node of a parsed ASAP2 description. It holds the project name and description and
 * exposes name-keyed dictionaries over module contents, which other code fills through internal
 * setters. After parsing, buildRefs initialises each module, maps characteristics to the functions
 * that define them, and then expands INSTANCE nodes into concrete address nodes. Writing emits a
 * file header before the node tree, sorting reorders children, and optimize removes record
 * layouts, value tables and conversion methods that are unreferenced or that tryOptimize matches
 * to another one, rewriting references to point at the surviving name.
 */
using bravelia.ASAP2.Formulas;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Implements the reference-building parser interface explicitly, so buildRefs is reachable
    /// only through an IA2LRefBuilder reference.
    /// </summary>
    public sealed class A2LPROJECT : A2LNAMEDNODE, IA2LDescription, ParserInterfaces.IA2LRefBuilder
    {
        public A2LPROJECT()
        {
            // Only this constructor sets Type; the copy and line-number constructors leave it to
            // the base class.
            Type = A2LType.PROJECT;
        }

        /// <summary>
        /// Copy constructor; all copying is done by the base constructor.
        /// </summary>
        public A2LPROJECT(A2LPROJECT node, A2LNODE parent) : base(node, parent) { }

        internal A2LPROJECT(int startLine) : base(startLine) { }

        /// <summary>
        /// Raised by getAdditionalInfo so subscribers can append text to a node's description.
        /// </summary>
        public event EventHandler<AdditiveDescriptionEventArgs> GetAdditiveDescription;
        /// <summary>
        /// Raised through the two checkModelChanged overloads; nothing happens when there are no
        /// subscribers.
        /// </summary>
        public event EventHandler<ModelChangedEventArgs> ModelChanged;

        [Category("Data"), XmlAttribute, Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description { get; set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LMEASUREMENT dictionary.")]
        public IDictionary<string, A2LMEASUREMENT> MeasDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LCHARACTERISTIC dictionary.")]
        public IDictionary<string, A2LRECORD_LAYOUT_REF> CharDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LFUNCTION dictionary.")]
        public IDictionary<string, A2LREFBASE> FuncDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LGROUP dictionary.")]
        public IDictionary<string, A2LREFBASE> GroupDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LCOMPU_METHOD dictionary.")]
        public IDictionary<string, A2LCOMPU_METHOD> CompDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LRECORD_LAYOUT dictionary.")]
        public IDictionary<string, A2LRECORD_LAYOUT> RecLayDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LCOMPU_TAB dictionary.")]
        public IDictionary<string, A2LCOMPU_TAB> CompTabDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LCOMPU_VTAB dictionary.")]
        public IDictionary<string, A2LCOMPU_VTAB> CompVTabDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LCOMPU_VTABRANGE dictionary.")]
        public IDictionary<string, A2LCOMPU_VTAB_RANGE> CompVTabRangeDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LUNIT dictionary.")]
        public IDictionary<string, A2LUNIT> UnitDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LVIRTUAL dictionary.")]
        public IDictionary<string, A2LVIRTUAL> VirtualDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LBLOB dictionary.")]
        public IDictionary<string, A2LBLOB> BlobDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LTYPEDEF dictionary.")]
        public IDictionary<string, A2LTYPEDEF> TypeDefDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LINSTANCE dictionary.")]
        public IDictionary<string, A2LINSTANCE> InstanceDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2TRANSFORMER dictionary.")]
        public IDictionary<string, A2LTRANSFORMER> TransformerDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("The A2LFormula dictionary (Contains an instance of A2LFormula for each SYSTEM_CONSTANT, FORMULA/FORMULA_INV).")]
        public A2LFormulaDict FormulaDict { get; internal set; }

        [Category("Data"), XmlIgnore]
        [Description("Maps characteristics to it's defining function.")]
        public IDictionary<A2LRECORD_LAYOUT_REF, A2LFUNCTION> DefFunctionDict;

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // PROJECT  ::=
            // /begin PROJECT name_project long_identifier
            //        [A2ML_VERSION]
            //        HEADER
            //        [MODULE]
            // /end PROJECT

            // A2ML_VERSION  ::=
            // /begin A2ML_VERSION version_no upgrade_no
            // /end A2ML_VERSION

            // HEADER ::=
            // /begin HEADER long_identifier
            //        [VERSION]
            //        [PROJECT_NO]
            // /end HEADER

            // VERSION  ::=
            // /begin VERSION identifier
            // /end VERSION

            // PROJECT_NO  ::=
            // /begin PROJECT_NO identifier
            // /end PROJECT_NO

            Name = parameterList[startIndex];
            // The first two parameters from startIndex are taken as name and escaped description,
            // so the list needs at least startIndex + 2 entries; later parameters are ignored and
            // the result is always true.
            Description = parameterList[startIndex + 1].unescapeStr();
            return true;
        }

        internal string getAdditionalInfo(A2LNODE sender)
        {
            // Returns null, not an empty string, when nobody handles the event.
            if (GetAdditiveDescription == null)
            {
                return null;
            }
            var e = new AdditiveDescriptionEventArgs();
            // All subscribers share one args object, so the last handler to set
            // DescriptionAddition decides the result.
            GetAdditiveDescription(sender, e);
            return e.DescriptionAddition;
        }

        /// <summary>
        /// Gathers the offset link names of address nodes across all modules; the set collapses
        /// names that appear more than once.
        /// </summary>
        public HashSet<string> getSymbols()
        {
            var symbols = new HashSet<string>();
            foreach (var mod in getNodeList<A2LMODULE>())
            {
                string separator = mod.RefVariantCoding?.VAR_SEPARATOR;
                foreach (var addr in mod.enumChildNodes<A2LADDRESS>())
                {
                    // Nodes flagged IsInstanced are left out, so only directly declared addresses
                    // contribute symbols.
                    if (!addr.IsInstanced)
                    {
                        symbols.Add(addr.getOffsetLinkName(out _));
                    }
                }
            }
            return symbols;
        }

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Delegates to the extension overload, passing this project's own Description.
            return this.getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }

        /// <summary>
        /// Order matters here: modules are initialised first, then DefFunctionDict is built, and
        /// instance expansion runs last.
        /// </summary>
        void ParserInterfaces.IA2LRefBuilder.buildRefs(A2LParser parser)
        {
            foreach (var module in getNodeList<A2LMODULE>())
            {
                A2LMOD_PAR modPar = null;
                A2LMOD_COMMON modCommon = null;
                A2LVARIANT_CODING varCoding = null;
                // If a module has several children of one kind, the last one wins; absent kinds
                // stay null, and initModPar is still called even when the module has no children.
                if (module.Childs != null)
                {
                    foreach (var child in module.Childs)
                    {
                        switch (child.Type)
                        {
                            case A2LType.MOD_PAR:
                                modPar = (A2LMOD_PAR)child;
                                break;
                            case A2LType.MOD_COMMON:
                                modCommon = (A2LMOD_COMMON)child;
                                break;
                            case A2LType.VARIANT_CODING:
                                varCoding = (A2LVARIANT_CODING)child;
                                break;
                        }
                    }
                }
                module.initModPar(parser, modPar, modCommon, varCoding);
            }

            DefFunctionDict = new Dictionary<A2LRECORD_LAYOUT_REF, A2LFUNCTION>();
            // Maps every characteristic named in a function's DEF_CHARACTERISTIC to that function;
            // if two functions list the same name, the one enumerated later overwrites the
            // earlier.
            foreach (A2LFUNCTION function in FuncDict.Values)
            {
                var defChars = function.getNode<A2LDEF_CHARACTERISTIC>()?.References;
                if (defChars != null)
                {
                    foreach (var item in defChars)
                    {
                        // Names not found in CharDict are skipped without any message.
                        if (CharDict.TryGetValue(item, out var rlr))
                        {
                            DefFunctionDict[rlr] = function;
                        }
                    }
                }
            }

            // Create instances
            createInstances(parser);
        }

        internal void checkModelChanged(A2LChangedType changedType, A2LNODE node)
        {
            ModelChanged?.Invoke(this, new ModelChangedEventArgs(changedType, node));
        }

        internal void checkModelChanged(A2LChangedType changedType, IEnumerable<A2LNODE> nodes)
        {
            ModelChanged?.Invoke(this, new ModelChangedEventArgs(changedType, nodes));
        }

        /// <summary>
        /// Expand TYPEDEFs and create&#160;instances.
        /// </summary>
        /// <param name="parser"></param>
        private void createInstances(A2LParser parser)
        {
            // Expands each INSTANCE into one or more concrete address nodes built from its TYPEDEF
            // and appends them to the owning module.
            foreach (var module in getNodeList<A2LMODULE>())
            {
                foreach (var instance in module.getNodeList<A2LINSTANCE>())
                {
                    var typedef = instance.RefTypedef;
                    if (typedef == null)
                    {
                        // A missing typedef is reported as an error and that instance is skipped;
                        // the other instances still expand.
                        parser.onParserMessage(
                            new ParserEventArgs(typedef, MessageType.Error, string.Format(Properties.Resources.strMissingTypedef, instance.TypedefName)));
                        continue;
                    }

                    // The element count is the product of all matrix dimensions, e.g. {2,3} gives
                    // 6. Without MatrixDim there is one element with no index suffix and no
                    // address change; any zero dimension yields no elements.
                    int matrixDimAll = 1;
                    int[] mIndex = null;
                    if (instance.MatrixDim != null)
                    {
                        foreach (int dim in instance.MatrixDim)
                        {
                            matrixDimAll *= dim;
                        }
                        mIndex = new int[instance.MatrixDim.Length];
                    }

                    for (int i = 0; i < matrixDimAll; i++)
                    {
                        A2LADDRESS addr;
                        // The typedef's kind selects the node class; any other typedef kind
                        // produces nothing for every iteration.
                        if (typedef is A2LTYPEDEF_BLOB)
                        {
                            addr = new A2LBLOB(module, instance, (A2LTYPEDEF_BLOB)typedef);
                        }
                        else if (typedef is A2LTYPEDEF_MEASUREMENT)
                        {
                            addr = new A2LMEASUREMENT(module, instance, (A2LTYPEDEF_MEASUREMENT)typedef);
                        }
                        else if (typedef is A2LTYPEDEF_AXIS)
                        {
                            addr = new A2LAXIS_PTS(module, instance, (A2LTYPEDEF_AXIS)typedef);
                        }
                        else if (typedef is A2LTYPEDEF_CHARACTERISTIC)
                        {
                            addr = new A2LCHARACTERISTIC(module, instance, (A2LTYPEDEF_CHARACTERISTIC)typedef);
                        }
                        else
                        {
                            continue;
                        }

                        if (mIndex != null)
                        {
                            // Builds a suffix such as "[1][2]" from the current index tuple and
                            // appends it to the node name.
                            var idxSB = new StringBuilder();
                            for (int j = 0; j < mIndex.Length; j++)
                            {
                                idxSB.Append($"[{mIndex[j]}]");
                            }
                            addr.Name += idxSB.ToString();
                            // Element i sits i element-sizes past the instance address, e.g. base
                            // 0x1000, size 4, i = 5 gives 0x1014; the long arithmetic is truncated
                            // to uint.
                            addr.Address = (uint)((long)instance.Address + i * addr.getMemorySize());
                            // Advances the index with the last dimension fastest: for {2,3} the
                            // order is [0][0], [0][1], [0][2], [1][0], and so on. This row-major
                            // order matches the linear i used for the address, and after the final
                            // element every index wraps to 0.
                            for (int j = mIndex.Length - 1; j >= 0; j--)
                            { // Set index like odometer
                                if (mIndex[j] == instance.MatrixDim[j] - 1)
                                {
                                    mIndex[j] = 0; // reset to zero and lop over to next dimension
                                }
                                else
                                {
                                    mIndex[j]++; // increment
                                    break;
                                }
                            }

                        }
                        // Generated nodes are appended to the module's children, after the nodes
                        // that were already there.
                        module.Childs.Add(addr);
                    }
                }
            }
        }

        internal void write(StreamWriter sw, string infoDetails, int rounding, int decimalPlaces, HashSet<string> refBlocks)
        {
            try
            {
                // A value of -1 selects the defaults 1 and 71 respectively.
                rounding = rounding == -1 ? 1 : rounding;
                decimalPlaces = decimalPlaces == -1 ? 71 : decimalPlaces;

                // The header comment carries the application name, version, the current date and
                // time, and the optional info details; the ASAP2_VERSION line is filled from
                // rounding and decimalPlaces.
                sw.WriteLine("/*\r\n   Written by {0} v{1}\r\n   {2} {3} {4}\r\n*/\r\n\r\nASAP2_VERSION {5} {6}",
                    bravelia.Helpers.Extensions.AppName,
                    bravelia.Helpers.Extensions.AppVersion?.ToString(),
                    DateTime.Now.ToShortDateString(),
                    DateTime.Now.ToShortTimeString(),
                    string.IsNullOrEmpty(infoDetails) ? string.Empty : "\n   " + infoDetails,
                    rounding,
                    decimalPlaces);

                base.beginWrite(sw);
                string description = getContextIndent(this, true);
                A2LNODE.write(sw, description, true, null, A2LNODE.escapeStr(Description));
            }
            catch (Exception ex)
            {
                // Any failure while writing the header or the project line is rethrown wrapped in
                // a WriterException that names this node.
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // The node body is written whether or not the header part threw; an exception
                // thrown here replaces one that is already propagating.
                base.writeNode(sw, rounding, decimalPlaces, refBlocks);
            }
        }

        /// <summary>
        /// Sorts the project's children and the children of the module returned by
        /// getNode&lt;A2LMODULE&gt; with the chosen comparison; any other mode leaves the order
        /// unchanged.
        /// </summary>
        internal void sortforWriting(WriterSortMode m)
        {
            switch (m)
            {
                case WriterSortMode.ByName:
                    // List.Sort is not stable, so children that compare equal may change their
                    // relative order.
                    Childs.Sort((p, q) => sortByName(p, q));
                    getNode<A2LMODULE>().Childs.Sort((p, q) => sortByName(p, q));
                    break;
                case WriterSortMode.ByTypeAndName:
                    Childs.Sort((p, q) => sortByTypeAndName(p, q));
                    getNode<A2LMODULE>().Childs.Sort((p, q) => sortByTypeAndName(p, q));
                    break;
                case WriterSortMode.ByAddressAndName:
                    Childs.Sort((p, q) => sortByAddressAndName(p, q));
                    getNode<A2LMODULE>().Childs.Sort((p, q) => sortByAddressAndName(p, q));
                    break;
                default:
                    break;
            }
        }

        internal void optimize(A2LParser parser, bool ignoreCase)
        {
            // Case sensitivity only affects the comparisons made inside each tryOptimize call.
            var comparer = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;

            // Record layouts go first, then value tables, then conversion methods, so conversion
            // methods are compared after their table references have already been rewritten by
            // optimizeVTabs.
            optimizeRecordLayouts(parser, comparer);
            optimizeVTabs(parser, comparer);
            optimizeCompMethod(parser, comparer);
        }

        private void optimizeCompMethod(A2LParser parser, StringComparison strComp)
        {
            // Removals go into this copy so that CompDict itself is not modified while it is being
            // enumerated, which would throw.
            var nameDict = CompDict.ToDictionary(k => k.Key, v => v.Value);
            foreach (var method in CompDict)
            {
                var node = method.Value;
                var refNodes = node.getRefNodes();
                // A conversion method that nothing references is removed from its parent and from
                // the copy, and an info message is reported.
                if (!refNodes.Any())
                {
                    node.Parent.Childs.Remove(node);
                    nameDict.Remove(node.Name);
                    parser.onParserMessage(new ParserEventArgs(
                        node, MessageType.Info, string.Format(Properties.Resources.strOptimizeRemoveUnref, node.Name)));
                    continue;
                }

                // The copy passed to tryOptimize no longer contains methods removed earlier in
                // this loop, so a replacement is always chosen from the survivors.
                if (node.tryOptimize(nameDict, strComp, out var replaceCompRef))
                {
                    parser.onParserMessage(new ParserEventArgs(
                        node, MessageType.Info, string.Format(Properties.Resources.strOptimizeReplaced, replaceCompRef)));

                    // Every referencing node is cast to A2LCONVERSION_REF, and a node of any other
                    // type throws InvalidCastException.
                    foreach (A2LCONVERSION_REF refNode in refNodes)
                    {
                        if (refNode is A2LCHARACTERISTIC ch)
                        {
                            // A characteristic keeps conversions that name something else; only
                            // its own Conversion and its axis descriptors that match the removed
                            // name are redirected.
                            if (ch.Conversion == node.Name)
                            {
                                ch.Conversion = replaceCompRef;
                            }
                            foreach (var axis in ch.enumChildNodes<A2LAXIS_DESCR>())
                            {
                                if (axis.Conversion == node.Name)
                                {
                                    axis.Conversion = replaceCompRef;
                                }
                            }
                        }
                        else
                        {
                            refNode.Conversion = replaceCompRef;
                        }
                    }

                    // The replaced method is removed only after all of its references have been
                    // redirected.
                    node.Parent.Childs.Remove(node);
                    nameDict.Remove(node.Name);
                }
            }

            // The filtered copy becomes the new dictionary, so entries removed above disappear
            // from lookups.
            CompDict = nameDict;
        }

        private void optimizeRecordLayouts(A2LParser parser, StringComparison strComp)
        {
            // Works the same way as optimizeCompMethod, except that references are record-layout
            // links.
            var nameDict = RecLayDict.ToDictionary(k => k.Key, v => v.Value);
            foreach (var recp in RecLayDict)
            {
                var node = recp.Value;
                var refNodes = node.getRefNodes();
                if (!refNodes.Any())
                {
                    node.Parent.Childs.Remove(node);
                    nameDict.Remove(node.Name);
                    parser.onParserMessage(new ParserEventArgs(
                       node, MessageType.Info, string.Format(Properties.Resources.strOptimizeRemoveUnref, recp.Key)));

                    continue;
                }

                // When a replacement is found, every referencing node is treated as
                // A2LRECORD_LAYOUT_REF; one of any other type would cause a NullReferenceException
                // through the as-cast.
                if (node.tryOptimize(nameDict, strComp, out var replaceRecRef))
                {
                    parser.onParserMessage(new ParserEventArgs(
                        node, MessageType.Info, string.Format(Properties.Resources.strOptimizeReplaced, replaceRecRef)));

                    foreach (var prnode in refNodes)
                    {
                        (prnode as A2LRECORD_LAYOUT_REF).RecordLayout = replaceRecRef;
                    }
                    node.Parent.Childs.Remove(node);
                    nameDict.Remove(node.Name);
                }
            }

            // Unreferenced and replaced record layouts are now gone from RecLayDict.
            RecLayDict = nameDict;
        }

        private void optimizeVTabs(A2LParser parser, StringComparison strComp)
        {
            // Works like the other optimizers, but over COMPU_VTAB nodes.
            var nameDict = CompVTabDict.ToDictionary(k => k.Key, v => v.Value);
            foreach (var method in CompVTabDict)
            {
                var node = method.Value;
                var refNodes = node.getRefNodes();
                if (!refNodes.Any())
                {
                    node.Parent.Childs.Remove(node);
                    nameDict.Remove(node.Name);
                    parser.onParserMessage(new ParserEventArgs(
                        node, MessageType.Info, string.Format(Properties.Resources.strOptimizeRemoveUnref, node.Name)));
                    continue;
                }

                if (node.tryOptimize(nameDict, strComp, out var replaceVTabRef))
                {
                    parser.onParserMessage(new ParserEventArgs(
                        node, MessageType.Info, string.Format(Properties.Resources.strOptimizeReplaced, replaceVTabRef)));

                    // Value tables are referenced only through conversion methods here, so each
                    // referencing method's CompuTabRef is pointed at the surviving table.
                    foreach (A2LCOMPU_METHOD refNode in refNodes)
                    {
                        refNode.CompuTabRef = replaceVTabRef;
                    }

                    node.Parent.Childs.Remove(node);
                    nameDict.Remove(node.Name);
                }
            }

            // The filtered copy replaces CompVTabDict.
            CompVTabDict = nameDict;
        }
    }
}
