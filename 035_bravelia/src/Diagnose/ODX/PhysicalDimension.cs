/*
 * Maps a physical dimension as integer exponents of the base quantities. Velocity, for example,
 * has LENGTH_EXP 1 and TIME_EXP -1, with every other exponent 0. Each exponent defaults to 0.
 * Because of DefaultValue(0), XmlSerializer omits an exponent equal to zero when it writes the
 * dimension.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class PhysicalDimension : NamedDescId
    {
        [DefaultValue(0)]
        [XmlElement("TIME-EXP")]
        public int TIME_EXP { get; set; }

        [DefaultValue(0)]
        [XmlElement("LENGTH-EXP")]
        public int LENGTH_EXP { get; set; }

        [DefaultValue(0)]
        [XmlElement("MOLAR-AMOUNT-EXP")]
        public int MOLAR_AMOUNT_EXP { get; set; }

        [DefaultValue(0)]
        [XmlElement("MASS-EXP")]
        public int MASS_EXP { get; set; }

        [DefaultValue(0)]
        [XmlElement("CURRENT-EXP")]
        public int CURRENT_EXP { get; set; }

        [DefaultValue(0)]
        [XmlElement("LUMINOUS-INTENSITY-EXP")]
        public int LUMINOUS_INTENSITY_EXP { get; set; }

        [DefaultValue(0)]
        [XmlElement("TEMPERATURE-EXP")]
        public int TEMPERATURE_EXP { get; set; }
    }
}
