/*
 * Maps the parameters of an ODX diagnostic service onto XmlSerializer classes, one per XML type
 * name, and adds property-grid attributes for editing. ParBase holds names and the raw description
 * node, and ParBaseDef adds byte and bit positions, which Compare uses to order parameters. After
 * deserialization, each type that implements IODXRefBuilder turns its XML references into object
 * references in buildRefs, looking items up in ODXRoot by ID or by short name.
 * ParIdBase.initialize registers a keyed parameter in the root under its ID. COMParamRef also
 * pushes the values it resolves into the referenced Protocol.
 */
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing.Design;
using ComponentModel = System.ComponentModel;
using System.ComponentModel.Design;

namespace bravelia.Diagnose.ODX
{

    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public abstract class ParBase : IDescription
    {
        [XmlElement("SHORT-NAME")]
        public string SHORT_NAME { get => mName; set => mName = value; }
        private string mName;

        [XmlElement("LONG-NAME")]
        public string LONG_NAME { get => mLongName; set => mLongName = value; }
        private string mLongName;

        /// <summary>
        /// wrapped in "-Node, because order is important: XML schema
        /// </summary>
        [XmlAnyElement("DESC")]
        public XmlNode DESC;

        [XmlIgnore]
        [ComponentModel.Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description
        {
            // Returns the inner XML, so any tags inside the description come back as part of the
            // text. Returns an empty string when there is no DESC node.
            get => DESC?.InnerXml ?? string.Empty;
            // Passes the current node to ODXFile.getDESC along with the new text and keeps the
            // node it returns.
            set => DESC = ODXFile.getDESC(DESC, value);
        }

        public override string ToString()
        {
            // Falls back to the short name, which may itself be null, when the long name is null
            // or empty.
            if (!string.IsNullOrEmpty(LONG_NAME))
                return LONG_NAME;
            return SHORT_NAME;
        }

        /// <summary>
        /// Sort comparison: every ParBaseDef comes before any other parameter, and two
        /// non-ParBaseDef parameters compare equal. ParSystem is not a ParBaseDef, so it sorts last
        /// whatever its own positions are.
        /// </summary>
        internal static int Compare(
            ParBase left,
            ParBase right)
        {
            if (!(left is ParBaseDef cplx))
                return right is ParBaseDef ? 1 : 0;
            if (!(right is ParBaseDef p))
                return -1;
            int i = cplx.BYTE_POSITION.CompareTo(p.BYTE_POSITION);
            // Byte position decides first and bit position breaks ties. Byte 2 bit 4 against byte
            // 2 bit 0 gives 1, and byte 1 against byte 3 gives -1 without looking at bits.
            return i == 0 ? cplx.BIT_POSITION.CompareTo(p.BIT_POSITION) : i;
        }
    }

    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    [XmlType("DYNAMIC")]
    public sealed class ParDynamic : ParBase
    {
    }

    /// <summary>
    /// Declares its own byte and bit positions because it does not derive from ParBaseDef.
    /// </summary>
    [XmlType("SYSTEM")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParSystem : ParBase, ODXInterfaces.IODXRefBuilder
    {
        [XmlAttribute]
        public SysParmType SYSPARAM { get => msys; set => msys = value; }
        private SysParmType msys;

        [XmlElement("BYTE-POSITION")]
        public uint BYTE_POSITION { get => mBstartPos; set => mBstartPos = value; }
        private uint mBstartPos;

        [ComponentModel.DefaultValue(typeof(byte), "0")]
        [XmlElement("BIT-POSITION")]
        public uint BIT_POSITION { get => mBstartPos2; set => mBstartPos2 = value; }
        /// <summary>
        /// Left at 0 when the XML has no BIT-POSITION element.
        /// </summary>
        private uint mBstartPos2;

        /// <summary>
        /// The DOP can be referenced by ID here or by short name in DOP_SNREF. buildRefs prefers
        /// the ID.
        /// </summary>
        [XmlElement("DOP-REF")]
        public IdRef DOP_REF;

        [XmlElement("DOP-SNREF")]
        public SnRef DOP_SNREF;

        /// <summary>
        /// DOP-REF
        /// </summary>
        [XmlIgnore]
        public Id DopRef
        {
            get => mDop;
            private set => mDop = value;
        }
        private Id mDop;

        public void buildRefs(ODXRoot odx)
        {
            // If DOP_REF is missing or its ID_REF is empty, looks the DOP up by short name in the
            // data dictionary spec. Otherwise resolves it by ID.
            DopRef = string.IsNullOrEmpty(DOP_REF?.ID_REF) 
                ? odx.GetByName<NamedId>(odx.DIAG_DATA_DICTIONARY_SPEC, DOP_SNREF, true)
                : odx.GetById<Id>(DOP_REF);
        }

    }

    /// <summary>
    /// Base for the parameters that have a position in the message. Only these take part in
    /// Compare's byte-then-bit ordering.
    /// </summary>
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public abstract class ParBaseDef : ParBase
    {
        [System.Xml.Serialization.XmlAttribute]
        public string SEMANTIC { get => mSemantic; set => mSemantic = value; }
        private string mSemantic;

        [System.Xml.Serialization.XmlElement("BYTE-POSITION")]
        public uint BYTE_POSITION { get => mBstartPos; set => mBstartPos = value; }
        private uint mBstartPos;

        [ComponentModel.DefaultValue(typeof(byte), "0")]
        [System.Xml.Serialization.XmlElement("BIT-POSITION")]
        public uint BIT_POSITION { get => mBstartPos2; set => mBstartPos2 = value; }
        private uint mBstartPos2;

        [System.Xml.Serialization.XmlElement("PHYSICAL-DEFAULT-VALUE")]
        public string PHYSICAL_DEFAULT_VALUE { get => mPhysicaldDef; set => mPhysicaldDef = value; }
        /// <summary>
        /// The physical default is kept as raw text and never converted here.
        /// </summary>
        private string mPhysicaldDef;

    }

    /// <summary>
    /// PARAMS.CODED-CONST
    /// </summary>
    [System.Xml.Serialization.XmlType("CODED-CONST")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParCodedConst : ParBaseDef
    {
        /// <summary>
        /// Fixed coded value for this parameter, read as a 64-bit integer.
        /// </summary>
        [System.Xml.Serialization.XmlElement("CODED-VALUE")]
        public long CODED_VALUE { get => mConstValue; set => mConstValue = value; }
        private long mConstValue;

        [System.Xml.Serialization.XmlElement("DIAG-CODED-TYPE")]
        public DiagCodedTypeBase DIAG_CODED_TYPE {
            get => mCodedType;
            set => mCodedType = value;
        }
        private DiagCodedTypeBase mCodedType;
    }

    /// <summary>
    /// PARAMS.MATCHING-REQUEST-PARAM
    /// </summary>
    [System.Xml.Serialization.XmlType("MATCHING-REQUEST-PARAM")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParMatchRequestParam : ParBaseDef
    {
        /// <summary>
        /// Both values are bytes, so REQUEST-BYTE-POS and BYTE-LENGTH must lie between 0 and 255 to
        /// deserialize.
        /// </summary>
        [System.Xml.Serialization.XmlElement("REQUEST-BYTE-POS")]
        public byte REQUEST_BYTE_POS { get => mReqBstartPos; set => mReqBstartPos = value; }
        private byte mReqBstartPos;

        [System.Xml.Serialization.XmlElement("BYTE-LENGTH")]
        public byte BYTE_LENGTH { get => mByteLength; set => mByteLength = value; }
        private byte mByteLength;
    }

    /// <summary>
    /// PARAMS.NRC-CONST
    /// </summary>
    [System.Xml.Serialization.XmlType("NRC-CONST")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParNrcConst : ParBaseDef
    {
        /// <summary>
        /// Read from a CODED-VALUES wrapper element that holds one CODED-VALUE child per value.
        /// </summary>
        [System.Xml.Serialization.XmlArray("CODED-VALUES")]
        [System.Xml.Serialization.XmlArrayItem("CODED-VALUE")]
        public System.Collections.Generic.List<long> CODED_VALUES
        {
            get => mCodedValues;
            set => mCodedValues = value;
        }
        private System.Collections.Generic.List<long> mCodedValues;

        [System.Xml.Serialization.XmlElement("DIAG-CODED-TYPE")]
        public DiagCodedTypeStd DIAG_CODED_TYPE {
            get => mCodedType;
            set => mCodedType = value;
        }
        private DiagCodedTypeStd mCodedType;

        /// <summary>
        /// Returns 0 when the list is null or empty. Otherwise only the first coded value is used,
        /// cast to byte, so it carries over unchanged only when it is between 0 and 255.
        /// </summary>
        public byte getErrorCode() => (byte)(CODED_VALUES != null && CODED_VALUES.Count > 0 ? CODED_VALUES[0] : 0);
    }

    /// <summary>
    /// RESERVED
    /// </summary>
    [System.Xml.Serialization.XmlType("RESERVED")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParReserved : ParBaseDef
    {
        ///<summary>
        /// mandatory, default = 8
        ///</summary>
        [System.Xml.Serialization.XmlElement("BIT-LENGTH")]
        [ComponentModel.DefaultValue(typeof(ulong), "8")]
        public ulong BIT_LENGTH { get => mBitLength; set => mBitLength = value; }
        private ulong mBitLength;

        /// <summary>
        /// Because XmlSerializer calls this constructor before setting elements, a RESERVED
        /// parameter without BIT-LENGTH keeps the value 8.
        /// </summary>
        public ParReserved() => mBitLength = 8U;
    }

    /// <summary>
    /// VALUE
    /// </summary>
    [System.Xml.Serialization.XmlType("VALUE")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public class ParValue : ParBaseDef, ODXInterfaces.IODXRefBuilder
    {
        [System.Xml.Serialization.XmlElement("DOP-REF")]
        [ComponentModel.Browsable(false)]
        public IdRef DOP_REF;

        [System.Xml.Serialization.XmlElement("DOP-SNREF")]
        public SnRef DOP_SNREF;

        /// <summary>
        /// DOP-REF
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Id DopRef
        {
            get => mDop;
            private set => mDop = value;
        }
        private Id mDop;

        /// <summary>
        /// Same resolution as ParSystem: use the DOP ID when one is present, otherwise look the DOP
        /// up by short name in the data dictionary spec.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            DopRef = string.IsNullOrEmpty(DOP_REF?.ID_REF) 
                ? odx.GetByName<NamedId>(odx.DIAG_DATA_DICTIONARY_SPEC, DOP_SNREF, true) 
                : odx.GetById<Id>(DOP_REF);
        }
    }

    /// <summary>
    /// PARAM.PHYS-CONST
    /// </summary>
    [System.Xml.Serialization.XmlType("PHYS-CONST")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParPhysConst : ParValue
    {
        /// <summary>
        /// Inherits the DOP references and buildRefs from ParValue. The constant itself is kept as
        /// a string.
        /// </summary>
        [System.Xml.Serialization.XmlElement("PHYS-CONSTANT-VALUE")]
        public string PHYS_CONSTANT_VALUE { get => constValue; set => constValue = value; }
        private string constValue;
    }

    public abstract class ParIdBase : ParBaseDef, IId
    {
        [System.ComponentModel.Browsable(false)]
        [XmlAttribute]
        public string ID { get => mID; set => mID = value; }
        private string mID;

        /// <summary>
        /// Adds this parameter to the root under its ID, then keeps a back-reference to that root.
        /// </summary>
        public void initialize(ODXRoot odx)
        {
            odx.AddItem(ID, this);
            Odx = odx;
        }

        /// <summary>
        /// Null until initialize has run, since this property is set nowhere else.
        /// </summary>
        [XmlIgnore]
        // not handled by XMLSerializer
        public ODXRoot Odx
        {
            get => mOdx;
            private set => mOdx = value;
        }
        private ODXRoot mOdx;
    }

    /// <summary>
    /// PARAMS.LENGTH_KEY
    /// </summary>
    [System.Xml.Serialization.XmlType("LENGTH-KEY")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParLength : ParIdBase, ODXInterfaces.IODXRefBuilder
    {
        [System.Xml.Serialization.XmlElement("DOP-REF")]
        [ComponentModel.Browsable(false)]
        public IdRef DOP_REF;

        [System.Xml.Serialization.XmlElement("DOP-SNREF")]
        public SnRef DOP_SNREF;

        /// <summary>
        /// DOP-REF
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Id DopRef
        {
            get => mDop;
            private set => mDop = value;
        }
        private Id mDop;

        /// <summary>
        /// Resolves the DOP for a length key, preferring the ID reference and falling back to the
        /// short name.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            DopRef = string.IsNullOrEmpty(DOP_REF?.ID_REF) 
                ? odx.GetByName<NamedId>(odx.DIAG_DATA_DICTIONARY_SPEC, DOP_SNREF, true) 
                : odx.GetById<Id>(DOP_REF);
        }
    }

    /// <summary>
    /// PARAMS.TABLE-KEY
    /// </summary>
    [System.Xml.Serialization.XmlType("TABLE-KEY")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParTableKey : ParIdBase, ODXInterfaces.IODXRefBuilder
    {
        [ComponentModel.Browsable(false)]
        [System.Xml.Serialization.XmlElement("TABLE-REF")]
        public IdRef TABLE_REF;

        [ComponentModel.Browsable(false)]
        [System.Xml.Serialization.XmlElement("TABLE-ROW-REF")]
        public IdRef TABLE_ROW_REF;

        [System.Xml.Serialization.XmlIgnore]
        public Table TableRef
        {
            get => mTabRef;
            private set => mTabRef = value;
        }
        private Table mTabRef;

        [System.Xml.Serialization.XmlIgnore]
        public TableRow TableRowRef
        {
            get => mTabRowRef;
            private set => mTabRowRef = value;
        }
        private TableRow mTabRowRef;

        /// <summary>
        /// Resolves the table and the row separately, each from its own reference.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            TableRef = odx.GetById<Table>(TABLE_REF);
            TableRowRef = odx.GetById<TableRow>(TABLE_ROW_REF);
        }
    }

    /// <summary>
    /// TABLE.XXX.TABLE-ENTRY
    /// </summary>
    [System.Xml.Serialization.XmlType("TABLE-ENTRY")]
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class ParTableEntry : ParIdBase, ODXInterfaces.IODXRefBuilder
    {
        [ComponentModel.Browsable(false)]
        public string ROW_FRAGMENT_
        {
            // Enum names use '_' where the XML uses '-', so the two getters and setters swap the
            // characters. A value that fails to parse resets the fragment to the enum's default.
            get => mRowFragment.ToString().Replace('_', '-');
            set => System.Enum.TryParse(value.Replace('-', '_'), out mRowFragment);
        }

        [System.Xml.Serialization.XmlIgnore]
        public RowFragment RowFragment
        {
            get => mRowFragment;
            set => mRowFragment = value;
        }
        RowFragment mRowFragment;

        [System.Xml.Serialization.XmlElement("TABLE-ROW-REF")]
        [ComponentModel.Browsable(false)]
        public IdRef TABLE_ROW_REF;

        [System.Xml.Serialization.XmlIgnore]
        public TableRow TableRowRef
        {
            get => mTableRowRef;
            private set => mTableRowRef = value;
        }
        private TableRow mTableRowRef;

        /// <summary>
        /// Resolves only the row reference. The row fragment needs no lookup.
        /// </summary>
        public void buildRefs(ODXRoot odx) => TableRowRef = odx.GetById<TableRow>(TABLE_ROW_REF);
    }

    [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    [XmlType("TABLE-STRUCT")]
    public sealed class ParTableStruct : ParBaseDef, ODXInterfaces.IODXRefBuilder
    {
        [ComponentModel.Browsable(false)]
        [XmlElement("TABLE-KEY-REF")]
        public IdRef TABLE_KEY_REF;

        /// <summary>
        /// TABLE-KEY-REF
        /// </summary>
        [XmlIgnore]
        public ParTableKey TableKeyRef
        {
            get => mTabKeyDef;
            private set => mTabKeyDef = value;
        }
        private ParTableKey mTabKeyDef;

        /// <summary>
        /// Looks up a TABLE-KEY parameter by ID. These parameters are registered in the root under
        /// their ID by ParIdBase.initialize.
        /// </summary>
        public void buildRefs(ODXRoot odx) => TableKeyRef = odx.GetById<ParTableKey>(TABLE_KEY_REF);
    }

    /// <summary>
    /// Is itself an IdRef, so buildRefs can pass this to GetById to resolve the parameter it points
    /// at.
    /// </summary>
    [ComponentModel.TypeConverter(typeof(ComponentModel.ExpandableObjectConverter))]
    public sealed class COMParamRef : IdRef, IDescription, ODXInterfaces.IODXRefBuilder
    {
        [System.Xml.Serialization.XmlElement("SIMPLE-VALUE")]
        public string SIMPLE_VALUE { get => mSimpleValue; set => mSimpleValue = value; }
        private string mSimpleValue;

        public string VALUE { get => mValue; set => mValue = value; }
        private string mValue;

        /// <summary>
        /// Read from a COMPLEX-VALUE wrapper whose SIMPLE-VALUE children fill the array in document
        /// order.
        /// </summary>
        [System.Xml.Serialization.XmlArray("COMPLEX-VALUE")]
        [System.Xml.Serialization.XmlArrayItem("SIMPLE-VALUE")]
        public string[] COMPLEX_VALUE { get => mComplexValues; set => mComplexValues = value; }
        private string[] mComplexValues;

        [XmlAnyElement("DESC")]
        public XmlNode DESC;

        [XmlIgnore]
        [ComponentModel.Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description
        {
            get => DESC?.InnerXml ?? string.Empty;
            set => DESC = ODXFile.getDESC(DESC, value);
        }

        [System.Xml.Serialization.XmlElement("PROTOCOL-SNREF")]
        public SnRef PROTOCOL_SNREF;

        [System.Xml.Serialization.XmlIgnore]
        public Protocol Protocol
        {
            get => mComProtoRef;
            private set => mComProtoRef = value;
        }
        private Protocol mComProtoRef;

        [System.Xml.Serialization.XmlIgnore]
        public Id IdRef
        {
            get => mRef;
            private set => mRef = value;
        }
        private Id mRef;

        /// <summary>
        /// Nothing beyond IdRef is set when PROTOCOL_SNREF is absent or the protocol is not found.
        /// A simple parameter whose name ends in "baudrate" with a parseable default sets the
        /// protocol's baudrate and is not added to Parameters. A complex parameter configures the
        /// protocol and is not added either. Every other target, including a simple parameter that
        /// fails the baudrate test, ends up in Protocol.Parameters.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            IdRef = odx.GetById<Id>(this);
            Protocol = PROTOCOL_SNREF != null 
                ? odx.GetByName<Protocol>(odx.COMPARAM_SPEC, PROTOCOL_SNREF, true) 
                : null;
            if (Protocol != null)
            {
                if (IdRef is ComParam cp)
                {
                    // The name test uses ComParam's own ToString and ignores case. The default
                    // value must parse as a CANBaudrate member name or number.
                    if (cp.ToString().EndsWith("baudrate",System.StringComparison.OrdinalIgnoreCase) 
                        && System.Enum.TryParse(cp.PHYSICAL_DEFAULT_VALUE, out bravelia.Comm.CAN.CANBaudrate cb))
                    {
                        Protocol.Baudrate = cb;
                        return;
                    }
                }
                else if (IdRef is ComplexComParam ccp)
                {
                    Protocol.parseComParams(ccp.COMPARAMS);
                    // A null array gives a null count, which compares false, so the CAN IDs are
                    // only read when values exist.
                    if (COMPLEX_VALUE?.Count() > 0)
                    {
                        try
                        {
                            // Reads the physical request, physical response and functional request
                            // IDs from slots 2, 5 and 8. With fewer than nine values the index
                            // throws. The empty catch absorbs that, and any IDs assigned before
                            // the failure are kept.
                            Protocol.PhysReqCANId = Protocol.StoF(COMPLEX_VALUE[2], false);
                            Protocol.PhysRespCANId = Protocol.StoF(COMPLEX_VALUE[5], false);
                            Protocol.FuncReqCANId = Protocol.StoF(COMPLEX_VALUE[8], false);
                        }
                        catch { }
                    }
                    // Runs after parseComParams whether or not the CAN IDs were read.
                    Protocol.notifyCanbusStartup();
                    return;
                }
                Protocol.Parameters.Add(this);
            }
        }

        public override string ToString()
        {
            var strs = ID_REF?.Split('.');
            // Shows the last dot-separated segment of ID_REF, so "ID_A.ID_B" displays as "ID_B". A
            // null ID_REF falls back to the base ToString.
            return (strs == null || strs.Length == 0) ? base.ToString() : strs[strs.Length - 1];
        }
    
    }

}
