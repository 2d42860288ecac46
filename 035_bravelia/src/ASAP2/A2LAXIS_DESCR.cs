/*
 * Models one AXIS_DESCR entry of an ASAP2 description. parseParameterList fills it from a token
 * list, and writeNode emits the same fields back in the same positional order, followed by
 * optional keywords. Names of referenced objects (conversion, input quantity, axis points, curve
 * axis) are stored as strings and resolved lazily through the owning A2LPROJECT's dictionaries.
 * Each resolved object is cached in a field that the matching name setter clears. A byte order or
 * deposit of zero means "not set", so the getters fall back to the owning A2LMODULE's common
 * values.
 */
#region using

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Xml.Serialization;

#endregion

namespace bravelia.ASAP2
{
    /// <summary>
    /// Keeps two layers of state: explicit values as parsed or set, and lazily resolved caches
    /// derived from them, which must be reset whenever their source changes.
    /// </summary>
    public sealed class A2LAXIS_DESCR : A2LNODE
    {
        #region Constructors

        /// <summary>
        /// NaN marks StepSize and MaxGrad as absent, and writeNode tests for NaN to decide whether
        /// to emit those keywords.
        /// </summary>
        public A2LAXIS_DESCR()
            : base()
        {
            StepSize = Double.NaN; MaxGrad = Double.NaN;
            Type = A2LType.AXIS_DESCR;
        }

        #region Copy

        /// <summary>
        /// The byte order, format, deposit and unit are copied from the source's backing fields
        /// rather than its properties. This way the copy keeps "not set" as zero or empty instead
        /// of freezing the values the source resolved from its own parent. Resolved reference
        /// caches are not copied, so the copy resolves them against its own parent.
        /// </summary>
        public A2LAXIS_DESCR(A2LAXIS_DESCR node, A2LNODE parent)
            : base(node, parent)
        {
            StepSize = Double.NaN; MaxGrad = Double.NaN;
            Conversion = node.Conversion;
            LowerLimit = node.LowerLimit;
            UpperLimit = node.UpperLimit;
            LowerLimitEx = node.LowerLimitEx;
            UpperLimitEx = node.UpperLimitEx;
            StepSize = node.StepSize;
            MaxGrad = node.MaxGrad;
            _byteOrder_ = node._byteOrder_;
            Monotony = node.Monotony;
            _format_ = node._format_;
            AxisType = node.AxisType;
            InputQuantity = node.InputQuantity;
            MaxAxisPoints = node.MaxAxisPoints;
            ReadOnly = node.ReadOnly;
            AxisPtsRef = node.AxisPtsRef;
            CurveAxisRef = node.CurveAxisRef;
            _deposit_ = node._deposit_;
            _unit_notSet_ = node._unit_notSet_;
            // FIX_AXIS_PAR and FIX_AXIS_PAR_DIST are duplicated, so editing the copy's fixed-axis
            // data leaves the source unchanged.
            if (node.FixAxisPar != null)
                FixAxisPar = new FIX_AXIS_PAR(node.FixAxisPar);
            if (node.FixAxisParDist != null)
                FixAxisParDist = new FIX_AXIS_PAR_DIST(node.FixAxisParDist);
        }
        #endregion

        /// <summary>
        /// Positional values come first, in exactly the order parseParameterList reads them: axis
        /// type, input quantity, conversion, maximum points, limits. Optional keywords follow, each
        /// only when it differs from its default. Any failure is wrapped in a WriterException
        /// naming this node, and the finally block still runs base.writeNode.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<String> filteredNodes)
        {
            try
            {
                String tab = getContextIndent(this, true);
                wr.WriteLine();
                writeValue(wr, tab, null, AxisType.ToString());
                // An input quantity whose name is in filteredNodes is written as the
                // NO_INPUT_QUANTITY placeholder instead of its name.
                writeValue(wr, tab, null, filteredNodes.Contains(InputQuantity) ? "NO_INPUT_QUANTITY" : InputQuantity);
                writeValue(wr, tab, null, Conversion);
                writeValue(wr, tab, null, A2LNODE.toDec(MaxAxisPoints));
                // Both limits go on one line. The parser orders them with Min/Max, so their order
                // matters only for readability.
                writeValue(wr, tab, null, A2LNODE.toDec(LowerLimit) + " " + A2LNODE.toDec(UpperLimit));
                if (!String.IsNullOrEmpty(AxisPtsRef))
                    writeValue(wr, tab, A2LC_AxisPtsRef, AxisPtsRef);
                if (!String.IsNullOrEmpty(CurveAxisRef))
                    writeValue(wr, tab, A2LC_CurveAxisRef, CurveAxisRef);
                if (ReadOnly)
                    writeValue(wr, tab, null, A2LC_ReadOnly);
                // The parser seeds the extended limits from the normal ones. For example, limits 0
                // 100 without an EXTENDED_LIMITS keyword give LowerLimitEx 0 and UpperLimitEx 100,
                // so nothing extra is written back.
                if (LowerLimitEx != LowerLimit || UpperLimit != UpperLimitEx)
                    writeValue(wr, tab, null, "EXTENDED_LIMITS " + toDec(LowerLimitEx) + " " + toDec(UpperLimitEx));
                if (!Double.IsNaN(MaxGrad))
                    writeValue(wr, tab, A2LC_MaxGrad, toDec(MaxGrad));
                if (!Double.IsNaN(StepSize))
                    writeValue(wr, tab, A2LC_StepSize, toDec(StepSize));
                // The backing fields are used instead of Format and Unit. This keeps a format or
                // unit inherited from the compu method from being written out as if it were set
                // explicitly.
                if (!String.IsNullOrEmpty(_format_))
                    write(wr, tab, true, A2LC_Format, _format_);
                if (!String.IsNullOrEmpty(_unit_notSet_))
                    write(wr, tab, true, A2LC_PhysUnit, _unit_notSet_);
                // The raw _byteOrder_ and _deposit_ are tested, so fallback values taken from the
                // module's common settings are not emitted.
                if (_byteOrder_ != 0)
                    write(wr, tab, false, A2LC_ByteOrder, _byteOrder_.ToString());
                if (Monotony != 0)
                    write(wr, tab, false, A2LC_Monotony, Monotony.ToString());
                if (_deposit_ != 0)
                    write(wr, tab, false, A2LC_Deposit, _deposit_.ToString());
                // InvariantCulture keeps a dot as the decimal separator whatever the machine
                // culture is.
                if (FixAxisPar != null)
                    write(wr, tab, false, A2LC_FixAxisPar, String.Format(
                        CultureInfo.InvariantCulture, "{0} {1} {2}", FixAxisPar.Offset, FixAxisPar.Shift, FixAxisPar.Numberapo));
                if (FixAxisParDist != null)
                    write(wr, tab, false, A2LC_FixAxisParDist, String.Format(
                        CultureInfo.InvariantCulture, "{0} {1} {2}", FixAxisParDist.Offset, FixAxisParDist.Distance, FixAxisParDist.Numberapo));
            }
            catch (Exception ex) { throw new WriterException(this, String.Empty, ex); }
            finally { base.writeNode(wr, major, minor, filteredNodes); }
        }
        /// <summary>
        /// Used by the parser. startLine goes to the base node, and the NaN defaults match the
        /// public constructor.
        /// </summary>
        internal A2LAXIS_DESCR(int startLine)
            : base(startLine)
        {
            StepSize = Double.NaN; MaxGrad = Double.NaN;
        }
        #endregion

        #region Properties
        /// <summary>
        /// The cached compu method and the cached unit both derive from the conversion name, so
        /// both are dropped when it changes.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCConversionRef))]
        public String Conversion { get { return _conversion_; } set { _refCompuMethod_ = null; _unit_ = null; _conversion_ = value; } }
        #region Limits
        [Category("Data.Limit")]
        [XmlAttribute]
        public double LowerLimit { get { return _lowerLimit_; } set { _lowerLimit_ = value; } }
        [Category("Data.Limit")]
        [XmlAttribute]
        public double UpperLimit { get { return _upperLimit_; } set { _upperLimit_ = value; } }
        [Category("Data")]
        [XmlAttribute]
        public double StepSize { get { return _stepSize_; } set { _stepSize_ = value; } }
        [Category("Data")]
        [XmlAttribute]
        public double MaxGrad { get { return _maxGrad_; } set { _maxGrad_ = value; } }
        #endregion
        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCByteOrderWithNotSet))]
        [Description("If not explicitly set, the value from A2LMOD_COMMON is taken.")]
        public BYTEORDER_TYPE ByteOrder { get { if (_byteOrderNotSet_ == 0) _byteOrderNotSet_ = _byteOrder_ == 0 ? getParent<A2LMODULE>().RefModCommon?.BYTE_ORDER ?? default(BYTEORDER_TYPE) : _byteOrder_; return _byteOrderNotSet_; }
            // Storing an explicit value also clears the cache, so the next read returns the new
            // value.
            set { _byteOrder_ = value; _byteOrderNotSet_ = 0; }
        }
        [Category("Data")]
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        [XmlAttribute]
        public MONOTONY_TYPE Monotony { get { return _monotony_; } set { _monotony_ = value; } }

        #region Format/Unit
        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCFormatRef))]
        public String Format
        {
            get
            {
                // Falls back from the explicit format to the compu method's format. When neither
                // is a non-empty string, the result is null.
                if (_format_?.Length > 0)
                    return _format_;
                return RefCompuMethod?.Format?.Length > 0 ? RefCompuMethod.Format : null;
            }
            set { _format_ = value; }
        }

        [Browsable(false)]
        public bool IsFormatNotSet
        {
            // True when no explicit format exists and the compu method either has no format or is
            // the shared default compu method.
            get { return String.IsNullOrEmpty(_format_) && (String.IsNullOrEmpty(RefCompuMethod?.Format) || RefCompuMethod == A2LCOMPU_METHOD.mDefaultCompuMethod || RefCompuMethod == A2LCOMPU_METHOD.mDefaultCompuMethod); }
        }
        [Category("Data")]
        [XmlAttribute]
        public AXIS_TYPE AxisType { get { return _axisType_; } set { _axisType_ = value; } }
        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCMeasurementRef))]
        public String InputQuantity { get { return _inputQuantity_; } set { _refMeasurement_ = null; _inputQuantity_ = value; } }
        [Category("Data")]
        [XmlAttribute]
        public int MaxAxisPoints { get { return _maxAxisPoints_; } set { _maxAxisPoints_ = value; } }
        [Category("Data.Limit")]
        [XmlAttribute]
        public double LowerLimitEx { get { return _lowerLimitEx_; } set { _lowerLimitEx_ = value; } }
        [Category("Data.Limit")]
        [XmlAttribute]
        public double UpperLimitEx { get { return _upperLimitEx_; } set { _upperLimitEx_ = value; } }
        [Category("Data")]
        [DefaultValue(false)]
        [XmlAttribute]
        public bool ReadOnly { get { return _readOnly_; } set { _readOnly_ = value; } }
        [Category("Data")]
        [XmlAttribute]
        public String AxisPtsRef { get { return _axisPtsRef_; } set { _axisPtsRef_ = value; _refCharAxis_ = null; } }
        [Category("Data")]
        [XmlAttribute]
        public String CurveAxisRef { get { return _curveAxisRef_; } set { _curveAxisRef_ = value; _refCharCurve_ = null; } }
        [Category("Data")]
        [DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
        [ReadOnly(true)]
        public DEPOSIT_TYPE Deposit { get { return _deposit_ == 0 ? getParent<A2LMODULE>().RefModCommon?.DEPOSIT ?? DEPOSIT_TYPE.ABSOLUTE : _deposit_; } set { _deposit_ = value; } }
        [Category("Data")]
        [DefaultValue((string)null)]
        public FIX_AXIS_PAR FixAxisPar { get { return _pFIX_; } set { _pFIX_ = value; } }
        [Category("Data")]
        [DefaultValue((string)null)]
        public FIX_AXIS_PAR_DIST FixAxisParDist { get { return _pFIX_DIST_; } set { _pFIX_DIST_ = value; } }
        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCUnitRef))]
        public String Unit
        {
            get
            {
                // The explicit unit is preferred and the compu method's unit is the fallback. A
                // null result stays uncached, so the lookup is repeated on the next read.
                if (_unit_ == null)
                {
                    if (!String.IsNullOrEmpty(_unit_notSet_))
                        _unit_ = _unit_notSet_;
                    else
                        _unit_ = RefCompuMethod?.Unit;
                }
                return _unit_;
            }
            // An explicit unit goes into _unit_notSet_, and the cache is cleared so the getter
            // picks it up.
            set { _unit_notSet_ = value; _unit_ = null; }
        }
        #endregion

        #region References
        [Category("Data")]
        [XmlIgnore]
        [ReadOnly(true)]
        public A2LMEASUREMENT RefMeasurement
        {
            get
            {
                // The placeholder written by writeNode resolves to no measurement. A failed
                // dictionary lookup leaves the cache null, so it is retried on the next read.
                if (String.IsNullOrEmpty(_inputQuantity_) || _inputQuantity_ == "NO_INPUT_QUANTITY")
                    return null;
                if (_refMeasurement_ == null)
                    getParent<A2LPROJECT>().MeasDict.TryGetValue(_inputQuantity_, out _refMeasurement_);
                return _refMeasurement_;
            }
        }

        [Category("Data")]
        [XmlIgnore]
        [ReadOnly(true)]
        public A2LCOMPU_METHOD RefCompuMethod
        {
            get
            {
                // Resolution goes through getCompuMethod with the project's CompDict and the raw
                // conversion name, and the result is stored in the cache.
                if (_refCompuMethod_ == null)
                    getCompuMethod(getParent<A2LPROJECT>().CompDict, _conversion_, out _refCompuMethod_);
                return _refCompuMethod_;
            }
        }

        [Category("Data")]
        [XmlIgnore]
        [ReadOnly(true)]
        public A2LAXIS_PTS RefAxisPtsRef
        {
            get
            {
                if (String.IsNullOrEmpty(AxisPtsRef))
                    return null;
                if (_refCharAxis_ == null)
                    getParent<A2LPROJECT>().CharDict.TryGetValue(AxisPtsRef, out _refCharAxis_);
                // CharDict holds A2LRECORD_LAYOUT_REF values, so the cached entry is cast to the
                // axis-points type on return.
                return (A2LAXIS_PTS)_refCharAxis_;
            }
        }

        [Category("Data")]
        [XmlIgnore]
        [ReadOnly(true)]
        public A2LCHARACTERISTIC RefCurveAxisRef
        {
            get
            {
                if (String.IsNullOrEmpty(CurveAxisRef))
                    return null;
                if (_refCharCurve_ == null)
                    getParent<A2LPROJECT>().CharDict.TryGetValue(CurveAxisRef, out _refCharCurve_);
                return (A2LCHARACTERISTIC)_refCharCurve_;
            }
        }
        #endregion
        #endregion

        #region internals

        /// <summary>
        /// Six positional tokens are read from startIndex, then a keyword loop runs to the end of
        /// the list. Each keyword consumes as many following tokens as it takes arguments. An
        /// unknown token matches no case and is skipped, because i was already advanced. A keyword
        /// at the end of the list without its arguments makes the list indexer throw.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<String> parameterList, int startIndex)
        {
            int i = startIndex;
            AxisType = parameterList[i++].parseEnum<AXIS_TYPE>(parser, this);
            InputQuantity = parameterList[i++];
            Conversion = parameterList[i++];
            MaxAxisPoints = (int)parameterList[i++].parse2IntVal();
            double a = parameterList[i++].parse2DoubleVal();
            double b = parameterList[i++].parse2DoubleVal();
            // Limits are normalised, so "100 0" gives LowerLimit 0 and UpperLimit 100. The
            // extended limits start equal to them, which lets writeNode skip EXTENDED_LIMITS when
            // the keyword is absent.
            LowerLimitEx = LowerLimit = Math.Min(a, b);
            UpperLimitEx = UpperLimit = Math.Max(a, b);

            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_ReadOnly: ReadOnly = true; break;
                    // Goes through the ByteOrder setter, which stores the explicit value and
                    // clears any resolved cache.
                    case A2LC_ByteOrder: ByteOrder = parameterList[i++].parseEnum<BYTEORDER_TYPE>(parser, this, true); break;
                    case A2LC_Monotony: Monotony = parameterList[i++].parseEnum<MONOTONY_TYPE>(parser, this); break;
                    // Format and Unit setters write the explicit fields that writeNode later emits
                    // as keywords.
                    case A2LC_Format: Format = parameterList[i++]; break;
                    case A2LC_PhysUnit: Unit = parameterList[i++]; break;
                    case A2LC_AxisPtsRef: AxisPtsRef = parameterList[i++]; break;
                    case A2LC_ExLimits:
                        double c = parameterList[i++].parse2DoubleVal();
                        double d = parameterList[i++].parse2DoubleVal();
                        // Extended limits are normalised the same way as the main limits.
                        LowerLimitEx = Math.Min(c, d);
                        UpperLimitEx = Math.Max(c, d);
                        break;
                    case A2LC_CurveAxisRef: CurveAxisRef = parameterList[i++]; break;
                    case A2LC_StepSize: StepSize = parameterList[i++].parse2DoubleVal(); break;
                    case A2LC_MaxGrad: MaxGrad = parameterList[i++].parse2DoubleVal(); break;
                    case A2LC_Deposit: Deposit = parameterList[i++].parseEnum<DEPOSIT_TYPE>(parser, this); break;
                    // C# evaluates arguments left to right, so offset, shift and count are
                    // consumed in file order.
                    case A2LC_FixAxisPar: FixAxisPar = new FIX_AXIS_PAR(parameterList[i++].parse2DoubleVal(), parameterList[i++].parse2DoubleVal(), (int)parameterList[i++].parse2IntVal()); break;
                    case A2LC_FixAxisParDist: FixAxisParDist = new FIX_AXIS_PAR_DIST(parameterList[i++].parse2DoubleVal(), parameterList[i++].parse2DoubleVal(), (int)parameterList[i++].parse2IntVal()); break;
                }
            }
            return true;
        }

        /// <summary>
        /// Forces the next ByteOrder read to resolve again, for example after the module's common
        /// settings change.
        /// </summary>
        internal void UnRefByteOrder()
        {
            _byteOrderNotSet_ = 0;
        }
        #endregion
        #region Fields

        /// <summary>
        /// Explicit byte order; zero means not set.
        /// </summary>
        private BYTEORDER_TYPE _byteOrder_;
        private String _conversion_;
        private String _format_;
        private String _inputQuantity_;
        private String _axisPtsRef_;
        private String _curveAxisRef_;
        /// <summary>
        /// _unit_notSet_ holds the explicit unit, and _unit_ caches the resolved one.
        /// </summary>
        private String _unit_notSet_;
        private String _unit_;
        private DEPOSIT_TYPE _deposit_;

        private A2LCOMPU_METHOD _refCompuMethod_;
        private A2LMEASUREMENT _refMeasurement_;
        /// <summary>
        /// Typed as A2LRECORD_LAYOUT_REF because that is the value type of CharDict, which
        /// TryGetValue writes into directly.
        /// </summary>
        private A2LRECORD_LAYOUT_REF _refCharAxis_;
        private A2LRECORD_LAYOUT_REF _refCharCurve_;
        /// <summary>
        /// Cache for the resolved byte order; zero means not resolved.
        /// </summary>
        private BYTEORDER_TYPE _byteOrderNotSet_;

        private double _lowerLimit_, _upperLimit_, _stepSize_, _maxGrad_;
        private MONOTONY_TYPE _monotony_;
        private AXIS_TYPE _axisType_;
        private int _maxAxisPoints_;
        private double _lowerLimitEx_, _upperLimitEx_;
        private bool _readOnly_;
        private FIX_AXIS_PAR _pFIX_;
        private FIX_AXIS_PAR_DIST _pFIX_DIST_;
        #region Subclasses

        #region FIX_AXIS_PAR
        /// <summary>
        /// ExpandableObjectConverter lets a property grid expand the three values in place.
        /// writeNode emits them as "offset shift count" in that order.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class FIX_AXIS_PAR
        {
            public FIX_AXIS_PAR() { }
            public FIX_AXIS_PAR(FIX_AXIS_PAR node)
            {
                Offset = node.Offset; Shift = node.Shift; Numberapo = node.Numberapo;
            }
            internal FIX_AXIS_PAR(double offset, double shift, int numberapo)
            {
                Offset = offset; Shift = shift; Numberapo = numberapo;
            }
            [XmlAttribute]
            public double Offset { get; set; }
            [XmlAttribute]
            public double Shift { get; set; }
            [XmlAttribute]
            public int Numberapo { get; set; }
        }
        #endregion

        #region FIX_AXIS_PAR_DIST
        /// <summary>
        /// Same pattern as FIX_AXIS_PAR with Distance in place of Shift. Written as "offset
        /// distance count".
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class FIX_AXIS_PAR_DIST
        {
            public FIX_AXIS_PAR_DIST() { }
            public FIX_AXIS_PAR_DIST(FIX_AXIS_PAR_DIST node)
            {
                Offset = node.Offset; Distance = node.Distance; Numberapo = node.Numberapo;
            }
            internal FIX_AXIS_PAR_DIST(double offset, double distance, int numberapo)
            {
                Offset = offset; Distance = distance; Numberapo = numberapo;
            }
            [XmlAttribute]
            public double Offset { get; set; }
            [XmlAttribute]
            public double Distance { get; set; }
            [XmlAttribute]
            public int Numberapo { get; set; }
        }
        #endregion
        #endregion
        #endregion
    }
}
