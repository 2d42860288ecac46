/*
 * Maps a matching parameter: an expected value plus short-name references to a diagnostic service
 * and an output parameter. buildRefs resolves both references through odx's dictionaries.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class MatchingParameterContainer : ODXInterfaces.IODXRefBuilder
    {
        [XmlElement("EXPECTED-VALUE")]
        public string EXPECTED_VALUE { get; set; }

        [XmlElement("DIAG-COMM-SNREF")]
        public SnRef DIAG_COMM_SNREF;

        [XmlElement("OUT-PARAM-IF-SNREF")]
        public SnRef OUT_PARAM_IF_SNREF;

        [XmlIgnore]
        public DiagService DiagCommRef { get; private set; }

        [XmlIgnore]
        public ParBase ParBaseRef { get; private set; }

        /// <summary>
        /// dictParams is filled by ParamContainer.initialize, so every container's initialize must
        /// run before this lookup. Both lookups pass throwError: true.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            this.DiagCommRef = odx.GetRef<DiagService>(odx.dictDiagServices, this.DIAG_COMM_SNREF, throwError: true);
            this.ParBaseRef = odx.GetRef<ParBase>(odx.dictParams, this.OUT_PARAM_IF_SNREF, throwError: true);
        }
    }
}
