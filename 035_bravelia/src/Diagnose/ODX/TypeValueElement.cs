/*
 * Pairs an XML element's text with its TYPE attribute, read as a BaseDataType enum, giving typed
 * values such as identifiers and security fields one shared shape.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public struct TypeValueElement
    {
        #region XML Serialized Properties

        [XmlAttribute]
        public BaseDataType TYPE { get; set; }

        [XmlText]
        public string VALUE { get; set; }

        #endregion XML Serialized Properties
    }
}
