/*
 * Defines the XML-serializable model for the flash-memory and vehicle-connector sections of an ODX
 * document. The serializer fills the raw attribute, element and reference fields. Each
 * IODXRefBuilder type then has buildRefs called with the ODXRoot, which turns those references
 * into the typed objects exposed through the XmlIgnore properties. Lookups go through the root's
 * collections (Sessions, DiagServices, Params), so those must be filled before buildRefs runs.
 * ExpandableObjectConverter lets the nested objects unfold in a property grid.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DataBlock : NamedDescId, ODXInterfaces.IODXRefBuilder
    {
        /// <summary>
        /// Raw TYPE attribute text; the typed Type property below reads and writes through this
        /// string, so it is the only value that gets serialized.
        /// </summary>
        [XmlAttribute("TYPE"), Browsable(false)]
        public string TYPE_;
        [XmlElement("FLASHDATA-REF"), Browsable(false)]
        public IdRef FLASHDATA_REF { get; set; }
        [XmlArrayItem("SEGMENT")]
        public Segment[] SEGMENTS { get; set; }
        [XmlArrayItem("OWN-IDENT"), XmlArray("OWN-IDENTS")]
        public Ident[] OWN_IDENTS { get; set; }
        [XmlArrayItem("SECURITY")]
        public Security[] SECURITYS { get; set; }
        [XmlArrayItem("FILTER")]
        public Filter[] FILTERS { get; set; }
        [XmlIgnore]
        public DataBlockType Type
        {
            // Parsing is by enum member name, so null or any text that names no DataBlockType
            // member yields UNKNOWN rather than throwing; the setter writes the member name back,
            // so a parsed value round-trips unchanged.
            get => Enum.TryParse(TYPE_, out DataBlockType r) ? r : DataBlockType.UNKNOWN;
            set => TYPE_ = value.ToString();
        }
        [XmlIgnore, TypeConverter(typeof(ExpandableObjectConverter))]
        public NamedId FlashDataRef { get; private set; }
        /// <summary>
        /// Only FLASHDATA_REF is resolved; the segment, ident, security and filter arrays are kept
        /// as deserialized.
        /// </summary>
        public void buildRefs(ODXRoot odx) => FlashDataRef = odx.resolveRef<NamedId>(FLASHDATA_REF);
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Mem
    {
        [XmlArrayItem("SESSION")]
        public Session[] SESSIONS { get; set; }
        [XmlArrayItem("DATABLOCK")]
        public DataBlock[] DATABLOCKS { get; set; }
        [XmlArrayItem("FLASHDATA")]
        public NamedId[] FLASHDATAS { get; set; }
    }

    /// <summary>
    /// Fill byte, block size and addresses stay as text; no numeric parsing or range checking
    /// happens in this model.
    /// </summary>
    public abstract class PhysSegmentBase : NamedId
    {
        public string FILLBYTE { get; set; }
        [XmlElement("BLOCK-SIZE")]
        public string BLOCK_SIZE { get; set; }
        [XmlElement("START-ADDRESS")]
        public string START_ADDRESS { get; set; }
    }

    /// <summary>
    /// Segment bounded by an explicit end address, as opposed to PhysSegmentSize, which gives a
    /// length from the start address.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("ADDRDEF-PHYS-SEGMENT")]
    public sealed class PhysSegmentAddr : PhysSegmentBase
    {
        [XmlElement("END-ADDRESS")]
        public string END_ADDRESS { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("SIZEDEF-PHYS-SEGMENT")]
    public sealed class PhysSegmentSize : PhysSegmentBase
    {
        public string SIZE { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class PhysMem : NamedId
    {
        [XmlArray("PHYS-SEGMENTS"), XmlArrayItem("PHYS-SEGMENT")]
        public PhysSegmentBase[] PHYS_SEGMENTS { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class EcuMem : NamedId
    {
        public Mem MEM { get; set; }
        [XmlElement("PHYS-MEM")]
        public PhysMem PHYS_MEM { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class SessionDesc : ODXInterfaces.IODXRefBuilder
    {
        [XmlAttribute]
        public string DIRECTION { get; set; }
        [XmlElement("SHORT-NAME")]
        public string SHORT_NAME { get; set; }
        [XmlElement("LONG-NAME")]
        public string LONG_NAME { get; set; }
        [XmlElement("SESSION-SNREF")]
        public SnRef SESSION_SNREF;
        [XmlElement("DIAG-COMM-SNREF")]
        public SnRef DIAG_COMM_SNREF;
        [XmlArray("FLASH-CLASS-REFS"), XmlArrayItem("FLASH-CLASS-REF")]
        public IdRef[] FLASH_CLASS_REFS;
        public string PARTNUMBER { get; set; }
        /// <summary>
        /// Stays 0 when the element is absent from the XML.
        /// </summary>
        public int PRIORITY { get; set; }

        [XmlIgnore]
        public Session SessionRef { get; private set; }
        [XmlIgnore]
        public DiagService DiagServiceRef { get; private set; }
        [XmlIgnore]
        public List<NamedDescId> FlashClassRefs { get; private set; }
        /// <summary>
        /// Created up front so buildRefs can append without a null check, and readers see an empty
        /// list when no references resolve.
        /// </summary>
        public SessionDesc() => FlashClassRefs = new List<NamedDescId>();

        public void buildRefs(ODXRoot odx)
        {
            // Session and diagnostic service are looked up by short name in the root's
            // collections.
            SessionRef = odx.resolveSnRef<Session>(odx.Sessions, SESSION_SNREF, true);
            DiagServiceRef = odx.resolveSnRef<DiagService>(odx.DiagServices, DIAG_COMM_SNREF, true);
            // With a null array, ?.Length gives null and the comparison is false, so missing
            // FLASH-CLASS-REFS is skipped like an empty one.
            if (FLASH_CLASS_REFS?.Length > 0)
            {
                foreach (var item in FLASH_CLASS_REFS)
                {
                    // References that do not resolve are dropped, so FlashClassRefs can be shorter
                    // than FLASH_CLASS_REFS; the list is never cleared, so each further call
                    // appends the resolved items again.
                    var r = odx.resolveRef<NamedDescId>(item);
                    if (r != null)
                        FlashClassRefs.Add(r);
                }
            }
        }

        public override string ToString()
        {
            // Display text prefers LONG_NAME and falls back to SHORT_NAME when it is null or
            // empty.
            if (!string.IsNullOrEmpty(LONG_NAME))
                return LONG_NAME;
            else
                return SHORT_NAME;
        }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class IdentDesc : ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("DIAG-COMM-SNREF")]
        public SnRef DIAG_COMM_SNREF;
        [XmlElement("IDENT-IF-SNREF")]
        public SnRef IDENT_IF_SNREF { get; set; }
        [XmlElement("OUT-PARAM-IF-SNREF")]
        public SnRef OUT_PARAM_IF_SNREF;

        [XmlIgnore]
        public DiagService DiagCommRef { get; private set; }
        [XmlIgnore]
        public ParBase OutParamIfRef { get; private set; }

        public void buildRefs(ODXRoot odx)
        {
            DiagCommRef = odx.resolveSnRef<DiagService>(odx.DiagServices, DIAG_COMM_SNREF, true);
            // Only the diagnostic service and the output parameter are resolved; IDENT_IF_SNREF
            // keeps just its raw reference.
            OutParamIfRef = odx.resolveSnRef<ParBase>(odx.Params, OUT_PARAM_IF_SNREF, true);
        }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class EcuMemConnector : NamedId, ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("ECU-MEM-REF")]
        public IdRef ECU_MEM_REF;
        [XmlArrayItem("LAYER-REF"), XmlArray("LAYER-REFS")]
        public IdRef[] LAYER_REFS;
        [XmlArrayItem("FLASH-CLASS"), XmlArray("FLASH-CLASSS")]
        public NamedDescId[] FLASH_CLASSS { get; set; }
        [XmlArray("SESSION-DESCS"), XmlArrayItem("SESSION-DESC")]
        public SessionDesc[] SESSION_DESCS { get; set; }
        [XmlArrayItem("IDENT-DESC"), XmlArray("IDENT-DESCS")]
        public IdentDesc[] IDENT_DESCS { get; set; }

        [XmlIgnore]
        public EcuMem EcuMemRef { get; private set; }
        [XmlIgnore]
        public List<IId> LayerRefs { get; private set; }

        /// <summary>
        /// Initialized here for the same reason as FlashClassRefs: buildRefs only appends to it.
        /// </summary>
        public EcuMemConnector() => LayerRefs = new List<IId>();

        public void buildRefs(ODXRoot odx)
        {
            // Links the connector to one EcuMem defined elsewhere in the document by its id
            // reference.
            EcuMemRef = odx.resolveRef<EcuMem>(ECU_MEM_REF);
            if (LAYER_REFS?.Length > 0)
            {
                foreach (var item in LAYER_REFS)
                {
                    // Layers resolve as the generic IId, so any referenced layer type is accepted;
                    // unresolved entries are skipped.
                    var r = odx.resolveRef<IId>(item);
                    if (r != null)
                        LayerRefs.Add(r);
                }
            }
        }
    }

    /// <summary>
    /// Root of the flash section, holding the memory descriptions and the connectors that reference
    /// them.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Flash : BaseDocInfoContainer
    {
        [XmlArrayItem("ECU-MEM"), XmlArray("ECU-MEMS")]
        public EcuMem[] ECU_MEMS { get; set; }
        [XmlArray("ECU-MEM-CONNECTORS"), XmlArrayItem("ECU-MEM-CONNECTOR")]
        public EcuMemConnector[] ECU_MEM_CONNECTORS { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class VehicleConnectorPin : NamedId
    {
        /// <summary>
        /// The serializer maps the attribute text onto PinType by member name; text that matches no
        /// member makes deserialization fail.
        /// </summary>
        [XmlAttribute]
        public PinType TYPE { get; set; }
        public int PIN_NUMBER { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class VehicleConnector
    {
        [XmlElement("SHORT-NAME")]
        public string SHORT_NAME { get; set; }
        [XmlElement("LONG-NAME")]
        public string LONG_NAME { get; set; }
        [XmlArray("VEHICLE-CONNECTOR-PINS"), XmlArrayItem("VEHICLE-CONNECTOR-PIN")]
        public VehicleConnectorPin[] VEHICLE_CONNECTOR_PINS { get; set; }

        public override string ToString()
        {
            if (!string.IsNullOrEmpty(LONG_NAME))
                return LONG_NAME;
            else
                return SHORT_NAME;
        }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("GATEWAY-LOGICAL-LINK")]
    public sealed class GatewayLogicalLink : LogicalLink
    {
        [XmlAttribute]
        public string SEMANTIC { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("MEMBER-LOGICAL-LINK")]
    public sealed class MemberLogicalLink : LogicalLink, ODXInterfaces.IODXRefBuilder { }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class PkysicalVehicleLink : NamedId, ODXInterfaces.IODXRefBuilder
    {
        [XmlAttribute]
        public string TYPE { get; set; }
        [XmlArray("VEHICLE-CONNECTOR-PIN-REFS"), XmlArrayItem("VEHICLE-CONNECTOR-PIN-REF")]
        public IdRef[] VEHICLE_CONNECTOR_PIN_REFS;
        /// <summary>
        /// Readonly, but only the reference is fixed; buildRefs still fills the list created in the
        /// constructor.
        /// </summary>
        [XmlIgnore]
        public readonly List<VehicleConnectorPin> VehicleConnectorPinRefs;

        public PkysicalVehicleLink() => VehicleConnectorPinRefs = new List<VehicleConnectorPin>();

        public void buildRefs(ODXRoot odx)
        {
            if (VEHICLE_CONNECTOR_PIN_REFS?.Length > 0)
            {
                foreach (var item in VEHICLE_CONNECTOR_PIN_REFS)
                {
                    // Pins are found by id reference among the VehicleConnectorPin objects known
                    // to the root; unmatched references are left out.
                    var r = odx.resolveRef<VehicleConnectorPin>(item);
                    if (r != null)
                        VehicleConnectorPinRefs.Add(r);
                }
            }
        }
    }
}
