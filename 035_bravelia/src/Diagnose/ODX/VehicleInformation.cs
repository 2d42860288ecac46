/*
 * One vehicle information entry from ODX XML. The serializer fills its names, connectors, physical
 * and logical links and raw component references, and buildRefs later resolves those references
 * against the loaded ODXRoot.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class VehicleInformation
    {
        [XmlElement("SHORT-NAME")]
        public string SHORT_NAME { get; set; }

        [XmlElement("LONG-NAME")]
        public string LONG_NAME { get; set; }

        [XmlArray("INFO-COMPONENT-REFS")]
        [XmlArrayItem("INFO-COMPONENT-REF")]
        public IdRef[] INFO_COMPONENT_REFS;

        /// <summary>
        /// Filled only by buildRefs; unresolved references are skipped, and a second call appends
        /// duplicates.
        /// </summary>
        [XmlIgnore]
        public List<NamedId> InfoComponentRefs { get; private set; } = new();

        [XmlArray("VEHICLE-CONNECTORS"), XmlArrayItem("VEHICLE-CONNECTOR")]
        public VehicleConnector[] VEHICLE_CONNECTORS { get; set; }

        [XmlArray("PHYSICAL-VEHICLE-LINKS"), XmlArrayItem("PHYSICAL-VEHICLE-LINK")]
        public PkysicalVehicleLink[] PHYSICAL_VEHICLE_LINKS { get; set; }

        [XmlArray("LOGICAL-LINKS"), XmlArrayItem("LOGICAL-LINK")]
        public LogicalLink[] LOGICAL_LINKS { get; set; }

        /// <summary>
        /// Resolves only the info component references; the logical links held here are not
        /// resolved by this method.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            if (INFO_COMPONENT_REFS?.Length > 0)
                foreach (IdRef r in INFO_COMPONENT_REFS)
                {
                    NamedId n = odx.LOOKUP<NamedId>(r);
                    if (n != null)
                        InfoComponentRefs.Add(n);
                }
        }


        /// <summary>
        /// Display name: LONG_NAME unless it is null or empty, otherwise SHORT_NAME, which may
        /// itself be null.
        /// </summary>
        public override string ToString()
        {
            return !string.IsNullOrEmpty(LONG_NAME) ? LONG_NAME : SHORT_NAME;
        }
    }
}
