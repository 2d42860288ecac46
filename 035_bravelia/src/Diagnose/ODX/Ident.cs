/*
 * Maps an identification entry with a name and id, plus an IDENT-VALUE element whose TYPE
 * attribute and text are kept in a TypeValueElement.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Ident : NamedId
    {
        #region XML Serialized Properties

        [XmlElement("IDENT-VALUE")]
        public TypeValueElement IDENT_VALUE { get; set; }

        #endregion XML Serialized Properties
    }
}
