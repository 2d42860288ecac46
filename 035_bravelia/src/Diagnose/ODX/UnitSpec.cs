/*
 * Maps the unit and physical-dimension arrays from XML. UNITS has no XmlArray name, so its wrapper
 * element is UNITS.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class UnitSpec
    {
        [XmlArrayItem("UNIT")]
        public Unit[] UNITS { get; set; }

        [XmlArray("PHYSICAL-DIMENSIONS")]
        [XmlArrayItem("PHYSICAL-DIMENSION")]
        public PhysicalDimension[] PHYSICAL_DIMENSIONS { get; set; }
    }
}
