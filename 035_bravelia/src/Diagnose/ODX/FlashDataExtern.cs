/*
 * Maps an EXTERN-FLASHDATA element: a named entry with an id whose data format and DATAFILE
 * element are read as structs, with element names taken from the property names.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("EXTERN-FLASHDATA")]
    public sealed class FlashDataExtern : NamedId
    {
        #region XML Serialized Properties

        public DataFormat DATAFORMAT { get; set; }

        public DataFile DATAFILE { get; set; }

        #endregion XML Serialized Properties
    }
}
