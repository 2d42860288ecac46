/*
 * Holds an XML element's text content together with its LATEBOUND-DATAFILE attribute, read as a
 * bool, and shows both as an expandable property.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public struct DataFile
    {
        #region XML Serialized Properties

        [XmlAttribute("LATEBOUND-DATAFILE")]
        public bool LATEBOUND_DATAFILE { get; set; }

        [XmlText]
        public string TEXT { get; set; }

        #endregion XML Serialized Properties
    }
}
