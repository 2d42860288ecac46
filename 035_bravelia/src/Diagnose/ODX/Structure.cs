/*
 * Adds a visibility flag and a byte size to a parameter container. initialize registers the
 * parameters first through the base call and then the structure itself by short name.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Structure : ParamContainer
    {
        [XmlAttribute("IS-VISIBLE")]
        public bool IS_VISIBLE { get; set; }

        [DefaultValue(typeof(long), "0")]
        [XmlElement("BYTE-SIZE")]
        public long BYTE_SIZE { get; set; }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            // A later structure with the same SHORT_NAME replaces this one in dictStructures.
            odx.dictStructures[SHORT_NAME] = this;
        }
    }
}
