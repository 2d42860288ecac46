/*
 * Abstract base for ASAP2 characteristic nodes that point to a record layout, holding the layout
 * name, extended limits, step size and the read-only and guard-rail flags. Nodes are built by
 * copying another node or by taking values from a typedef plus the overwrites of an instance, and
 * writeBaseValues emits only the optional keywords that differ from their defaults. The layout and
 * the read-only state are resolved lazily through the enclosing project and module and then
 * cached. calculateSize sums aligned item sizes of a layout. getAddress maps a set of variant
 * criterion values to one of the addresses listed for the allowed combinations.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Xml.Serialization;
using System.ComponentModel;
using bravelia.Helpers;
using System.Runtime.CompilerServices;

namespace bravelia.ASAP2
{
    /// <summary>
    /// RECORD_LAYOUT_REF
    /// </summary>    
    public abstract class A2LRECORD_LAYOUT_REF : A2LCONVERSION_REF
    {
        #region members

        /// <summary>
        /// Name of the record layout, used as the key into the project's RecLayDict when
        /// RefRecordLayout is first read.
        /// </summary>
        protected string mRecordLayout = null;
        /// <summary>
        /// Cached result of isReadOnly; starts as UNDEF, the enum's zero value, and is set on the
        /// first call to isReadOnly.
        /// </summary>
        private RO mIsReadOnly;
        /// <summary>
        /// Cached layout resolved from mRecordLayout; the RecordLayout setter clears it so the next
        /// read looks the name up again.
        /// </summary>
        private A2LRECORD_LAYOUT mRefRecordLayout;

        private enum RO
        {
            UNDEF,
            READ_ONLY,
            READ_WRITE,
        }

        #endregion

        #region constructor

        protected internal A2LRECORD_LAYOUT_REF()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="node"></param>
        /// <param name="parent"></param>
        protected internal A2LRECORD_LAYOUT_REF(A2LRECORD_LAYOUT_REF node, A2LNODE parent)
            : base(node, parent)
        {
            // The two caches are not copied, so the new node resolves its layout and read-only
            // state afresh under its own parent.
            mRecordLayout = node.mRecordLayout;
            MaxDiff = node.MaxDiff;
            ReadOnly = node.ReadOnly;
            GuardRails = node.GuardRails;
            LowerLimitEx = node.LowerLimitEx;
            UpperLimitEx = node.UpperLimitEx;
            StepSize = node.StepSize;
        }

        /// <summary>
        /// Sealed, so derived nodes cannot change which of these optional keywords follow the base
        /// values.
        /// </summary>
        protected internal sealed override void writeBaseValues(StreamWriter wr, string indent)
        {
            base.writeBaseValues(wr, indent);
            if (ReadOnly)
            {
                writeValue(wr, indent, null, A2LC_ReadOnly);
            }
            // Extended limits are written only when either bound differs from the normal one; with
            // LowerLimit 0, UpperLimit 100 and UpperLimitEx 120 the pair is emitted with both
            // bounds formatted by toDec.
            if (LowerLimitEx != LowerLimit || UpperLimit != UpperLimitEx)
            {
                writeValue(wr, indent, null, "EXTENDED_LIMITS " + toDec(LowerLimitEx) + " " + toDec(UpperLimitEx));
            }
            // NaN is the default for StepSize and means no step size, so the keyword is left out.
            if (!double.IsNaN(StepSize))
            {
                writeValue(wr, indent, A2LC_StepSize, toDec(StepSize));
            }
            if (GuardRails)
            {
                writeValue(wr, indent, null, A2LC_GuardRails);
            }
        }

        internal A2LRECORD_LAYOUT_REF(int startLine)
            : base(startLine)
        {
        }

        protected A2LRECORD_LAYOUT_REF(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_RECORDLAYOUT_REF tdRecLayout)
            : base(module, instance, tdRecLayout)
        {
            // Values come from the typedef first; the extended limits may then be replaced by the
            // instance's overwrites below.
            mRecordLayout = tdRecLayout.RecordLayout;
            MaxDiff = tdRecLayout.MaxDiff;
            LowerLimitEx = tdRecLayout.LowerLimitEx;
            UpperLimitEx = tdRecLayout.UpperLimitEx;
            StepSize = tdRecLayout.StepSize;

            // overwrite limits?
            foreach (var overwrite in instance.getNodeList<A2LOVERWRITE>(false))
            {
                // Only overwrites with AxisNo zero or below and both extended bounds given are
                // applied; one with a NaN bound is ignored whole, and a later match replaces an
                // earlier one.
                if (overwrite.AxisNo <= 0 && !double.IsNaN(overwrite.LowerLimitEx) && !double.IsNaN(overwrite.UpperLimitEx))
                {
                    LowerLimitEx = overwrite.LowerLimitEx;
                    UpperLimitEx = overwrite.UpperLimitEx;
                }
            }
        }
        #endregion

        #region properties

        /// <summary>
        /// The RecordLayout specifies the memory layout e. g. item order and data type, e.g. X-axis, Y-axis, Fnc into one data record
        /// </summary>
        [Category("Data"), XmlAttribute]
        public string RecordLayout
        {
            get { return mRecordLayout; }
            // Clearing the cached reference makes RefRecordLayout look up the new name on its next
            // read.
            set { mRecordLayout = value; mRefRecordLayout = null; }
        }

        /// <summary>
        /// Optional attribute. Specifies the maximum difference for valid calibration
        /// </summary>
        [DefaultValue(0d), Category("Data"), XmlAttribute]
        public double MaxDiff { get; set; }

        /// <summary>
        /// The characteristic is readonly or unchangeable.
        /// </summary>
        [DefaultValue(false), Category("Data"), XmlAttribute]
        public bool ReadOnly { get; set; }

        /// <summary>
        /// Attribute extension for example to fulfil MISRA C. Should be used for CURVE and MAP.
        /// </summary>
        [DefaultValue(false), Category("Data"), XmlAttribute]
        public bool GuardRails { get; set; }

        /// <summary>
        /// Extended limits; writeBaseValues and toStringValue compare them with LowerLimit and
        /// UpperLimit to decide whether they differ.
        /// </summary>
        [Category("Data.Limit"), XmlAttribute]
        public double LowerLimitEx { get; set; }

        [Category("Data.Limit"), XmlAttribute]
        public double UpperLimitEx { get; set; }

        [XmlIgnore, Category("Data"), ReadOnly(true)]
        public A2LRECORD_LAYOUT RefRecordLayout
        {
            get
            {
                // The node must sit under an A2LPROJECT once a name is set. A name not found in
                // RecLayDict leaves the cache null, so every read retries the lookup.
                if (mRefRecordLayout == null && !string.IsNullOrEmpty(mRecordLayout))
                {
                    A2LPROJECT project = getParent<A2LPROJECT>();
                    project.RecLayDict.TryGetValue(mRecordLayout, out mRefRecordLayout);
                }
                return mRefRecordLayout;
            }
        }

        /// <summary>
        /// This attribute is used to check the consistency of ECU/ASAP2-Tool description file.
        /// </summary>
        [XmlAttribute, Category("Data")]
        public double StepSize { get; set; } = double.NaN;

        #endregion

        #region Methods

        /// <summary>
        /// A characteristic counts as read-only when its own flag is set or when the memory segment
        /// holding its Address is read-only. The answer is cached after the first call.
        /// </summary>
        public bool isReadOnly()
        {
            if (mIsReadOnly == RO.UNDEF)
            {
                mIsReadOnly = ReadOnly ? RO.READ_ONLY : RO.READ_WRITE;
                if (mIsReadOnly == RO.READ_WRITE)
                {
                    // check memory segment
                    var mem = getMemorySegment();
                    if (mem != null && mem.IsReadOnly)
                    {
                        mIsReadOnly = RO.READ_ONLY;
                    }
                }
            }
            return mIsReadOnly == RO.READ_ONLY;
        }

        /// <summary>
        /// Returns null when there is no module parent, the module has no MOD_PAR, or no listed
        /// memory contains Address.
        /// </summary>
        public IA2LMemory getMemorySegment()
        {
            A2LMODULE mod = getParent<A2LMODULE>();
            if (mod?.RefModPar == null)
            {
                return null;
            }

            var mems = new List<IA2LMemory>(mod.RefModPar.getNodeList<A2LMEMORY_SEGMENT>(false).ToArray());
            // Layout entries are appended after the segments, so the reverse search below tries
            // them first, and among equals the last one listed wins.
            mems.AddRange(mod.RefModPar.getNodeList<A2LMEMORY_LAYOUT>(false).ToArray());

            // iterate in reverse to get the last memory segment
            for (int i = mems.Count - 1; i >= 0; i--)
            {
                IA2LMemory mem = mems[i];
                if (mem.contains(Address))
                {
                    return mem;
                }
            }

            return null;
        }

        public A2LFUNCTION getDefCharacteristicFunction()
        {
            A2LPROJECT project = getParent<A2LPROJECT>();
            A2LFUNCTION func;
            // DefFunctionDict is keyed by the characteristic node itself; no entry yields null.
            if (!project.DefFunctionDict.TryGetValue(this, out func))
            {
                return null;
            }
            return func;
        }

        /// <summary>
        /// Return string value from raw value in dependance of format specified
        /// Uses conversion table, conversion formula and decimal places.
        /// Check for extended limits
        /// </summary>
        /// <param name="rawValue"></param>
        /// <param name="format"></param>
        /// <param name="lowerLimitViolated"></param>
        /// <param name="upperLimitViolated"></param>
        /// <returns></returns>
        public string toStringValue(double rawValue, ValueObjectFormat format,
            out bool lowerLimitViolated, out bool upperLimitViolated,
            out bool lowerLimitExViolated, out bool upperLimitExViolated)
        {
            // Needs RefRecordLayout to resolve, since its FncValues data type is read. The value
            // is formatted against the extended limits first, and against the normal limits only
            // when needed.
            int dc = DecimalCount;
            var compuMethod = RefCompuMethod;
            var recLayout = RefRecordLayout;

            string result = toStringValue(rawValue, format, recLayout.FncValues.DataType,
                compuMethod, dc, LowerLimitEx, UpperLimitEx,
                out lowerLimitExViolated, out upperLimitExViolated);

            // When the extended limits are violated, or equal the normal ones, the normal flags
            // reuse the first result and the helper runs only once.
            lowerLimitViolated = lowerLimitExViolated;
            upperLimitViolated = upperLimitExViolated;
            if (lowerLimitExViolated || upperLimitExViolated || (LowerLimitEx == LowerLimit && UpperLimitEx == UpperLimit))
            {
                return result;
            }

            // Here the extended check passed and the limits differ, so a second call sets the
            // normal flags. With limits 0..100 and extended 0..120, a value the helper places at
            // 110 sets only upperLimitViolated.
            return toStringValue(rawValue, format, recLayout.FncValues.DataType,
                compuMethod, dc, LowerLimit, UpperLimit,
                out lowerLimitViolated, out upperLimitViolated);
        }

        /// <summary>
        /// Sums the byte size of the layout's entries in order, padding the running total with
        /// alignUp before each item. typeAxes gives per-axis point counts; when it is null,
        /// maxAxisPointsForeach is used for axis points and function values count as one.
        /// </summary>
        internal static int calculateSize(int size, A2LRECORD_LAYOUT recordLayout, IList<A2LAXIS_DESCR> typeAxes, int maxAxisPointsForeach)
        {
            int dataSize = 0;
            int i = 0;
            IList<A2LRECORD_LAYOUT.ItemLayoutDesc> c = recordLayout.LayoutEntries;
            // The loop stops at the first entry whose Position is not below size, so size acts as
            // a position bound, not a byte count.
            while (i++ < c.Count && size > c[i - 1].Position)
            {
                A2LRECORD_LAYOUT.ItemLayoutDesc itemLayout = c[i - 1];
                DATA_TYPE dt = itemLayout.DataType;
                int s = dt.getSizeInByte();
                int a = recordLayout.getAlignment(dt);
                if (itemLayout is A2LRECORD_LAYOUT.AxisRescaleLayoutDesc axisRescaleItemLayout)
                {
                    // Rescale entries with indirect addressing add nothing at all to the size.
                    if (axisRescaleItemLayout.AdressType != ADDR_TYPE.DIRECT)
                    {
                        continue;
                    }
                    dataSize = dataSize.alignUp(a);
                    dataSize += s * 2 * axisRescaleItemLayout.MaxNoRescalePairs;
                }
                else if (itemLayout is A2LRECORD_LAYOUT.AxisPtsLayoutDesc axisItemLayout)
                {
                    switch (axisItemLayout.AdressType)
                    {
                        case ADDR_TYPE.DIRECT:
                            dataSize = dataSize.alignUp(a);
                            // Without typeAxes, every direct axis takes maxAxisPointsForeach
                            // points.
                            dataSize += s * (typeAxes != null ? typeAxes[axisItemLayout.AxisIdx].MaxAxisPoints : maxAxisPointsForeach);
                            break;
                        case ADDR_TYPE.PBYTE:
                            // Pointer entries add the pointer width. A byte pointer is not
                            // aligned, while the wider ones use the alignment of the matching
                            // integer type.
                            dataSize++;
                            break;
                        case ADDR_TYPE.PWORD:
                            dataSize = dataSize.alignUp(recordLayout.getAlignment(DATA_TYPE.UWORD));
                            dataSize += 2;
                            break;
                        case ADDR_TYPE.PLONG:
                            dataSize = dataSize.alignUp(recordLayout.getAlignment(DATA_TYPE.ULONG));
                            dataSize += 4;
                            break;
                        case ADDR_TYPE.PLONGLONG:
                            dataSize = dataSize.alignUp(recordLayout.getAlignment(DATA_TYPE.A_INT64));
                            dataSize += 8;
                            break;
                    }
                }
                else if (itemLayout is A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc noaxisItemLayout)
                {
                    dataSize = dataSize.alignUp(a);
                    dataSize += s;
                }
                else if (itemLayout is A2LRECORD_LAYOUT.FncValuesLayoutDesc fncValuesItemLayout)
                {
                    switch (fncValuesItemLayout.AdressType)
                    {
                        case ADDR_TYPE.DIRECT:
                            dataSize = dataSize.alignUp(a);
                            int fs = s;
                            // The function-value count is the product of every axis's
                            // MaxAxisPoints. The alternate index modes double the count of axis 0
                            // (X) or axis 1 (Y). Example: 2-byte values, axes of 8 and 4 points,
                            // ALTERNATE_WITH_X gives 2*4*(8*2) = 128 bytes.
                            if (typeAxes != null)
                            {
                                for (int j = typeAxes.Count - 1; j >= 0; j--)
                                {
                                    int ml = typeAxes[j].MaxAxisPoints;
                                    switch (fncValuesItemLayout.IndexMode)
                                    {
                                        case INDEX_MODE.ALTERNATE_WITH_X:
                                            if (j == 0)
                                            {
                                                ml *= 2;
                                            }
                                            break;
                                        case INDEX_MODE.ALTERNATE_WITH_Y:
                                            if (j == 1)
                                            {
                                                ml *= 2;
                                            }
                                            break;
                                        default: break;
                                    }
                                    fs *= ml;
                                }
                            }
                            dataSize += fs;
                            break;
                        case ADDR_TYPE.PBYTE:
                            dataSize++;
                            break;
                        case ADDR_TYPE.PWORD:
                            dataSize = dataSize.alignUp(recordLayout.getAlignment(DATA_TYPE.UWORD));
                            dataSize += 2;
                            break;
                        case ADDR_TYPE.PLONG:
                            dataSize = dataSize.alignUp(recordLayout.getAlignment(DATA_TYPE.ULONG));
                            dataSize += 4;
                            break;
                        case ADDR_TYPE.PLONGLONG:
                            dataSize = dataSize.alignUp(recordLayout.getAlignment(DATA_TYPE.A_INT64));
                            dataSize += 8;
                            break;
                    }
                }
            }
            return dataSize;
        }

        /// <summary>
        /// Returns the memory size of the characteristic in bytes.
        /// </summary>
        /// <returns>Size in bytes.</returns>
        public sealed override int getMemorySize()
        {
            // Memory size is whatever the concrete type reports from getSize.
            return getSize();
        }

        public abstract int getSize();

        /// <summary>
        /// Clears the flag of each fully specified forbidden combination in the mixed-radix index
        /// space also used by getAddress. Combinations naming a different number of criteria are
        /// skipped, so partial ones mark nothing.
        /// </summary>
        private static void markForbiddenCombinations(A2LNODE combiInstance, IList<Tuple<A2LVAR_CRITERION, int>> criteria, IList<bool> isValid)
        {
            foreach (A2LVAR_FORBIDDEN_COMB forbinComb in combiInstance.getNodeList<A2LVAR_FORBIDDEN_COMB>(false))
            {
                if (forbinComb.ForbiddenDict.Count != criteria.Count)
                {
                    continue;
                }
                // The combination is applied only if it names every criterion in the list.
                bool forbid = true;
                foreach (Tuple<A2LVAR_CRITERION, int> criterion in criteria)
                {
                    if (!forbinComb.ForbiddenDict.ContainsKey(criterion.Item1.Name))
                    {
                        // no more considerations in this forbidden comb necessary
                        forbid = false;
                        break;
                    }
                }
                if (forbid)
                {
                    int index = 0, f = 1;
                    // The last criterion is the least significant digit, and each radix is that
                    // criterion's value count. With A{a0,a1} and B{b0,b1,b2}, forbidding (a1,b2)
                    // gives 2 + 3*1 = 5.
                    for (int i = criteria.Count - 1; i >= 0; i--)
                    {
                        Tuple<A2LVAR_CRITERION, int> criterion = criteria[i];
                        string forbiddenValue;
                        if (forbinComb.ForbiddenDict.TryGetValue(criterion.Item1.Name, out forbiddenValue))
                        {
                            int fi = criterion.Item1.CriterionValues.IndexOf(forbiddenValue);
                            // A forbidden value that its criterion does not define raises
                            // ArgumentException.
                            if (fi < 0) throw new ArgumentException("unknown forbidden value " + forbiddenValue + " specified for " + criterion.Item1.Name);

                            if (i == criteria.Count - 1)
                            {
                                index = fi;
                            }
                            else
                            {
                                index += f * fi;
                            }
                            f *= criterion.Item1.CriterionValues.Count;
                        }
                    }
                    isValid[index] = false;
                }
            }
        }

        /// <summary>
        /// Validates that one value is given per criterion of the VAR_CHARACTERISTIC, resolves each
        /// criterion and the index of its value, and returns them in order. The out list has one
        /// flag per combination, which is the product of the value counts, with forbidden ones set
        /// to false.
        /// </summary>
        private static IList<Tuple<A2LVAR_CRITERION, int>> getCriteria(IList<string> criterionValueStrings, A2LVAR_CHARACTERISTIC c, out IList<bool> isValidFlags)
        {
            if (criterionValueStrings.Count != c.CriterionValues.Count)
            {
                throw new ArgumentException(string.Format("A set of {0} criterion values is required", c.CriterionValues.Count));
            }
            var criteria = new List<Tuple<A2LVAR_CRITERION, int>>();
            int n = 1;
            for (int i = 0; i < c.CriterionValues.Count; i++)
            {
                string criterionName = c.CriterionValues[i];
                A2LVAR_CRITERION crit = c.Parent.findNode<A2LVAR_CRITERION>(criterionName);
                if (crit == null)
                {
                    throw new ArgumentException("Criterion " + criterionName + " undefined!");
                }
                var critIndex = crit.CriterionValues.IndexOf(criterionValueStrings[i]);
                if (critIndex < 0)
                {
                    throw new ArgumentException("Criterion " + criterionName + " doesn't define Value " + criterionValueStrings[i]);
                }
                // n ends as the number of all combinations, e.g. 2*3 = 6 for the example in
                // markForbiddenCombinations.
                n *= crit.CriterionValues.Count;
                string criterionValueString = criterionValueStrings[i];
                if (!crit.CriterionValues.Contains(criterionValueString))
                {
                    throw new ArgumentException("unknwon criterion value " + criterionValueString + " specified");
                }
                criteria.Add(new Tuple<A2LVAR_CRITERION, int>(crit, critIndex));
            }
            isValidFlags = Enumerable.Repeat(true, n).ToList();
            markForbiddenCombinations(c.Parent, criteria, isValidFlags);
            return criteria;
        }

        /// <summary>
        /// Get address dependant ob variant coding
        /// </summary>
        /// <param name="criterionValues"></param>
        /// <returns></returns>
        public uint getAddress(IList<string> criterionValues = null)
        {
            if (criterionValues == null || criterionValues.Count == 0)
            {
                return Address;
            }
            A2LVAR_CHARACTERISTIC refRC = ((A2LMODULE)Parent).RefVariantCoding?.findNode<A2LVAR_CHARACTERISTIC>(Name);
            if (refRC == null)
            {
                throw new ArgumentException("Required VAR_CHARACTERISTIC " + Name + " not defined");
            }
            A2LVAR_ADDRESS addr = refRC.getNode<A2LVAR_ADDRESS>(false);
            if (addr == null)
            {
                throw new ArgumentException("Address definition not found for " + refRC.Name);
            }
            IList<Tuple<A2LVAR_CRITERION, int>> criteria = getCriteria(criterionValues, refRC, out var isValids);

            int index = 0, f = 1;
            // Same mixed-radix index as markForbiddenCombinations, built from the selected value
            // indices.
            for (int i = criteria.Count - 1; i >= 0; i--)
            {
                Tuple<A2LVAR_CRITERION, int> criteriaIndex = criteria[i];
                if (i == criteria.Count - 1)
                {
                    index = criteriaIndex.Item2;
                }
                else
                {
                    index += f * criteriaIndex.Item2;
                }
                f *= criteriaIndex.Item1.CriterionValues.Count;
            }
            if (!isValids[index])
            {
                throw new ArgumentException("forbidden criterion combination for " + refRC.Name + " specified");
            }
            // VAR_ADDRESS lists addresses only for allowed combinations, so the position is the
            // count of valid flags before index. With only index 2 forbidden, selecting (a1,b0)
            // gives index 3 and realIndex 2.
            int realIndex = (from f0 in isValids.Take(index) where f0 select f0).Count();
            if (realIndex >= addr.Addresses.Count)
            {
                throw new ArgumentException(string.Format("Count of addresses in VAR_ADDRESS of {0} too small ({1} required)", refRC.Name, realIndex + 1));
            }
            return addr.Addresses[realIndex];
        }

        #endregion
    }
}
