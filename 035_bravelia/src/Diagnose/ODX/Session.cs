/*
 * Maps a session from ODX XML and links it into the shared ODXRoot. initialize registers the
 * session under its short name. buildRefs later resolves its DATABLOCK-REF entries into DataBlock
 * objects through the root's search, so the referenced blocks must already be findable when it
 * runs.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class Session : NamedDescId
    {
        #region XML Serialized Properties

        [XmlArray("DATABLOCK-REFS")]
        [XmlArrayItem("DATABLOCK-REF")]
        public IdRef[] DATABLOCK_REFS;

        [XmlArray("EXPECTED-IDENTS")]
        [XmlArrayItem("EXPECTED-IDENT")]
        public Ident[] EXPECTED_IDENTS { get; set; }

        [XmlArrayItem("SECURITY")]
        public Security[] SECURITYS { get; set; }

        #endregion XML Serialized Properties

        /// <summary>
        /// Starts empty and is filled only by buildRefs; it stays empty if buildRefs is never
        /// called.
        /// </summary>
        [XmlIgnore]
        public List<DataBlock> DataBlockRefs { get; private set; } = new List<DataBlock>();

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            odx.Sessions[this.SHORT_NAME] = this;
        }

        public void buildRefs(ODXRoot odx)
        {
            // The null-conditional check covers both a missing DATABLOCK-REFS element, which
            // leaves the array null, and an empty one.
            if (DATABLOCK_REFS?.Length > 0)
            {
                foreach (var r in DATABLOCK_REFS)
                {
                    // References that resolve to null are skipped without error, so DataBlockRefs
                    // can hold fewer items than DATABLOCK_REFS.
                    var item = odx.searchEx<DataBlock>(r);
                    if (item != null)
                        DataBlockRefs.Add(item);
                }
            }
        }
    }
}
