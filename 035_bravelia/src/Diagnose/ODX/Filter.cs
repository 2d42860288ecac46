/*
 * Maps an ADDRDEF-FILTER element to its FILTER-START and FILTER-END children, keeping both as raw
 * strings without numeric parsing, and shows them as an expandable property.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("ADDRDEF-FILTER")]
    public struct Filter
    {
        #region XML Serialized Properties

        [XmlElement("FILTER-START")]
        public string FILTER_START { get; set; }

        [XmlElement("FILTER-END")]
        public string FILTER_END { get; set; }

        #endregion XML Serialized Properties
    }
}
