/*
 * Abstract ODX logical link read by XmlSerializer. The upper-case fields hold raw ID references
 * from the XML, and buildRefs, called with the loaded ODXRoot, resolves them through LOOKUP into
 * the XmlIgnore'd typed properties a property grid can expand.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    public abstract class LogicalLink : NamedId
    {
        [XmlArray("GATEWAY-LOGICAL-LINK-REFS")]
        [XmlArrayItem("GATEWAY-LOGICAL-LINK-REF")]
        public List<IdRef> GATEWAY_LOGICAL_LINK_REFS;

        /// <summary>
        /// Filled only by buildRefs; a second call appends the same links again.
        /// </summary>
        [XmlIgnore]
        public List<GatewayLogicalLink> GatewayLogicalLinkRefs { get; private set; } = new();

        [XmlElement("PHYSICAL-VEHICLE-LINK-REF")]
        public IdRef PHYSICAL_VEHICLE_LINK_REF;

        [XmlIgnore]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public PkysicalVehicleLink PkysicalVehicleLinkRef { get; private set; }

        [XmlElement("PROTOCOL-REF")]
        public ProtocolRef PROTOCOL_REF;

        [XmlIgnore]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public Protocol ProtocolRef { get; private set; }

        [XmlElement("BASE-VARIANT-REF")]
        public ProtocolRef BASE_VARIANT_REF;

        [XmlIgnore]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public BaseVariant BaseVariantRef { get; private set; }

        public void buildRefs(ODXRoot odx)
        {
            // References that LOOKUP cannot resolve are skipped, so this list can be shorter than
            // the XML list.
            if ((GATEWAY_LOGICAL_LINK_REFS?.Count ?? 0) > 0)
                foreach (IdRef r in GATEWAY_LOGICAL_LINK_REFS)
                {
                    var g = odx.LOOKUP<GatewayLogicalLink>(r);
                    if (g != null)
                        GatewayLogicalLinkRefs.Add(g);
                }

            // Single references take whatever LOOKUP returns, so they can be null when nothing
            // matches.
            PkysicalVehicleLinkRef = odx.LOOKUP<PkysicalVehicleLink>(PHYSICAL_VEHICLE_LINK_REF);
            ProtocolRef = odx.LOOKUP<Protocol>(PROTOCOL_REF);
            BaseVariantRef = odx.LOOKUP<BaseVariant>(BASE_VARIANT_REF);
        }
    }
}
