/*
 * Maps a named segment whose source start and end addresses stay unparsed strings, while the
 * uncompressed size is parsed as an unsigned 32-bit integer, so a negative or non-numeric size
 * makes deserialization fail.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Segment : NamedId
    {
        #region XML Serialized Properties

        [XmlElement("SOURCE-START-ADDRESS")]
        public string SOURCE_START_ADDRESS { get; set; }

        [XmlElement("SOURCE-END-ADDRESS")]
        public string SOURCE_END_ADDRESS { get; set; }

        [XmlElement("UNCOMPRESSED-SIZE")]
        public uint UNCOMPRESSED_SIZE { get; set; }

        #endregion XML Serialized Properties
    }
}
