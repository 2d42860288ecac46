/*
 * Maps shared ECU data from ODX XML and then copies it into separate runtime lists that can grow
 * later. The serializer fills the XML-bound properties, and initialize must run afterwards. It
 * copies each non-null list into the matching XmlIgnore list and builds DiagDataDictionarySpec
 * from the raw dictionary element. merge then appends another instance's runtime lists onto this
 * one. As a result, the runtime lists can hold content from several sources, while the raw XML
 * properties keep only what this element itself contained.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    /// <summary>
    /// Named, described and identified through NamedDescId; every raw list except
    /// GLOBAL_NEG_RESPONSES is hidden from property grids.
    /// </summary>
    public class EcuSharedData : NamedDescId
    {
        #region XML Serialized Properties

        [XmlArray("FUNCT-CLASSS")]
        [XmlArrayItem("FUNCT-CLASS")]
        [Browsable(false)]
        public List<FunctClass> FUNCT_CLASSS { get; set; }

        [XmlElement("DIAG-DATA-DICTIONARY-SPEC")]
        [Browsable(false)]
        public DiagDataDictionarySpec DIAG_DATA_DICTIONARY_SPEC { get; set; }

        [XmlArray("DIAG-COMMS")]
        [XmlArrayItem("DIAG-SERVICE")]
        [Browsable(false)]
        public List<DiagService> DIAG_COMMS { get; set; }

        [XmlArray("REQUESTS")]
        [XmlArrayItem("REQUEST")]
        [Browsable(false)]
        public List<ParamContainer> REQUESTS_ { get; set; }

        [XmlArray("POS-RESPONSES")]
        [XmlArrayItem("POS-RESPONSE")]
        [Browsable(false)]
        public List<ParamContainer> POS_RESPONSES { get; set; }

        [XmlArray("NEG-RESPONSES")]
        [XmlArrayItem("NEG-RESPONSE")]
        [Browsable(false)]
        public List<ParamContainer> NEG_RESPONSES { get; set; }

        /// <summary>
        /// Unlike the lists around it, this one stays browsable, and neither initialize nor merge
        /// copies it, so it is only available through the raw property.
        /// </summary>
        [XmlArray("GLOBAL-NEG-RESPONSES")]
        [XmlArrayItem("GLOBAL-NEG-RESPONSE")]
        public List<ParamContainer> GLOBAL_NEG_RESPONSES { get; set; }

        /// <summary>
        /// Import references are kept only in raw form; no runtime list or merge step here uses
        /// them.
        /// </summary>
        [XmlArray("IMPORT-REFS")]
        [XmlArrayItem("IMPORT-REF")]
        [Browsable(false)]
        public List<IdRef> IMPORT_REFS { get; set; }

        [XmlArray("STATE-CHARTS")]
        [XmlArrayItem("STATE-CHART")]
        [Browsable(false)]
        public List<ChartContainer> STATE_CHARTS { get; set; }

        [XmlArray("COMPARAM-REFS")]
        [XmlArrayItem("COMPARAM-REF")]
        [Browsable(false)]
        public List<COMParamRef> COMPARAM_REFS { get; set; }

        #endregion XML Serialized Properties

        /// <summary>
        /// Created at construction, so the DiagDataDictionarySpec getter never returns null, even
        /// before initialize.
        /// </summary>
        DiagDataDictSpec _DiagDataDictionarySpec = new DiagDataDictSpec();

        [XmlIgnore]
        public DiagDataDictSpec DiagDataDictionarySpec => _DiagDataDictionarySpec;

        /// <summary>
        /// Each runtime list is created empty up front, so initialize and merge can append without
        /// null checks and callers never see null when the XML lacked an element.
        /// </summary>
        List<FunctClass> _FunctClasses = new List<FunctClass>();

        [XmlIgnore]
        public List<FunctClass> FunctClasses => _FunctClasses;

        List<COMParamRef> _ComparamRefs = new List<COMParamRef>();

        [XmlIgnore]
        public List<COMParamRef> ComparamRefs => _ComparamRefs;

        List<DiagService> _DiagServices = new List<DiagService>();

        [XmlIgnore]
        public List<DiagService> DiagServices => _DiagServices;

        List<ParamContainer> _Requests = new List<ParamContainer>();

        [XmlIgnore]
        public List<ParamContainer> Requests => _Requests;

        List<ParamContainer> _PosResponses = new List<ParamContainer>();

        [XmlIgnore]
        public List<ParamContainer> PosResponses => _PosResponses;

        List<ParamContainer> _NegResponses = new List<ParamContainer>();

        [XmlIgnore]
        public List<ParamContainer> NegResponses => _NegResponses;

        List<ChartContainer> _StateCharts = new List<ChartContainer>();

        [XmlIgnore]
        public List<ChartContainer> StateCharts => _StateCharts;

        /// <summary>
        /// AddRange does no duplicate check, so calling this twice on one instance appends every
        /// deserialized item a second time.
        /// </summary>
        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            // The serializer leaves a list property null when its wrapper element is absent, hence
            // each check; for example, a file with no STATE-CHARTS element leaves StateCharts
            // empty.
            if (FUNCT_CLASSS != null)
                FunctClasses.AddRange(this.FUNCT_CLASSS);
            if (COMPARAM_REFS != null)
                ComparamRefs.AddRange(this.COMPARAM_REFS);
            if (REQUESTS_ != null)
                Requests.AddRange(this.REQUESTS_);
            if (POS_RESPONSES != null)
                PosResponses.AddRange(this.POS_RESPONSES);
            if (NEG_RESPONSES != null)
                NegResponses.AddRange(this.NEG_RESPONSES);
            if (DIAG_COMMS != null)
                DiagServices.AddRange(this.DIAG_COMMS);
            if (STATE_CHARTS != null)
                StateCharts.AddRange(this.STATE_CHARTS);
            // The dictionary is not copied like the lists but built by the spec object from the
            // raw element.
            DiagDataDictionarySpec.initialize(this.DIAG_DATA_DICTIONARY_SPEC);
        }

        /// <summary>
        /// Appends every runtime list of e to this instance; merging the same source twice doubles
        /// its entries, since nothing is deduplicated.
        /// </summary>
        internal void merge(EcuSharedData e)
        {
            FunctClasses.AddRange(e.FunctClasses);
            ComparamRefs.AddRange(e.ComparamRefs);
            Requests.AddRange(e.Requests);
            PosResponses.AddRange(e.PosResponses);
            NegResponses.AddRange(e.NegResponses);
            DiagServices.AddRange(e.DiagServices);
            // StateCharts is not merged, so it keeps only the charts this instance read itself;
            // the dictionary spec merges through its own merge.
            DiagDataDictionarySpec.merge(e.DiagDataDictionarySpec);
        }
    }
}
