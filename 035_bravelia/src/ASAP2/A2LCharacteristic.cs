/*
 * Holds one ASAP2 CHARACTERISTIC node and moves it between A2L text, object form and display text.
 * parseParameterList fills the fields from a token list: first fixed positional tokens, then
 * optional keywords. writeNode writes the same values back in the same positional order, then only
 * those keywords whose values differ from their defaults. getNumberOfElements and getSize derive
 * element counts and byte sizes from the type, Number, MatrixDim and the record layout. The
 * comparison quantity is kept as a name and resolved lazily to a measurement through the project's
 * MeasDict. A Bitmask of UInt64.MaxValue stands for "no mask" and suppresses that keyword
 * everywhere.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    ///<summary>ASAP2-CHARACTERISTIC node</summary>
    public sealed class A2LCHARACTERISTIC : A2LRECORD_LAYOUT_REF
    {
        /// <summary>
        /// Name of the referenced measurement as read or written in A2L text; the object it
        /// resolves to is cached in mRefComparisonQuantity.
        /// </summary>
        private string mComparisonQuantity;
        /// <summary>
        /// Lazily filled cache for RefComparisonQuantity; the ComparisonQuantity setter resets it
        /// so a changed name is looked up again.
        /// </summary>
        private A2LMEASUREMENT mRefComparisonQuantity;
        private CHAR_TYPE mCharType;
        private EncodingType mEncoding;
        /// <summary>
        /// UInt64.MaxValue is the "no bitmask" sentinel that writeNode and
        /// getDescriptionAndAnnotation test for; every constructor except the typedef one sets it
        /// explicitly.
        /// </summary>
        private UInt64 mBitmask;
        private int mNumber;
        private bool mDiscrete;
        /// <summary>
        /// Stays null when no MATRIX_DIM was given; when set, the product of its entries replaces
        /// Number as the element count.
        /// </summary>
        private int[] mMatrixDim;

        public A2LCHARACTERISTIC() : base()
        {
            // Without this the mask would start at 0, and writeNode would then emit a BIT_MASK of
            // zero for a node that never had one.
            mBitmask = UInt64.MaxValue;
            Type = A2LType.CHARACTERISTIC;
        }

        /// <summary>
        /// Copy constructor: MatrixDim is cloned so the copy and the source never share one array
        /// and can be edited independently.
        /// </summary>
        public A2LCHARACTERISTIC(A2LCHARACTERISTIC node, A2LNODE parent)
                        : base(node, parent)
        {
            mBitmask = UInt64.MaxValue;
            this.CharType = node.CharType;
            this.Encoding = node.Encoding;
            this.Bitmask = node.Bitmask;
            this.Number = node.Number;
            this.Discrete = node.Discrete;
            // Only the name is copied, not the cached measurement, so the copy resolves the
            // reference against its own parent project on first use.
            this.mComparisonQuantity = node.mComparisonQuantity;
            if (node.MatrixDim != null)
                this.mMatrixDim = (int[])node.MatrixDim.Clone();
        }

        /// <summary>
        /// Writes positional values in the order parseParameterList reads them (type, address,
        /// record layout, max diff, conversion), so that the text can be read back. Errors are
        /// wrapped in a WriterException naming this node, and the base writeNode in finally runs
        /// whether or not these writes succeed.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, indent, true, null, escapeStr(Description));
                writeValue(wr, indent, null, CharType.ToString());
                writeValue(wr, indent, null, toHex(Address));
                writeValue(wr, indent, null, mRecordLayout);
                writeValue(wr, indent, null, toDec(MaxDiff));
                writeValue(wr, indent, null, mConversion);
                writeBaseValues(wr, indent);
                // The sentinel value means no mask, so BIT_MASK is written only for a real mask.
                if (Bitmask != UInt64.MaxValue)
                    writeValue(wr, indent, A2LC_BitMask, toHex(Bitmask));
                // Zero is the default for Number, so NUMBER appears only when an element count was
                // set.
                if (Number != 0)
                    write(wr, indent, false, A2LC_Number, Number.ToString());
                if (this.MatrixDim != null)
                    writeMatrixDim(wr, major, minor, indent, this.MatrixDim);
                if (!string.IsNullOrEmpty(mComparisonQuantity))
                    write(wr, indent, false, "COMPARISON_QUANTITY", mComparisonQuantity);
                if (Discrete)
                    write(wr, indent, false, null, A2LC_Discrete);
                // ASCII is the declared default for Encoding, so ENCODING is written only for
                // other encodings, matching the DefaultValue attribute.
                if (this.Encoding != EncodingType.ASCII)
                    write(wr, indent, false, A2LC_ENCODING, Encoding.ToString());
            }
            catch (Exception e)
            {
                throw new WriterException(this, string.Empty, e);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        #region constructors

        /// <summary>
        /// Parser-created nodes only get the no-mask sentinel here; the other fields come later
        /// from parseParameterList.
        /// </summary>
        internal A2LCHARACTERISTIC(int startLine) : base(startLine)
        {
            mBitmask = UInt64.MaxValue;
        }

        /// <summary>
        /// Builds a characteristic from an INSTANCE and its typedef. It copies the typedef's own
        /// values, then applies the instance's OVERWRITE entries to the axis descriptors, then
        /// calls addFromInstance, and finally registers the node in the project's CharDict under
        /// its Name.
        /// </summary>
        internal A2LCHARACTERISTIC(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_CHARACTERISTIC tdChar)
                    : base(module, instance, tdChar)
        {
            this.CharType = tdChar.CharType;
            this.Encoding = tdChar.Encoding;
            this.Bitmask = tdChar.Bitmask;
            this.Number = tdChar.Number;
            this.Discrete = tdChar.Discrete;
            if (tdChar.MatrixDim != null)
                this.mMatrixDim = (int[])tdChar.MatrixDim.Clone();

            var overwriteList = instance.getNodeList<A2LOVERWRITE>(false);
            // The axis descriptors are read from this node after the base constructor has run, so
            // the overwrites apply to this node's own axes, not the typedef's.
            var axis = this.getNodeList<A2LAXIS_DESCR>(false);
            foreach (var ow in overwriteList)
            {
                // AxisNo is 1-based: AxisNo 2 matches i == 2 and updates axis[1]. An AxisNo of 0,
                // or one above the axis count, matches nothing and the overwrite is ignored.
                for (int i = 1; i < axis.Count + 1; i++)
                {
                    if (i == ow.AxisNo)
                    {
                        // An empty input quantity or a NotSet monotony leaves the axis value
                        // unchanged, so one OVERWRITE can change just one of the two.
                        if (!string.IsNullOrEmpty(ow.InputQuantity))
                            axis[i - 1].InputQuantity = ow.InputQuantity;
                        if (ow.Monotony != MONOTONY_TYPE.NotSet)
                            axis[i - 1].Monotony = ow.Monotony;
                        break;
                    }
                }
            }
            addFromInstance(module, A2LType.CHARACTERISTIC, tdChar);
            // Indexer assignment, so an existing entry with the same name is replaced rather than
            // causing an exception.
            module.getParent<A2LPROJECT>().CharDict[Name] = this;
        }

        #endregion constructors

        #region properties

        ///<summary name="Chartype">Characteristic type.</summary>
        [XmlAttribute]
        [Category("Data")]
        public CHAR_TYPE CharType
        {
            get { return mCharType; }
            set { mCharType = value; }
        }

        ///<summary name="Encoding">Encoding to use for ASCII-typed characteristics.</summary>
        [Description("Encoding to use for ASCII-typed characteristics.")]
        [DefaultValue(EncodingType.ASCII)]
        [XmlAttribute]
        [Category("Data")]
        public EncodingType Encoding
        {
            get { return mEncoding; }
            set { mEncoding = value; }
        }

        ///<summary name="Bitmask">Bitmask to use for UBYTE measurements.</summary>
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(UInt64), "0xFFFFFFFFFFFFFFFF")]
        [Category("Data")]
        [XmlAttribute]
        public UInt64 Bitmask
        {
            get { return mBitmask; }
            set { mBitmask = value; }
        }

        ///<summary name="Number">Number of elements (for characteristic type VAL_BLK)</summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(0)]
        public int Number
        {
            get { return mNumber; }
            set { mNumber = value; }
        }

        ///<summary name="Discrete">This CHARACTERISTIC is discrete.</summary>
        [XmlAttribute]
        [DefaultValue(false)]
        [Category("Data")]
        public bool Discrete
        {
            get { return mDiscrete; }
            set { mDiscrete = value; }
        }

        ///<summary name="ComparisonQuantity">For calibration support. It has to reference a measurement object.</summary>
        [TypeConverter(typeof(TCMeasurementRef))]
        [DefaultValue(null)]
        [Category("Data")]
        [XmlAttribute]
        public string ComparisonQuantity
        {
            get { return mComparisonQuantity; }
            // Clearing the cache forces the next RefComparisonQuantity read to resolve the new
            // name.
            set { mComparisonQuantity = value; mRefComparisonQuantity = null; }
        }

        ///<summary>MATRIX_DIM CHARACTERISTIC</summary>
        [Category("Data")]
        public int[] MatrixDim
        {
            get { return mMatrixDim; }
            set { mMatrixDim = value; }
        }

        ///<summary>MEASUREMENT object that is referenced by the COMPARISON_QUANTITY property</summary>
        [XmlIgnore]
        [Category("Data")]
        [ReadOnly(true)]
        public A2LMEASUREMENT RefComparisonQuantity
        {
            // Returns null for an empty name. Otherwise it looks the name up in the parent
            // project's MeasDict only while the cache is null; a missing name leaves the cache
            // null, so the lookup is retried on every read.
            get
            {
                if (string.IsNullOrEmpty(mComparisonQuantity)) return null;
                if (mRefComparisonQuantity == null)
                    getParent<A2LPROJECT>().MeasDict.TryGetValue(this.mComparisonQuantity, out mRefComparisonQuantity);
                return mRefComparisonQuantity;
            }
        }

        #endregion properties

        #region common

        /// <summary>Return the number of elements</summary>
        public int getNumberOfElements()
        {
            // VALUE always counts one element. For ASCII and VAL_BLK the result is Number, unless
            // MatrixDim is set; then it is the product of the dimensions, e.g. {2,3,4} gives 24
            // even if Number is 10, and an empty array gives 1. Every other type throws
            // NotSupportedException.
            int ret;

            switch (CharType)
            {
                case CHAR_TYPE.VALUE:
                    return 1;

                case CHAR_TYPE.ASCII:
                case CHAR_TYPE.VAL_BLK:
                    ret = Number;
                    if (MatrixDim != null)
                    {
                        ret = 1;
                        foreach (var m in MatrixDim)
                            ret *= m;
                    }
                    return ret;

                default:
                    throw new NotSupportedException(CharType.ToString());
            }
        }

        /// <summary> Returns the size(in bytes) of the characteristic.</summary>
        public override int getSize()
        {
            // Takes the size the record layout yields for these axes and, for ASCII and VAL_BLK
            // only, multiplies it by the element count. For example, a layout size of 2 with
            // MatrixDim {3,4} gives 24 bytes; VALUE and axis-based types keep the layout size
            // unchanged.
            var axis = this.getNodeList<A2LAXIS_DESCR>(false);

            int ret = A2LRECORD_LAYOUT_REF.calculateSize(int.MaxValue, RefRecordLayout, axis, 0);
            switch (CharType)
            {
                case CHAR_TYPE.ASCII:
                case CHAR_TYPE.VAL_BLK:
                    ret *= getNumberOfElements();
                    break;

                default:
                    break;
            }
            return ret;
        }

        #endregion common

        #region internal

        /// <summary>
        /// The base call handles the tokens at startIndex and startIndex+1; the seven positional
        /// values follow from startIndex+2. Then each keyword case moves index past its own
        /// argument tokens. A token matching no case is skipped as one token, and the method
        /// returns true in every path that reaches the end.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);

            var index = startIndex + 2;
            CharType = parameterList[index++].parseEnum<CHAR_TYPE>(parser, this);
            Address = (UInt32)parameterList[index++].parse2IntVal();
            mRecordLayout = parameterList[index++];
            MaxDiff = parameterList[index++].parse2DoubleVal();
            mConversion = parameterList[index++];
            var l = parameterList[index++].parse2DoubleVal();
            var u = parameterList[index++].parse2DoubleVal();
            // Reversed limits are sorted, so l=100 and u=0 give LowerLimit 0 and UpperLimit 100.
            // The extended limits start equal to the normal ones until EXTENDED_LIMITS overrides
            // them.
            LowerLimitEx = LowerLimit = Math.Min(l, u);
            UpperLimitEx = UpperLimit = Math.Max(l, u);
            while (index < parameterList.Count)
            {
                switch (parameterList[index++])
                {
                    case A2LC_ReadOnly:
                        ReadOnly = true;
                        break;
                    case A2LC_GuardRails:
                        GuardRails = true;
                        break;
                    case A2LC_Discrete:
                        Discrete = true;
                        break;
                    case A2LC_Format:
                        mFormat = parameterList[index++];
                        break;
                    case A2LC_PhysUnit:
                        mPhysUnit = parameterList[index++];
                        break;
                    case A2LC_ByteOrder:
                        mByteOrder = parameterList[index++].parseEnum<BYTEORDER_TYPE>(parser, this, true);
                        break;
                    case A2LC_StepSize:
                        StepSize = parameterList[index++].parse2DoubleVal();
                        break;
                    case A2LC_ENCODING:
                        Encoding = parameterList[index++].parseEnum<EncodingType>(parser, this);
                        break;
                    case A2LC_MaxRefresh:
                        // MAX_REFRESH takes two tokens, the scaling unit first and then the rate,
                        // both read as integers.
                        MaxRefreshUnit = (ScalingUnits)parameterList[index++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[index++].parse2IntVal();
                        break;
                    case A2LC_ExLimits:
                        var limitEx1 = parameterList[index++].parse2DoubleVal();
                        var limitEx2 = parameterList[index++].parse2DoubleVal();
                        // Extended limits are sorted the same way, so their order in the file does
                        // not matter.
                        LowerLimitEx = Math.Min(limitEx1, limitEx2);
                        UpperLimitEx = Math.Max(limitEx1, limitEx2);
                        break;
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[index++];
                        SymbolOffset = (int)(parameterList[index++].parse2IntVal());
                        break;
                    case A2LC_ModelLink:
                        ModelLink = parameterList[index++];
                        break;
                    case A2LC_EcuAdrExt:
                        AddressExtension = (int)(parameterList[index++].parse2IntVal());
                        break;
                    case A2LC_Number:
                        Number = (int)(parameterList[index++].parse2IntVal());
                        break;
                    case A2LC_BitMask:
                        Bitmask = (UInt64)(parameterList[index++].parse2IntVal());
                        break;
                    case A2LC_CalAccess:
                        CalibAccess = parameterList[index++].parseEnum<CALIBRATION_ACCESS>(parser, this);
                        break;
                    case A2LC_DisplayId:
                        mDisplayName = parameterList[index++];
                        break;
                    case "COMPARISON_QUANTITY":
                        mComparisonQuantity = parameterList[index++];
                        break;
                    case A2LC_RefMemSeg:
                        mMemorySegmentRef = parameterList[index++];
                        break;
                    case A2LC_MatrixDim:
                        // parseIntArray takes index by reference and moves it past every dimension
                        // value it consumes.
                        mMatrixDim = A2LParser.parseIntArray(ref index, ref parameterList);
                        break;
                    default:
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Builds the tooltip text: description, optional display name, then the addressing or
        /// per-axis details by type, then function-value data type, increment, limits, conversion,
        /// and refresh rate. An exception at any step is swallowed, so the text built up to that
        /// point is still passed to the base overload together with addUserObjects and maxLines.
        /// </summary>
        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            StringBuilder ret = new StringBuilder();

            try
            {
                addMaxText(ret, Description);

                // Inserted at position 0 so the display name comes before the description that was
                // already added.
                if (!string.IsNullOrEmpty(mDisplayName) && mDisplayName != Name)
                    ret.Insert(0, "Displayname:\t" + DisplayName + "\n");

                var recLayout = RefRecordLayout;
                var unit = string.IsNullOrEmpty(Unit) ? string.Empty : Unit;
                ret.Append('\n');
                switch (CharType)
                {
                    case CHAR_TYPE.VALUE:
                    case CHAR_TYPE.ASCII:
                    case CHAR_TYPE.VAL_BLK:
                        if (CharType == CHAR_TYPE.ASCII && Encoding != EncodingType.ASCII)
                            ret.Append(string.Format("Encoding:\t\t{0}\n", Encoding));
                        int n = getNumberOfElements();
                        // A single element shows only the address. Otherwise a matrix is shown by
                        // its first up to three dimensions, e.g. "2x3x4", and any further
                        // dimensions are not shown; without MatrixDim the plain count is shown.
                        if (n <= 1)
                        {
                            ret.Append(string.Format("Address:\t\t0x{0:X}\n", Address));
                        }
                        else
                        {
                            string nStr;
                            if (this.MatrixDim != null)
                                nStr = (this.MatrixDim.Length > 2) ? string.Format("{0}x{1}x{2}", this.MatrixDim[0], this.MatrixDim[1], this.MatrixDim[2]) :
                                    (this.MatrixDim.Length > 1) ? string.Format("{0}x{1}", this.MatrixDim[0], this.MatrixDim[1]) : string.Format("{0}", this.MatrixDim[0]);
                            else
                                nStr = n.ToString();
                            ret.Append(string.Format("Address:\t\t0x{0:X}\nElements:\t{1}\n", Address, nStr));
                        }
                        break;

                    default:
                        // Axis-based types list each axis descriptor, labelled X, Y, Z, 4, and
                        // then 5 for every later axis. The same position i indexes
                        // recLayout.AxisPts, and an axis without an AxisPts entry shows no data
                        // type or increment.
                        int i = 0;
                        foreach (var axis in this.enumChildNodes<A2LAXIS_DESCR>())
                        {
                            var axisUnit = string.IsNullOrEmpty(axis.Unit) ? string.Empty : axis.Unit;
                            switch (i)
                            {
                                case 0:
                                    ret.Append(string.Format("\n{0}-Axis:\n", 'X'));
                                    break;

                                case 1:
                                    ret.Append(string.Format("\n{0}-Axis:\n", 'Y'));
                                    break;

                                case 2:
                                    ret.Append(string.Format("\n{0}-Axis:\n", 'Z'));
                                    break;

                                case 3:
                                    ret.Append(string.Format("\n{0}-Axis:\n", '4'));
                                    break;

                                default:
                                    ret.Append(string.Format("\n{0}-Axis:\n", '5'));
                                    break;
                            }
                            if (recLayout.AxisPts[i] != null)
                            {
                                ret.Append(string.Format("Data type:\t{0}\n", recLayout.AxisPts[i].DataType));
                                // Table conversions without interpolation and verbal tables have
                                // no meaningful step, so no increment line is printed for them.
                                switch (axis.RefCompuMethod.ConversionType)
                                {
                                    case CONVERSION_TYPE.TAB_NOINTP:
                                    case CONVERSION_TYPE.TAB_VERB:
                                        break;

                                    default:
                                        ret.Append(string.Format("Increment:\t{0} {1}\n", axis.RefCompuMethod.getMinIncrement(
                                            axis.LowerLimit, axis.UpperLimit, A2LCONVERSION_REF.getDecimalCount(axis.Format), recLayout.FncValues.DataType), axisUnit));
                                        break;
                                }
                            }
                            ret.Append(string.Format("Limits:\t\t{0}..{1} {2}\n", axis.LowerLimit, axis.UpperLimit, axisUnit));
                            // Extended limits are shown only if they differ from the normal limits
                            // and do not collapse to one value (lower equal to upper).
                            if (axis.LowerLimitEx != axis.LowerLimit || axis.UpperLimitEx != axis.UpperLimit)
                                if (axis.LowerLimitEx != axis.UpperLimitEx)
                                    ret.Append(string.Format("Limits(ext):\t{0}..{1} {2}\n", axis.LowerLimitEx, axis.UpperLimitEx, axisUnit));
                            // The placeholder NO_INPUT_QUANTITY is treated like an empty input
                            // quantity and not shown.
                            if (!string.IsNullOrEmpty(axis.InputQuantity) && axis.InputQuantity != "NO_INPUT_QUANTITY")
                                ret.Append("Input quantity:\t" + axis.InputQuantity + "\n");
                            if (axis.Conversion != NoCompuMethod)
                                ret.Append("Conversion:\t" + axis.Conversion + "\n");
                            i++;
                        }

                        ret.Append("\nFunction values:\n");
                        break;
                }
                // The mask line follows the same sentinel rule as writeNode.
                if (Bitmask != ulong.MaxValue)
                    ret.Append(string.Format("Bitmask:\t\t0x{0:X}\n", Bitmask));
                ret.Append(string.Format("Data type:\t{0}\n", recLayout.FncValues.DataType));
                // The function-value increment follows the same table-conversion exclusion as the
                // axis increment above.
                switch (RefCompuMethod.ConversionType)
                {
                    case CONVERSION_TYPE.TAB_NOINTP:
                    case CONVERSION_TYPE.TAB_VERB:
                        break;

                    default:
                        ret.Append(string.Format("Increment:\t{0} {1}\n", RefCompuMethod.getMinIncrement(
                                    LowerLimit, UpperLimit, A2LCONVERSION_REF.getDecimalCount(Format), recLayout.FncValues.DataType), unit));
                        break;
                }
                ret.Append(string.Format("Limits:\t\t{0}..{1} {2}\n", LowerLimit, UpperLimit, unit));
                if (LowerLimitEx != LowerLimit || UpperLimitEx != UpperLimit)
                    if (LowerLimitEx != UpperLimitEx)
                        ret.Append(string.Format("Limits(ext):\t{0}..{1} {2}\n", LowerLimitEx, UpperLimitEx, unit));
                if (A2LCOMPU_METHOD.mDefaultCompuMethod != this.RefCompuMethod && A2LCOMPU_METHOD.mDefaultCompuMethod != this.RefCompuMethod)
                    ret.Append("Conversion:\t" + mConversion + "\n");
                // The refresh unit is always shown when set; the rate is appended as "*N" only
                // when it is above 1, e.g. unit with rate 10 shows "*10".
                if (MaxRefreshUnit != ScalingUnits.NotSet)
                    ret.Append(string.Format("Refreshrate:\t{0}{1}\n", MaxRefreshUnit, MaxRefreshRate > 1 ? string.Format("*{0}", MaxRefreshRate) : string.Empty));
            }
            catch { }

            // Reached after the empty catch as well, so a failure part-way still returns the
            // partial description.
            return getDescriptionAndAnnotation(ret.ToString(), addUserObjects, maxLines);
        }

        #endregion internal
    }
}
