/*
 * Maps a chart with named states and the transitions between them from XML. STATES has no XmlArray
 * name, so XmlSerializer takes its wrapper element name from the property.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ChartContainer : NamedDescId
    {
        [XmlArrayItem("STATE-TRANSITION")]
        [XmlArray("STATE-TRANSITIONS")]
        public List<StateTransitionContainer> STATE_TRANSITIONS { get; set; }

        [XmlArrayItem("STATE", typeof(NamedDescId))]
        public List<NamedDescId> STATES { get; set; }
    }
}
