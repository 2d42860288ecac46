using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// A2L base item object for reference of a conversion object
    /// </summary>
    public abstract class A2LCONVERSION_REF : A2LADDRESS
    {
        /// <summary>
		/// Conversion. If compu method has not been set, use NO_COMPU_METHOD.
		/// </summary>
		[TypeConverter(typeof(TCConversionRef))]
        [Category("Data")]
        [XmlAttribute]
        public string Conversion {
            get { return this.mConversion; }
            // Compu method, unit and decimal count all depend on the conversion, so their caches
            // are cleared here and rebuilt on the next read.
            set { mRefCompuMethod = null; mOverride_Unit = null; mConversion = value; mDecimalCount = -1; }
        }
        protected string mConversion;
        protected BYTEORDER_TYPE mByteOrder;
        /// <summary>
		/// <para>Reference to the memory segment.</para>
		/// </summary>
        [XmlAttribute]
        [Category("Data")]
        public string MemorySegmentRef
        {
            get { return this.mMemorySegmentRef; }
        }
        [XmlIgnore]
        [Browsable(false)]
        public int DecimalCount { get { return mDecimalCount == -1 ? (mDecimalCount = getDecimalCount(this.Format)) : mDecimalCount; } }
        int mDecimalCount = -1;

        /// <summary>
        /// If not explicitly set, the value from A2LMOD_COMMON is taken.
        /// </summary>
        [XmlAttribute]
        [TypeConverter(typeof(TCByteOrderWithNotSet))]
        [Description("If not explicitly set, the value from A2LMOD_COMMON is taken.")]
        [Category("Data")]
        public BYTEORDER_TYPE ByteOrder
        {
            get
            {
                // 0 means not set. The order is: the cached value, then this object's own byte
                // order, then the module's MOD_COMMON. With no module or MOD_COMMON the result
                // stays 0 and is resolved again on every read.
                if (mByteOrderOverride == 0)
                {
                    mByteOrderOverride = this.mByteOrder;
                    if (mByteOrderOverride == 0)
                    {
                        A2LMODULE module = this.getParent<A2LMODULE>();
                        if (module != null)
                        {
                            A2LMOD_COMMON a2l_mod_common = module.RefModCommon;
                            if (a2l_mod_common != null)
                                mByteOrderOverride = a2l_mod_common.BYTE_ORDER;
                        }
                    }
                }
                return mByteOrderOverride;
            }
            set {
                A2LMOD_COMMON modCommon = this.getParent<A2LMODULE>()?.RefModCommon;
                // A value equal to the module's MOD_COMMON byte order is stored as 0 (not set), so
                // writeBaseValues does not write it explicitly. The resolved value is cleared so
                // the getter resolves it again.
                this.mByteOrder = (modCommon == null || modCommon.BYTE_ORDER != value) ? value : 0;
                mByteOrderOverride = 0; } // 0 == N.A.
        }
        BYTEORDER_TYPE mByteOrderOverride;
		/// <summary>
		/// <para>Lower physical limit of the instance or object.</para>
		/// </summary>
        [XmlAttribute]
        [Category("Data.Limit")]
        public double LowerLimit { get; set; }
		/// <summary>
		/// <para>Upper physical limit of the instance or object.</para>
		/// </summary>
		[XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimit { get; set; }

        /// <summary>
        /// <para>If not explicitly set or does not exist, the value from the linked compuMethod is taken.</para>
        /// </summary>
        [XmlAttribute]
        [TypeConverter(typeof(TCFormatRef))]
        [Category("Data")]
        public string Format
        {
            // Returns this object's own format when it is non-empty, otherwise the compu method's
            // non-empty format, otherwise null.
            get { return !(mFormat?.Length > 0) ? (RefCompuMethod?.Format?.Length > 0 ? RefCompuMethod.Format : null) : mFormat; }
            set { mFormat = value; mDecimalCount = -1; }
        }

        /// <summary>
        /// Format is not set, if it is null, empty or the value of Compu Method is one of the default compu methods.
        /// </summary>
        [Browsable(false)]
        public bool IsFormatNotSet
        {
            // A non-empty own format always counts as set. Without one, the format counts as not
            // set when the compu method's format is empty or the compu method is
            // mDefaultCompuMethod (the test names that one twice).
            get { return string.IsNullOrEmpty(mFormat) ? string.IsNullOrEmpty(this.RefCompuMethod?.Format) || this.RefCompuMethod == A2LCOMPU_METHOD.mDefaultCompuMethod || this.RefCompuMethod == A2LCOMPU_METHOD.mDefaultCompuMethod : false; }
        }

        /// <summary>
		/// <para>If not explicitly set or does not exist, the value from the linked compuMethod is taken.</para>
		/// </summary>
		[TypeConverter(typeof(TCUnitRef))]
		[XmlAttribute]
		[Category("Data")]
		public string Unit
        {
            get
            {
                // Caches the explicit unit or, failing that, the compu method's unit. Setting Unit
                // or Conversion clears the cache. A null compu unit leaves the cache null, so the
                // lookup repeats.
                if (mOverride_Unit != null)
                    return mOverride_Unit;
                else if (mPhysUnit != null)
                    mOverride_Unit = mPhysUnit;
                else
                    mOverride_Unit = this.RefCompuMethod?.Unit;
                return mOverride_Unit;
            }
            set { this.mPhysUnit = value; mOverride_Unit = null; }
        }
        string mOverride_Unit;

        /// <summary>
        /// Reference to the referenced <see cref="A2LCOMPU_METHOD"/>object or a built-in method (StandardConversion.bin).
        /// </summary>
        [XmlIgnore]
		[ReadOnly(true)]
		[Category("Data")]
		public A2LCOMPU_METHOD RefCompuMethod
        {
			get
			{
				// The compu method is looked up lazily in the project's CompDict and then cached.
				// This needs an A2LPROJECT ancestor whenever Conversion is non-empty. An empty
				// Conversion yields null.
				if (mRefCompuMethod == null && !string.IsNullOrEmpty(mConversion))
                    getCompuMethod(this.getParent<A2LPROJECT>().CompDict, this.mConversion, out mRefCompuMethod);
                return mRefCompuMethod;
			}
        }
        A2LCOMPU_METHOD mRefCompuMethod;
        [Category("Data")]
        [XmlIgnore]
        public IEnumerable<A2LREFBASE> RefFunctions
        {
			get
			{
                // Built once from the project's functions and groups, without duplicates. Later
                // changes to their references are not reflected unless mRefFunctions is cleared.
                if (mRefFunctions == null)
                {
                    mRefFunctions = new List<A2LREFBASE>();
                    A2LPROJECT project = this.getParent<A2LPROJECT>();
                    foreach (A2LREFBASE f in project.FuncDict.Values)
                    {
						if (f.ReferencedNodes.Contains(this) && !mRefFunctions.Contains(f))
							mRefFunctions.Add(f);
                    }
					foreach (A2LREFBASE f in project.GroupDict.Values)
					{
						if (f.ReferencedNodes.Contains(this) && !mRefFunctions.Contains(f))
							mRefFunctions.Add(f);
					}
				}
				return mRefFunctions;
            }
        }
        List<A2LREFBASE> mRefFunctions;
        public override IEnumerable<A2LREFBASE> getRefFunctions() { return RefFunctions; }

        #region Constructors
		/// <summary>
		/// Basic constructor required for reconstruction from xml.
		/// </summary>
		protected internal A2LCONVERSION_REF() { this.mFormat = string.Empty; }
        /// <summary>
        /// <para>Copy constructor.</para>
        /// </summary>
        /// <param name="node">The source node to copy.</param>
        /// <param name="parent">The parent of the object.</param>
        protected internal A2LCONVERSION_REF(A2LCONVERSION_REF node, A2LNODE parent) : base(node, parent)
		{
            this.mConversion = node.mConversion;
			this.mByteOrder = node.mByteOrder;
			this.mFormat = node.mFormat;
			this.mPhysUnit = node.mPhysUnit;
			this.LowerLimit = node.LowerLimit;
			this.UpperLimit = node.UpperLimit;
			this.mMemorySegmentRef = node.mMemorySegmentRef;
		}
        internal A2LCONVERSION_REF(int startLine) : base(startLine) { this.mFormat = string.Empty; }
        /// <summary>
        /// Creates the object from an instance referring to a typedef, applying the instance's overwrites.
        /// </summary>
        /// <param name="module"></param>
        /// <param name="instance"></param>
        /// <param name="tdConv"></param>
        protected A2LCONVERSION_REF(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_CONVERSION_REF tdConv) : base(module, instance)
        {
            this.mConversion = tdConv.Conversion;
            this.mByteOrder = tdConv.ByteOrder;
            this.mFormat = tdConv.Format;
            this.mPhysUnit = tdConv.PhysUnit;
            this.LowerLimit = tdConv.LowerLimit;
            this.UpperLimit = tdConv.UpperLimit;
            // Only overwrites with AxisNo 0 apply to the object itself. Later overwrites replace
            // earlier ones. The limits are taken only as a pair, when both are not NaN.
            foreach (A2LOVERWRITE overwrite in instance.getNodeList<A2LOVERWRITE>(false))
            {
                if (overwrite.AxisNo > 0)
                    continue;
                if (!string.IsNullOrEmpty(overwrite.Conversion))
                    this.mConversion = overwrite.Conversion;
                if (!string.IsNullOrEmpty(overwrite.PhysUnit))
                    this.mPhysUnit = overwrite.PhysUnit;
                if (!string.IsNullOrEmpty(overwrite.Format))
                    this.mFormat = overwrite.Format;
                if (!double.IsNaN(overwrite.LowerLimit) && !double.IsNaN(overwrite.UpperLimit))
                {
                    this.LowerLimit = overwrite.LowerLimit;
                    this.UpperLimit = overwrite.UpperLimit;
                }
            }
        }
        #endregion
        #region Methods
        protected internal override void writeBaseValues(System.IO.StreamWriter wr, string indent)
        {
            // The limit pair is written first, before the common address values.
            A2LNODE.writeValue(wr, indent, null, A2LNODE.toDec(this.LowerLimit) + " " + A2LNODE.toDec(this.UpperLimit));
            base.writeBaseValues(wr, indent);
            // Format and unit are written only when they differ, ignoring case, from the compu
            // method's values, so inherited values are not repeated.
            if (!string.IsNullOrEmpty(this.mFormat))
            {
                if (!string.Equals(mFormat, this.RefCompuMethod?.Format, StringComparison.OrdinalIgnoreCase))
                    A2LNODE.write(wr, indent, true, A2LC_Format, mFormat);
            }
            if (!string.IsNullOrEmpty(this.mPhysUnit))
            {
                if (!string.Equals(this.mPhysUnit, this.RefCompuMethod?.Unit, StringComparison.OrdinalIgnoreCase))
                    A2LNODE.write(wr, indent, true, A2LC_PhysUnit, this.mPhysUnit);
            }
            if (this.mByteOrder != 0)
            {
                A2LNODE.write(wr, indent, false, A2LC_ByteOrder, this.mByteOrder.ToString());
            }
            if (!string.IsNullOrEmpty(this.mMemorySegmentRef))
            {
                A2LNODE.write(wr, indent, false, A2LC_RefMemSeg, this.mMemorySegmentRef);
            }
		}
        #endregion
        #region Static methods
        /// <summary>
		/// Calculate value as a string statisfying format and conversion rule.
		/// </summary>
		/// <param name="value"></param>
		/// <param name="format"></param>
		/// <param name="dataType"></param>
		/// <param name="compuMethod"></param>
		/// <param name="decimalCount"></param>
		/// <returns></returns>
        public static string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, A2LCOMPU_METHOD compuMethod, int decimalCount)
        {
            // The limits are double.MinValue and double.MaxValue, so no violation is reported for
            // finite values.
            return toStringValue(value, format, dataType, compuMethod, decimalCount, double.MinValue, double.MaxValue, out bool lowerLimitViolated, out bool upperLimitViolated);
        }
        /// <summary>
		/// Calculate value as a string statisfying format and conversion rule.
		/// </summary>
		/// <param name="physValue"></param>
		/// <returns></returns>
        public string toStringValue(double physValue)
        {
            bool checkHex = false;
            // The same variable receives both violation flags, and its value is discarded.
            return toStringValue(physValue, ValueObjectFormat.Physical, default(DATA_TYPE), this.RefCompuMethod, this.DecimalCount, this.LowerLimit, this.UpperLimit, out checkHex, out checkHex);
		}
		/// <summary>
		/// Calculate value as a string statisfying format and conversion rule.
		/// </summary>
		/// <param name="value"></param>
		/// <param name="format"></param>
		/// <param name="dataType"></param>
		/// <param name="forceFmt"></param>
		/// <returns></returns>
        public string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, bool forceFmt = true)
        {
            bool checkHex = false;
            // With forceFmt false the decimal count is -1, so the value is printed unrounded.
            return toStringValue(value, format, dataType, this.RefCompuMethod, forceFmt ? this.DecimalCount : -1, this.LowerLimit, this.UpperLimit, out checkHex, out checkHex);
        }
        /// <summary>
		/// Calculate value as a string statisfying format and conversion rule.
		/// </summary>
		/// <param name="value"></param>
		/// <param name="format"></param>
		/// <param name="dataType"></param>
		/// <param name="lowerLimitViolated"></param>
		/// <param name="upperLimitViolated"></param>
		/// <returns></returns>
        public string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, out bool lowerLimitViolated, out bool upperLimitViolated)
        {
            return toStringValue(value, format, dataType, this.RefCompuMethod, this.DecimalCount, this.LowerLimit, this.UpperLimit, out lowerLimitViolated, out upperLimitViolated);
        }
		public static string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, A2LCOMPU_METHOD compuMethod, int decimalCount, double lowerLimit, double upperLimit, out bool lowerLimitViolated, out bool upperLimitViolated)
		{
            // Caps the count at 15. A negative count stays negative and means no rounding.
            decimalCount = Math.Min(15, decimalCount);	// maximum 15
            lowerLimitViolated = upperLimitViolated = false;
			// VTAB
			if (compuMethod?.ConversionType == CONVERSION_TYPE.TAB_VERB && format == ValueObjectFormat.Physical)
			{
				switch(compuMethod.RefCompuTab)
                {
					case A2LCOMPU_VTAB vtab:
						return vtab.toPhysical(value);
					case A2LCOMPU_VTAB_RANGE vtabRange:
						return vtabRange.toPhysical(value);
					default:
						break;
				}
			}

			switch(format)
			{
				case ValueObjectFormat.Physical:	// float
					// Limits are checked against the rounded value. For example, 10.004 with 2
					// decimals rounds to 10.00, which does not exceed an upper limit of 10.
					double d = decimalCount < 0 ? value : Math.Round(value, decimalCount);
                    lowerLimitViolated = d < lowerLimit;
					upperLimitViolated = d > upperLimit;
					// A count of 2 gives format "f2", so 3.14159 is printed as "3.14".
					return decimalCount < 0 ? d.ToString(CultureInfo.InvariantCulture) : d.ToString(string.Format("f{0}", decimalCount), CultureInfo.InvariantCulture);
				case ValueObjectFormat.Raw:
					return value.toDecimalString(dataType);
				case ValueObjectFormat.RawHex:
					return value.toHexString(dataType, false);
				case ValueObjectFormat.RawBin:
					return value.toBinaryString(dataType, false);
			}
			throw new NotSupportedException(format.ToString());
        }
        /// <summary>
        /// Drops the leading character, lowercases the rest and splits on '.', 'd' or 'f'. The
        /// second piece is the count. For example, "%8.3f" splits into "8", "3", "" and gives 3. A
        /// format with no separator, or with nothing after it such as "%8d", gives 0.
        /// </summary>
        public static int getDecimalCount(string format)
        {
			// e.g. "%19.18"	=> return 18
			//		"%23.11"
            if (string.IsNullOrEmpty(format) || format.Length < 2)
                return 0;
			string[] arr = format.Substring(1).ToLower().Split(FMT_SEPARATORS);
			return arr.Length < 2 || arr[1].Length == 0 ? 0 : int.Parse(arr[1]);
        }
		internal static readonly char[] FMT_SEPARATORS = new char[] { '.', 'd', 'f' };
		#endregion
		#region Internal methods
		/// <summary>
		/// Clears the resolved byte order, so the next read of ByteOrder resolves it again from the
		/// object and the module.
		/// </summary>
		internal void resetByteOrderOverride() { mByteOrderOverride = 0; }
		#endregion
		#region Protected members
		protected string mFormat;
		protected string mPhysUnit;
        protected string mMemorySegmentRef;
        #endregion
        public sealed override string ToString()
        {
            // Uses the display name field, so an unset display name yields Name.
            return !string.IsNullOrEmpty(mDisplayName) ? mDisplayName : Name;
        }
    } // class A2LCONVERSION_REF
} // namespace bravelia
