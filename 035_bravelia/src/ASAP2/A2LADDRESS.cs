using System;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// A2L base address object.
    /// <para>Reference from/to: <see cref="A2LCONVERSION_REF"/>, <see cref="A2LTYPEDEF"/>, <see cref="A2LINSTANCE"/>.</para>
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class A2LADDRESS : A2LNAMEDNODE, IA2LDescription
    {
        protected string mDisplayName = string.Empty;
        string mDescription;
        [DefaultValue(null)]
        [Category("Data")]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [XmlAttribute]
        public string Description {
            get { return mDescription; }
            set { mDescription = value; }
        }
        uint mAddress = uint.MaxValue;
        [XmlAttribute]
		[Category("Data")]
        [TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public uint Address
        {
            get { return mAddress; }
            set { mAddress = value; }
        }
        int mAdressExtension;
        [DefaultValue(0)]
        [Category("Data")]
        [XmlAttribute]
		public int AddressExtension
		{
			get { return mAdressExtension; }
			set { mAdressExtension = value; }
		}

		ScalingUnits mMaxRefreshUnit = ScalingUnits.NotSet;
        [TypeConverter(typeof(EnumConverter))]
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(ScalingUnits.NotSet)]
        public ScalingUnits MaxRefreshUnit
        {
            get { return mMaxRefreshUnit; }
            set { mMaxRefreshUnit = value; }
        }
		int mMaxRefreshRate;
        /// <summary>
		/// Maximal refresh rate.
		/// </summary>
		[Category("Data")]
        [DefaultValue(0)]
        [XmlAttribute]
        public int MaxRefreshRate
		{
			get { return mMaxRefreshRate; }
			set { mMaxRefreshRate = value; }
		}
		CALIBRATION_ACCESS mCalibAccess = CALIBRATION_ACCESS.NotSet;
        [XmlAttribute]
        [DefaultValue(CALIBRATION_ACCESS.NotSet)]
        [Category("Data")]
        public CALIBRATION_ACCESS CalibAccess
		{
			get { return mCalibAccess; }
			set { mCalibAccess = value; }
		}
        // LINKING
        string mSymbolLink;
        /// <summary>
		/// <para>Symbol name of the corresponding test object.</para>
		/// <para>The symbol type depends on the type of the corresponding object. Typical symbol types are</para>
		/// <para>variable or constant (==STRUCTURE_COMPONENT), function, data or code memory section.</para>
		/// <para>Note that the presence of this keyword excludes the optional description of the address.</para>
		/// </summary>
        [XmlAttribute]
        [Category("Data.Link")]
        public string SymbolLink
        {
            get { return mSymbolLink; }
            set { mSymbolLink = value; }
        }
        int mSymbolOffset;
        [DefaultValue(0)]
        [Category("Data.Link")]
        [XmlAttribute]
		public int SymbolOffset
		{
			get { return mSymbolOffset; }
			set { mSymbolOffset = value; }
        }
        string mModelLink;
        /// <summary>
		/// <para>Link with a formal model input.</para>
		/// </summary>
        [Category("Data.Link")]
        [XmlAttribute]
        public string ModelLink
		{
			get { return mModelLink; }
			set { mModelLink = value; }
        }

        /// <summary>
        /// Display name of the object. If not explicitly set, the value from Name is taken.
        /// </summary>
        [XmlAttribute]
        [Description("If not explicitly set, the value from Name is taken.")]
        [Browsable(true)]
        public sealed override string DisplayName {
            // The Name fallback applies only when the field equals string.Empty. If DisplayName is
            // set to null, the getter returns null, not Name.
            get { return mDisplayName == string.Empty ? this.Name : mDisplayName; }
            set { mDisplayName = value; }
        }
		/// <summary>
		/// Reference to the A2LINSTANCE object the address object was created from.
		/// </summary>
		[Category("Navigation")]
        [XmlIgnore]
        public A2LINSTANCE RefInstance { get; private set; }
        /// <summary>
        /// <c>true</c> if the address object was created from an <see cref="A2LINSTANCE"/>.
        /// </summary>
        public sealed override bool IsInstanced {
            // Objects built from an A2LINSTANCE are given SYMBOLIC_LINE as their start line, so
            // this test holds only for those objects and never for parsed ones.
            get { return this.StartLine == SYMBOLIC_LINE; }
        }

        /// <summary>
        /// Sentinel start line for objects built from an instance. It sits just below int.MaxValue,
        /// so a start line read from a file will not match it.
        /// </summary>
        internal const int SYMBOLIC_LINE = int.MaxValue - 1;

        #region Constructors
		/// <summary>
        /// Basic constructor required for reconstruction from xml.
		/// </summary>
		protected internal A2LADDRESS() { }
        /// <summary>
        /// <para>Copy constructor.</para>
        /// </summary>
        /// <param name="node">The source node to copy.</param>
        /// <param name="parent">The parent of the object.</param>
        protected internal A2LADDRESS(A2LADDRESS node, A2LNODE parent) : base(node, parent)
		{
			this.Description = node.Description;
			this.Address = node.Address;
			this.AddressExtension = node.AddressExtension;
			// The field is copied rather than DisplayName, so the copy still falls back to its own
			// Name while no explicit display name is set.
			this.mDisplayName = node.mDisplayName;
			this.MaxRefreshRate = node.MaxRefreshRate;
			this.MaxRefreshUnit = node.MaxRefreshUnit;
            this.CalibAccess = node.CalibAccess;
            this.SymbolLink = node.SymbolLink;
            this.SymbolOffset = node.SymbolOffset;
            this.ModelLink = node.ModelLink;
        }
        #endregion
		#region Methods
		/// <summary>
		/// Returns the memory size of the object.
		/// </summary>
		/// <returns></returns>
		public abstract int getMemorySize();
		/// <summary>
		/// Write common values of <see cref="A2LADDRESS"/> objects.
		/// </summary>
		/// <param name="wr"></param>
		/// <param name="indent"></param>
		protected internal virtual void writeBaseValues(System.IO.StreamWriter wr, string indent)
        {
            // Each optional keyword is written only when it differs from its default: 0, NotSet or
            // an empty string.
            if (this.AddressExtension != 0)
            {
                A2LNODE.write(wr, indent, false, A2LNODE.A2LC_EcuAdrExt, this.AddressExtension.ToString());
            }
            // The field is tested rather than DisplayName, so a display name that only falls back
            // to Name is never written out.
            if (!string.IsNullOrEmpty(this.mDisplayName))
			{
                A2LNODE.write(wr, indent, false, A2LC_DisplayId, this.mDisplayName);
            }
			if (this.CalibAccess != CALIBRATION_ACCESS.NotSet)
			{
                A2LNODE.write(wr, indent, false, A2LC_CalAccess, this.CalibAccess.ToString());
            }
            if (this.MaxRefreshUnit != ScalingUnits.NotSet)
			{
                // The unit is written as its integer enum value, followed by the rate. For
                // example, unit value 3 and rate 10 give "3 10".
                A2LNODE.write(wr, indent, false, A2LC_MaxRefresh, string.Format("{0} {1}", ((int)MaxRefreshUnit).ToString(), this.MaxRefreshRate));
            }
            if (!string.IsNullOrEmpty(SymbolLink))
            {
                // The symbol name is quoted and the offset is not. For example, SymbolLink sym
                // with offset 4 gives "sym" 4.
                A2LNODE.write(wr, indent, false, A2LC_SymbolLink, string.Format("\"{0}\" {1}", this.SymbolLink, this.SymbolOffset));
            }
            if (!string.IsNullOrEmpty(this.ModelLink))
            {
                A2LNODE.write(wr, indent, true, A2LC_ModelLink, this.ModelLink);
            }
	    }
		#endregion

		#region Internal Methods
		internal A2LADDRESS(int startLine) : base(startLine) { }
        /// <summary>
		/// Use this constructor if the instantiated type refers to a <see cref="A2LTYPEDEF"/> object (i.e. TYPEDEF_AXIS, TYPEDEF_CHARACTERISTIC or TYPEDEF_MEASUREMENT).
		/// </summary>
		/// <param name="module"></param>
		/// <param name="instance"></param>
		protected A2LADDRESS(A2LMODULE module, A2LINSTANCE instance) : base(SYMBOLIC_LINE) {
            this.RefInstance = instance;
			this.Name = instance.Name;
			this.Description = instance.Description;
			this.Address = instance.Address;
			this.AddressExtension = instance.AddressExtension;
			this.mDisplayName = instance.mDisplayName;
			this.MaxRefreshRate = instance.MaxRefreshRate;
			this.MaxRefreshUnit = instance.MaxRefreshUnit;
		}
        /// <summary>
        /// Reads Name from parameterList[startIndex] and the unescaped Description from the next
        /// entry. At least two entries must follow startIndex. This always returns true.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            this.Name = parameterList[i++];
            this.Description = parameterList[i++].unescapeStr();
            return true;
        }
        /// <summary>
        /// <para>Returns the connected link name if it exists.</para>
        /// <para>1. A2LADDRESS::SymbolLink. If not set:</para>
        /// <para>2. A2LCANAPE_EXT::LinkMap::Name</para>
        /// <para>3. A2LADDRESS::Name</para>
        /// </summary>
        /// <param name="offset"></param>
        /// <returns></returns>
        internal string getOffsetLinkName(out int offset)
        {
            // Resolution order: an explicit SymbolLink with its SymbolOffset, then the LinkMap
            // name of a direct A2LCANAPE_EXT child, then Name with offset 0.
            offset = 0;
            string name = this.Name;
            if (!string.IsNullOrEmpty(this.SymbolLink))
            {
                offset = this.SymbolOffset;
                name = this.SymbolLink;
            }
            else
            {
                var ext = this.getNode<A2LCANAPE_EXT>(false);
                if (ext != null && !string.IsNullOrEmpty(ext.LinkMap?.Name))
                {
                    name = ext.LinkMap?.Name;
                    // The bit offset is turned into bytes by integer division, so partial bytes
                    // are dropped. For example, 20 bits gives offset 2.
                    offset = ext.LinkMap.BitOffset / 8;
                }
            }
            return name;
        }
        protected void addFromInstance(A2LMODULE module, A2LType type, A2LTYPEDEF typedef)
        {
            // Type and Parent are set even when the typedef has no children.
            this.Type = type;
            this.Parent = module;
            // Add child objects of TYPEDEF to instance object
            if (typedef.Childs == null)
                return;
            if (this.Childs == null)
                this.Childs = new System.Collections.Generic.List<A2LNODE>();
            // The typedef's child node objects themselves are added, not copies, so the typedef
            // and this object share them.
            this.Childs.AddRange(typedef.Childs);
        }
        #endregion
        public virtual string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(this.Description, addUserObjects, maxLines);
        }
    } //class A2LADDRESS
}
