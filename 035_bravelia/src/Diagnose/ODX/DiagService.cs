using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class DiagService : NamedId, ODXInterfaces.IODXRefBuilder, Internal.IOdxResolvable
    {
        #region Instance Properties

        /// <summary>
        /// e.g. SESSION 
        /// </summary> 
        [XmlAttribute]public string SEMANTIC { get; set; }

        /// <summary>
        /// PHYSICAL, FUNCTIONAL or FUNCTIONAL_OR_PHYSICAL  
        /// </summary>
        [Browsable(false)]
        [XmlAttribute("ADDRESSING")][DefaultValue("PHYSICAL")]
        public string ADDRESSING_ 
        { 
            // The enum name is written with hyphens, so FUNCTIONAL_OR_PHYSICAL serializes as
            // "FUNCTIONAL-OR-PHYSICAL", the same form the setter accepts.
            get => Addressing.ToString().Replace('_', '-');
            set
            {
                // Any other text, including the underscore form, leaves Addressing unchanged
                // rather than resetting it to PHYSICAL.
                switch (value) 
                {
                    case "FUNCTIONAL": Addressing = AddressingType.FUNCTIONAL; break;
                    case "PHYSICAL": Addressing = AddressingType.PHYSICAL; break;
                    case "FUNCTIONAL-OR-PHYSICAL": Addressing = AddressingType.FUNCTIONAL_OR_PHYSICAL; break;
                }
            } 
        }

        public Audience AUDIENCE { get; set; }

        /// <summary>
        /// PHYSICAL, FUNCTIONAL or FUNCTIONAL_OR_PHYSICAL 
        /// Default is PHYSICAL.  
        /// </summary>
        [XmlIgnore][DefaultValue(AddressingType.PHYSICAL)]
        public AddressingType Addressing { get; set; }

        /// <summary>
        /// Parsed from REQUEST-REF (Optional)
        /// </summary>
        [XmlIgnore] public ParamContainer RequestRef { get; private set; }

        /// <summary>
        /// Parsed from FUNCT-CLASS-REFS.FUNCT-CLASS-REF (PARENT-REF)
        /// </summary>
        [XmlIgnore] public List<FunctClass> FunctClassRefs { get; private set; } = new List<FunctClass>();

        /// <summary>
        /// Parsed from POS-RESPONSE-REFS.POS-RESPONSE-REF (If the response service is missing, this service does not respond to a request)  
        /// </summary>
        [XmlIgnore] public List<ParamContainer> PosResponseRefs { get; private set; } = new List<ParamContainer>();

        /// <summary>
        /// Parsed from NEG-RESPONSE-REFS.NEG-RESPONSE-REF (If the response service is missing, this service does not respond to a request)   
        /// </summary>
        [XmlIgnore] public List<ParamContainer> NegResponseRefs { get; private set; } = new List<ParamContainer>();

        /// <summary>
        /// Parsed from PRE-CONDITION-STATE-REFS.PRE-CONDITION-STATE-REF
        /// </summary>
        [XmlIgnore] public List<NamedDescId> PreConditionStatesRefs { get; private set; } = new List<NamedDescId>();

        /// <summary>
        /// Parsed from STATE-TRANSITION-REFS.STATE-TRANSITION-REF
        /// </summary>
        [XmlIgnore] public List<StateTransitionContainer> StateTransitionRefs { get; private set; } = new List<StateTransitionContainer>();

        [XmlArray("FUNCT-CLASS-REFS"), XmlArrayItem("FUNCT-CLASS-REF")]
        public List<IdRef> FUNCT_CLASS_REFS;

        [XmlElement("REQUEST-REF")]
        public IdRef REQUEST_REF;

        [XmlArray("POS-RESPONSE-REFS"), XmlArrayItem("POS-RESPONSE-REF")]
        public List<IdRef> POS_RESPONSE_REFS;

        [XmlArray("NEG-RESPONSE-REFS"), XmlArrayItem("NEG-RESPONSE-REF")]
        public List<IdRef> NEG_RESPONSE_REFS;

        [XmlArray("PRE-CONDITION-STATE-REFS"), XmlArrayItem("PRE-CONDITION-STATE-REF")]
        public List<IdRef> PRE_CONDITION_STATE_REFS;

        [XmlArray("STATE-TRANSITION-REFS"), XmlArrayItem("STATE-TRANSITION-REF")]
        public List<IdRef> STATE_TRANSITION_REFS;

        /// <summary>
        /// Service Id (First item in REQUEST PARAMS if TID or Identifier is present).
        /// </summary>
        [XmlIgnore][TypeConverter(typeof(Helpers.TCHexType))]
        public byte SID { get; private set; }

        /// <summary>
        /// Subfunction value (Can be followed by Identifier parameter of the request service).  
        /// </summary>
        [XmlIgnore][TypeConverter(typeof(Helpers.TCHexType))]
        public byte Subfunction { get; private set; }

        /// <summary>
        /// List of Identifiers (SID > TID or Subfunction + Identifier Parameter)
        /// </summary>
        [XmlIgnore]
        public List<IdentifierRecord> Identifiers { get; private set; }

        /// <summary>
        /// Response (PosResponses[0]) parameters with parsed BYTE_POSITION
        /// </summary>
        [XmlIgnore]
        public List<ParamDataInfo> ResponseParamInfo { get; } = new List<ParamDataInfo>();

        /// <summary>
        /// Request (RequestRef) parameters with parsed BYTE_POSITION
        /// </summary>
        [XmlIgnore]
        public List<ParamDataInfo> RequestParamInfo { get; } = new List<ParamDataInfo>();
        #endregion


        public DiagService()
        {
            Helpers.Extensions.CheckLicense();
        }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            // Keyed by SHORT_NAME, so a later service with the same short name replaces the
            // earlier entry.
            odx.DiagServices[SHORT_NAME] = this;
        }

        /// <summary>
        /// Unresolved references are skipped without notice, so each list can hold fewer entries
        /// than the XML references.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            if (FUNCT_CLASS_REFS?.Count > 0)
            {
                foreach (IdRef r in FUNCT_CLASS_REFS)
                {
                    FunctClass fr = odx.GetRef<FunctClass>(r);
                    if (fr != null) FunctClassRefs.Add(fr);
                }
            }

            if (POS_RESPONSE_REFS?.Count > 0)
            {
                foreach (IdRef r in POS_RESPONSE_REFS)
                {
                    ParamContainer pr = odx.GetRef<ParamContainer>(r);
                    if (pr != null) PosResponseRefs.Add(pr);
                }
            }

            if (NEG_RESPONSE_REFS?.Count > 0)
            {
                foreach (IdRef r in NEG_RESPONSE_REFS)
                {
                    ParamContainer pr = odx.GetRef<ParamContainer>(r);
                    if (pr != null) NegResponseRefs.Add(pr);
                }
            }

            if (PRE_CONDITION_STATE_REFS?.Count > 0)
            {
                foreach (IdRef r in PRE_CONDITION_STATE_REFS)
                {
                    NamedDescId ndi = odx.GetRef<NamedDescId>(r);
                    if (ndi != null) PreConditionStatesRefs.Add(ndi);
                }
            }

            if (STATE_TRANSITION_REFS?.Count > 0)
            {
                foreach (IdRef r in STATE_TRANSITION_REFS)
                {
                    StateTransitionContainer str = odx.GetRef<StateTransitionContainer>(r);
                    if (str != null) StateTransitionRefs.Add(str);
                }
            }

            // ReadRequest treats a null RequestRef as a service without request layout.
            RequestRef = odx.GetRef<ParamContainer>(REQUEST_REF);
        }

        /// <summary>
        /// Prepare parameter info by building dotted parameter names and parse parameter positions
        /// </summary>
        /// <param name="c"></param>
        /// <param name="data"></param>
        private static void ParseParamContainer(ParamContainer c, IList<ParamDataInfo> data, ref int pos, string parentName = null)
        {
            // pos is the byte offset of c. A structure's leaves count from its own offset, so a
            // structure at byte 1 holding one at byte 3 gives the inner leaves 4, and siblings keep
            // the offset of c.
            if (c.PARAMS == null) return;
            int basePos = pos;
            foreach (ParBase p in c.PARAMS)
            {
                // Table structures add no entries; their offset is handed back in pos for the
                // table key's rows.
                if (p is ParTableStruct pt) { pos = basePos + (int)pt.BYTE_POSITION; continue; }
                // Other non-value parameters, such as coded constants, add no entry and do not
                // move the offset.
                if (!(p is ParValue v)) continue;
                // Nested names are dotted, e.g. "Outer.Inner.Leaf".
                string pName = (parentName != null ? parentName + "." : string.Empty) + p.ToString();
                // Values whose DOP is neither a structure nor a DataObjectProp are dropped.
                if (v.DopRef is Structure s)
                {
                    int structPos = basePos + (int)v.BYTE_POSITION;
                    ParseParamContainer(s, data, ref structPos, pName);
                }
                else if (v.DopRef is DataObjectProp)
                {
                    var pdi = new ParamDataInfo(pName, v, basePos);
                    data.Add(pdi);
                }
            }
        }

        void Internal.IOdxResolvable.resolve(ODXRoot odx)
        {
            // Request and response offsets are counted independently, each from 0.
            int requestDataBytePos, responseDataBytePos;
            if (RequestRef != null)
            {
                requestDataBytePos = 0;
                ParseParamContainer(RequestRef, RequestParamInfo, ref requestDataBytePos);
            }

            responseDataBytePos = 0;
            // Only the first positive response is parsed; further positive responses add nothing
            // to ResponseParamInfo.
            if (PosResponseRefs.Count > 0)
            {
                ParseParamContainer(PosResponseRefs[0], ResponseParamInfo, ref responseDataBytePos);
            }

            // 0xff marks "not found yet". The subfunction test below relies on it, so a real
            // subfunction 0xff cannot be told apart.
            SID = Subfunction = 0xff;

            // Only parameters at byte positions 0 to 2 are inspected; the first three bytes are
            // where SID, subfunction and identifier are expected.
            if (RequestRef?.PARAMS?.Count > 0)
            {
                foreach (var p in RequestRef.PARAMS) // TID and Identifier must be 1. and 2. parameter
                {
                    if (!(p is ParBaseDef pBase)) continue;
                    uint pID = pBase.BYTE_POSITION;
                    if (pID > 2) continue;
                    string phys_value;

                    if (p is ParCodedConst pc)
                    {
                        if (pc.BYTE_POSITION == 0)
                        {
                            // Values above 255 throw OverflowException and skip the parameter.
                            // Identifiers is created only for the listed SIDs. For any other SID
                            // it stays null, and every later Identifiers?.Add is dropped.
                            try { SID = Convert.ToByte(pc.CODED_VALUE);
                                if (SID == 0x22 || SID == 0x2e || SID == 0x2a || SID == 0x24 || // 0x22 ReadDID
                                    SID == 0x2f || SID == 0x31 || SID == 0x11)                  // 0x2f IOControl, 0x31 Routine, 0x11 ECUReset 
                                    Identifiers = new List<IdentifierRecord>();
                            }
                            catch(OverflowException) { continue; }
                        }
                        else if (!(pc.DIAG_CODED_TYPE is DiagCodedTypeStd dct)) continue;
                        // TID/ Subfunction /or Identifier /or Data
                        else if (dct.BIT_LENGTH == 8UL)
                        {
                            // An 8-bit constant after byte 0 is taken as subfunction; a later one
                            // overwrites an earlier one.
                            try { Subfunction = Convert.ToByte(pc.CODED_VALUE); }
                            catch(OverflowException) { odx.OnOdxDocumentEvent(new Helpers.ParserEventArgs(pc, Helpers.MessageType.Warning, $"Invalid Subfunction ({pc.CODED_VALUE}).")); }
                        }
                        else if (dct.BIT_LENGTH == 16UL)
                        {
                            try
                            { // Read Identifier (e.g. 0x2e F199)
                                // Every 16-bit identifier shares the service name and the whole
                                // response parameter list.
                                ushort id = Convert.ToUInt16(pc.CODED_VALUE);
                                Identifiers?.Add(new IdentifierRecord(id, ToString(), ResponseParamInfo));
                            }
                            catch (OverflowException) { odx.OnOdxDocumentEvent(new Helpers.ParserEventArgs(pc, Helpers.MessageType.Warning, $"Invalid Identifier ({pc.CODED_VALUE}).")); }
                        }
                    }
                    else if (p is ParTableKey pr)
                    {   // read all identifiers
                        // Needs Identifiers to exist, so the SID constant must come before the
                        // table key in PARAMS order.
                        if (pr.TableRef?.ROWS == null || Identifiers == null) continue;
                        foreach (TableRow tr in pr.TableRef.ROWS)
                        {
                            // A copy per row, so the response offset stays unchanged and a table
                            // structure inside one row does not move the rows after it.
                            int responsePos = responseDataBytePos;
                            // KEY is parsed as a decimal ushort: "61849" is read, "0xF199" or
                            // "F199" fails and is reported as a warning.
                            if (tr.STRUCTURE_REF == null || !ushort.TryParse(tr.KEY, out ushort id))
                            { odx.OnOdxDocumentEvent(new Helpers.ParserEventArgs(pr, Helpers.MessageType.Warning, $"Failed to read Identifier ({tr.KEY}).")); continue; }
                            var rpi = new List<ParamDataInfo>();
                            ParseParamContainer(tr.StructureRef, rpi, ref responsePos);
                            Identifiers.Add(new IdentifierRecord(id, tr.ToString(), rpi));
                        }
                    }
                    else if (p is ParPhysConst pp)
                    {
                        phys_value = pp.PHYS_CONSTANT_VALUE;
                        try {
                            // A failed cast, a text table without a matching entry or an
                            // unparsable number all end in the catch below. Each is reported as a
                            // warning.
                            DataObjectProp dop = (DataObjectProp)pp.DopRef; long id = 0;
                            if (dop.COMPU_METHOD.Type == CMCategory.TEXTTABLE)
                                id = dop.COMPU_METHOD.TextTable.First(x => x.Value == phys_value).Key;
                            else id = Int64.Parse(phys_value);
                            DiagCodedTypeStd dct = (DiagCodedTypeStd)dop.DIAG_CODED_TYPE;
                            // Only the first 8-bit value becomes the subfunction. Once one is set,
                            // later values up to 16 bits are taken as identifiers.
                            if (Subfunction == 0xff && dct.BIT_LENGTH <= 8UL)
                                Subfunction = Convert.ToByte(id);
                            else if (dct.BIT_LENGTH <= 16UL)
                            {
                                ushort iid = Convert.ToUInt16(id);
                                Identifiers?.Add(new IdentifierRecord(iid, ToString(), ResponseParamInfo));
                            }
                        } catch { odx.OnOdxDocumentEvent(new Helpers.ParserEventArgs(pp, Helpers.MessageType.Warning, $"Invalid parameter ({phys_value}).")); }
                    }
                }
            }
        }
    }

}
