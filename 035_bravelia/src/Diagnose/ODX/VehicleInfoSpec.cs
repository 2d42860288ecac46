/*
 * XML types for the vehicle information part of an ODX document. Five empty NamedId subclasses
 * each carry their own XML type name, and VehicleInfoSpec holds the info components and vehicle
 * informations.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [XmlType("MODEL-YEAR")]
    public sealed class IcModelYear : NamedId { }

    [XmlType("VEHICLE-MODEL")]
    public sealed class IcVehicleModel : NamedId { }

    [XmlType("VEHICLE-TYPE")]
    public sealed class IcVehicleType : NamedId { }

    [XmlType("OEM")]
    public sealed class IcOEM : NamedId { }

    [XmlType("ECU-PROXY")]
    public sealed class IcEcuProxy : NamedId { }

    /// <summary>
    /// ExpandableObjectConverter lets a property grid open this spec's nested values.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class VehicleInfoSpec : BaseDocInfoContainer
    {
        [XmlArray("INFO-COMPONENTS"), XmlArrayItem("INFO-COMPONENT")]
        public NamedId[] INFO_COMPONENTS { get; set; }

        [XmlArray("VEHICLE-INFORMATIONS"), XmlArrayItem("VEHICLE-INFORMATION")]
        public VehicleInformation[] VEHICLE_INFORMATIONS { get; set; }
    }
}
