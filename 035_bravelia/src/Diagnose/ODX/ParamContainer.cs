/*
 * Maps a named list of PARAM elements. initialize registers each parameter by short name in
 * odx.dictParams and then sorts the list with ParBase.Compare.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ParamContainer : NamedDescId
    {
        [XmlArrayItem("PARAM", typeof(ParBase))]
        public List<ParBase> PARAMS { get; set; }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            // A null or empty PARAMS skips both steps.
            if (PARAMS?.Count > 0)
            {
                foreach (ParBase pb in this.PARAMS)
                {
                    // Runs in document order before the sort, so a later parameter with the same
                    // short name replaces an earlier one.
                    odx.dictParams[pb.SHORT_NAME] = pb;
                }

                this.PARAMS.Sort(ParBase.Compare);
            }
        }
    }
}
