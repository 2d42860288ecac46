/*
 * Holds the byte position and raw data-object-prop reference read from XML. buildRefs resolves the
 * reference into DataObjectPropRef once the whole document has been loaded.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DetermineNumberOfItems : ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("BYTE-POSITION")]
        public byte BYTE_POSITION
        { get; set; }

        [XmlElement("DATA-OBJECT-PROP-REF")]
        public IdRef DATA_OBJECT_PROP_REF;

        [XmlIgnore]
        public Id DataObjectPropRef { get; set; }

        /// <summary>
        /// Until this runs, DataObjectPropRef stays null even though DATA_OBJECT_PROP_REF is
        /// filled.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            this.DataObjectPropRef = odx.GetRef<Id>(this.DATA_OBJECT_PROP_REF);
        }
    }
}
