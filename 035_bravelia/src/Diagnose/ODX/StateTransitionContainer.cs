/*
 * Maps a named transition that links a source state to a target state by short-name reference.
 * Both references are hidden from the property grid.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class StateTransitionContainer : NamedId
    {
        [Browsable(false)]
        [XmlElement("SOURCE-SNREF")]
        public SnRef SOURCE_SNREF { get; set; }

        [Browsable(false)]
        [XmlElement("TARGET-SNREF")]
        public SnRef TARGET_SNREF { get; set; }
    }
}
