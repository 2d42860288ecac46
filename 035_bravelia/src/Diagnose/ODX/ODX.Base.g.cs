using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing.Design;
using static bravelia.Helpers.Extensions;

// ReSharper disable All

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class StaticField : NamedDescId, ODXInterfaces.IODXRefBuilder
    {
        bool _mIsVisible;
        IdRef _mBasicStructureRef;
        long _mFixedNumberOfItems;
        long _mItemByteSize;

        [XmlAttribute(AttributeName = "IS-VISIBLE")]
        public bool IS_VISIBLE { get => _mIsVisible; set { _mIsVisible = value; } }

        [XmlElement("BASIC-STRUCTURE-REF")]
        public IdRef BASIC_STRUCTURE_REF { get => _mBasicStructureRef; set { _mBasicStructureRef = value; } }

        [XmlElement("FIXED-NUMBER-OF-ITEMS")]
        public long FIXED_NUMBER_OF_ITEMS { get => _mFixedNumberOfItems; set { _mFixedNumberOfItems = value; } }

        [XmlElement("ITEM-BYTE-SIZE")]
        public long ITEM_BYTE_SIZE { get => _mItemByteSize; set { _mItemByteSize = value; } }

        [XmlIgnore]
        public Structure BasicStructureRef;

        void ODXInterfaces.IODXRefBuilder.buildRefs(ODXRoot odx) =>
            BasicStructureRef = odx.Resolve<Structure>(BASIC_STRUCTURE_REF);
    }

    public sealed class DynamicLengthField : EndOfPDUField
    {
        long _mOffset;
        DetermineNumberOfItems _mDetermineNumberOfItems;

        public long OFFSET { get => _mOffset; set { _mOffset = value; } }

        [XmlElement("DETERMINE-NUMBER-OF-ITEMS")]
        public DetermineNumberOfItems DETERMINE_NUMBER_OF_ITEMS
        {
            get => _mDetermineNumberOfItems;
            set { _mDetermineNumberOfItems = value; }
        }
    }

    public sealed class Dtc : NamedId
    {
        int _mTroubleCode;
        string _mDisplayTroubleCode;
        string _mText;

        [XmlElement("TROUBLE-CODE")]
        public int TROUBLE_CODE { get => _mTroubleCode; set { _mTroubleCode = value; } }

        [XmlElement("DISPLAY-TROUBLE-CODE")]
        public string DISPLAY_TROUBLE_CODE { get => _mDisplayTroubleCode; set { _mDisplayTroubleCode = value; } }

        public string TEXT { get => _mText; set { _mText = value; } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public struct PhysicalType
    {
        BaseDataType _mBaseDataType;
        string _mDisplayRadix;
        int _mPrecision;

        [XmlAttribute(AttributeName = "BASE-DATA-TYPE")]
        public BaseDataType BASE_DATA_TYPE { get => _mBaseDataType; set { _mBaseDataType = value; } }

        [XmlAttribute(AttributeName = "DISPLAY-RADIX")]
        public string DISPLAY_RADIX { get => _mDisplayRadix; set { _mDisplayRadix = value; } }

        [DefaultValue(0)]
        public int PRECISION { get => _mPrecision; set { _mPrecision = value; } }

        public override string ToString() => BASE_DATA_TYPE.ToString();
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DtcDop : DataObjectProp, Internal.IOdxResolvable
    {
        List<object> _mDTCS;
        Dictionary<int, Dtc> _mDtcs;

        [XmlArray("DTCS")]
        [XmlArrayItem("DTC", typeof(Dtc))]
        [XmlArrayItem("DTC-REF", typeof(IdRef))]
        public List<object> DTCS_ { get => _mDTCS; set { _mDTCS = value; } }

        [XmlIgnore]
        public Dictionary<int, Dtc> Dtcs { get => _mDtcs; private set { _mDtcs = value; } }

        void Internal.IOdxResolvable.resolve(ODXRoot odx)
        {
            Dtcs = new Dictionary<int, Dtc>();
            foreach (object o in DTCS_)
            {
                if (o is Dtc dtc)
                {
                    Dtcs[dtc.TROUBLE_CODE] = dtc;
                }
                else if (o is IdRef r)
                {
                    Dtc d = odx.Resolve<Dtc>(r);
                    if (d != null)
                    {
                        Dtcs[d.TROUBLE_CODE] = d;
                    }
                }
            }
        }
    }

    public class EndOfPDUField : NamedId, ODXInterfaces.IODXRefBuilder
    {
        Structure _mBasicStructureRef;

        [XmlElement("BASIC-STRUCTURE-REF")]
        public IdRef BASIC_STRUCTURE_REF;

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            odx.NamedNodes[SHORT_NAME] = this;
        }

        [XmlIgnore]
        public Structure BasicStructureRef { get => _mBasicStructureRef; private set { _mBasicStructureRef = value; } }

        public void buildRefs(ODXRoot odx) =>
            BasicStructureRef = odx.Resolve<Structure>(BASIC_STRUCTURE_REF);
    }

    public abstract class LimitBase : IDescription
    {
        [XmlAnyElement("DESC")]
        public XmlNode DESC;

        [XmlIgnore]
        public double LowerLimit;
        [XmlIgnore]
        public double UpperLimit;

        [XmlElement("LOWER-LIMIT")]
        [Browsable(false)]
        public string LOWER_LIMIT { get => LowerLimit.ToString(CultureInfo.InvariantCulture); set { LowerLimit = string.IsNullOrEmpty(value) ? 0 : parse2DoubleVal(value); } }

        [XmlElement("UPPER-LIMIT")]
        [Browsable(false)]
        public string UPPER_LIMIT { get => UpperLimit.ToString(CultureInfo.InvariantCulture); set { UpperLimit = string.IsNullOrEmpty(value) ? 0 : parse2DoubleVal(value); } }

        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [XmlIgnore]
        public string Description { get => DESC?.InnerXml ?? string.Empty; set { DESC = ODXFile.createXElement(DESC, value); } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ScaleConstr : LimitBase
    {
        public ValidType mValidity;
        string _mShortLabel;

        [XmlElement("SHORT-LABEL")]
        public string SHORT_LABEL { get => _mShortLabel; set { _mShortLabel = value; } }

        [Browsable(false)]
        [XmlAttribute(AttributeName = "VALIDITY")]
        public string VALIDITY_ { get => Validity.ToString().Replace('_', '-'); set { _ = Enum.TryParse(value.Replace('-', '_'), out mValidity); } }

        [DefaultValue(ValidType.VALID)]
        [XmlIgnore]
        public ValidType Validity { get => mValidity; set { mValidity = value; } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class InternalConstr : LimitBase
    {
        ScaleConstr[] _mScaleConstrs;

        [XmlArray("SCALE-CONSTRS")]
        [XmlArrayItem("SCALE-CONSTR")]
        public ScaleConstr[] SCALE_CONSTRS { get => _mScaleConstrs; set { _mScaleConstrs = value; } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class DataObjectProp : NamedDescId, ODXInterfaces.IODXRefBuilder
    {
        CompuMethod _mCompuMethod;
        DiagCodedTypeBase _mDiagCodedType;
        PhysicalType _mPhysicalType;
        InternalConstr _mInternallConstr;

        [XmlElement("UNIT-REF")]
        public IdRef UNIT_REF;

        [XmlElement("COMPU-METHOD")]
        public CompuMethod COMPU_METHOD { get => _mCompuMethod; set { _mCompuMethod = value; } }

        [XmlElement("DIAG-CODED-TYPE")]
        public DiagCodedTypeBase DIAG_CODED_TYPE { get => _mDiagCodedType; set { _mDiagCodedType = value; } }

        [XmlElement("PHYSICAL-TYPE")]
        public PhysicalType PHYSICAL_TYPE { get => _mPhysicalType; set { _mPhysicalType = value; } }

        [XmlElement("INTERNAL-CONSTR")]
        public InternalConstr INTERNAL_CONSTR { get => _mInternallConstr; set { _mInternallConstr = value; } }

        [XmlIgnore]
        public Unit UnitRef { get; private set; }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            odx.NamedNodes[SHORT_NAME] = this;
        }

        public void buildRefs(ODXRoot odx) =>
            UnitRef = odx.Resolve<Unit>(UNIT_REF);
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class DefaultCase : ODXInterfaces.IODXRefBuilder
    {
        string _mShortName;

        [XmlElement("SHORT-NAME")]
        public string SHORT_NAME { get => _mShortName; set { _mShortName = value; } }

        [XmlElement("STRUCTURE-REF")]
        public IdRef STRUCTURE_REF;

        [XmlIgnore]
        public Structure StructureRef { get; private set; }

        public void buildRefs(ODXRoot odx) =>
            StructureRef = odx.Resolve<Structure>(STRUCTURE_REF);
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Case : DefaultCase
    {
        string _mLowerLimit;
        string _mUpperLimit;

        [XmlElement("LOWER-LIMIT")]
        public string LOWER_LIMIT { get => _mLowerLimit; set { _mLowerLimit = value; } }

        [XmlElement("UPPER-LIMIT")]
        public string UPPER_LIMIT { get => _mUpperLimit; set { _mUpperLimit = value; } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class SwitchKey : ODXInterfaces.IODXRefBuilder
    {
        byte _mBytePosition;

        [XmlElement("BYTE-POSITION")]
        public byte BYTE_POSITION { get => _mBytePosition; set { _mBytePosition = value; } }

        [XmlElement("DATA-OBJECT-PROP-REF")]
        public IdRef DATA_OBJECT_PROP_REF;

        [XmlIgnore]
        public Id DataObjectPropRef { get; private set; }

        public void buildRefs(ODXRoot odx) =>
            DataObjectPropRef = odx.Resolve<Id>(DATA_OBJECT_PROP_REF);
    }

    public sealed class Mux : NamedDescId
    {
        byte _mByteposition;
        SwitchKey _mSwitchKey;
        DefaultCase _mDefaultCase;
        Case[] _mCases;

        [XmlElement("BYTE-POSITION")]
        public byte BYTE_POSITION { get => _mByteposition; set { _mByteposition = value; } }

        [XmlElement("SWITCH-KEY")]
        public SwitchKey SWITCH_KEY { get => _mSwitchKey; set { _mSwitchKey = value; } }

        [XmlElement("DEFAULT-CASE")]
        public DefaultCase DEFAULT_CASE { get => _mDefaultCase; set { _mDefaultCase = value; } }

        [XmlArray("CASES")]
        [XmlArrayItem("CASE")]
        public Case[] CASES { get => _mCases; set { _mCases = value; } }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            odx.NamedNodes[SHORT_NAME] = this;
        }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class TableRow : NamedId, ODXInterfaces.IODXRefBuilder
    {
        string _mKey;

        [XmlElement("KEY")]
        public string KEY { get => _mKey; set { _mKey = value; } }

        [XmlElement("STRUCTURE-REF")]
        public IdRef STRUCTURE_REF;

        [XmlIgnore]
        public Structure StructureRef { get; private set; }

        public void buildRefs(ODXRoot odx) =>
            StructureRef = odx.Resolve<Structure>(STRUCTURE_REF);
    }

    public sealed class Table : NamedId, ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("KEY-DOP-REF")]
        public IdRef KEY_DOP_REF;

        TableRow[] _mRows;

        [XmlElement("TABLE-ROW")]
        [Browsable(false)]
        public TableRow[] ROWS { get => _mRows; set { _mRows = value; } }

        [XmlElement("TABLE-ROW-REF")]
        public IdRef[] TABLE_ROW_REFs;

        [XmlIgnore]
        public Id KeyDopRef { get; private set; }

        [XmlIgnore]
        public List<TableRow> TableRows { get; private set; }

        public void buildRefs(ODXRoot odx)
        {
            KeyDopRef = odx.Resolve<Id>(KEY_DOP_REF);
            if (ROWS?.Length > 0)
            {
                TableRows.AddRange(ROWS);
            }
            if (TABLE_ROW_REFs?.Length > 0)
            {
                foreach (IdRef r in TABLE_ROW_REFs)
                {
                    TableRow tr = odx.Resolve<TableRow>(r);
                    if (tr != null)
                    {
                        TableRows.Add(tr);
                    }
                }
            }
        }

        public Table()
        {
            TableRows = new List<TableRow>();
        }
    }

    public sealed class EnvDataDesc : NamedId, ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("PARAM-SNREF")]
        public SnRef PARAM_SNREF;

        List<EnvDataParamContainer> _mEnvDatas;
        [XmlArray("ENV-DATAS")]
        [XmlArrayItem("ENV-DATA")]
        public List<EnvDataParamContainer> ENV_DATAS { get => _mEnvDatas; set { _mEnvDatas = value; } }

        [XmlArray("ENV-DATA-REFS")]
        [XmlArrayItem("ENV-DATA-REF")]
        public List<IdRef> ENV_DATA_REFS;

        [XmlIgnore]
        public List<EnvDataParamContainer> EnvDataRefs { get; set; }

        [XmlIgnore]
        public ParBase ParamRef { get; private set; }

        public void buildRefs(ODXRoot odx)
        {
            ParamRef = odx.FindNode<ParBase>(odx.DiagLayerParent, PARAM_SNREF, true);
            if (ENV_DATA_REFS?.Count > 0)
            {
                foreach (IdRef eR in ENV_DATA_REFS)
                {
                    EnvDataParamContainer e = odx.Resolve<EnvDataParamContainer>(eR);
                    if (e != null)
                    {
                        EnvDataRefs.Add(e);
                    }
                }
            }
        }

        public EnvDataDesc()
        {
            EnvDataRefs = new List<EnvDataParamContainer>();
        }
    }
}
