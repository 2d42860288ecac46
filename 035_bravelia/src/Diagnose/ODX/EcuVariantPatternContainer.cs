/*
 * Maps an ECU variant pattern from XML as a list of matching parameters. The MATCHING-PARAMETERS
 * element wraps the list.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class EcuVariantPatternContainer
    {
        [XmlArrayItem("MATCHING-PARAMETER")]
        [XmlArray("MATCHING-PARAMETERS")]
        public List<MatchingParameterContainer> MATCHING_PARAMETERS { get; set; }
    }
}
