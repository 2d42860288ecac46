/*
 * EcuVariant collects inherited content from its base variant. BaseVariant extends that with
 * imported and shared data, protocols and functional groups. EcuVariant.initialize copies the
 * deserialized ECU_VARIANT_PATTERNS into EcuVariantPatterns. buildRefs then appends every list of
 * each parent found through a BaseVariantRef, merges its data dictionary spec and removes the
 * services the reference marks as not inherited. BaseVariant registers itself by SHORT_NAME in
 * initialize. getSupportedProtocols reads Protocols, which stays null until BaseVariant.buildRefs
 * fills it.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Linq;

namespace bravelia.Diagnose.ODX
{
    /// <summary>
    /// Diagnose data object for ECU variants (e.g. car types)  
    /// </summary>
    public class EcuVariant : EcuSharedData, ODXInterfaces.IODXRefBuilder
    {
        #region Instance Properties

        [XmlArray("PARENT-REFS"), XmlArrayItem("PARENT-REF")]
        public List<IdRef> PARENT_REFS { get; set; }

        /// <summary>
        /// Defines ECU software versions for which this class of ECUVARIANT is applicable.
        /// </summary>
        [XmlArray("ECU-VARIANT-PATTERNS"), XmlArrayItem("ECU-VARIANT-PATTERN")]
        public List<EcuVariantPatternContainer> ECU_VARIANT_PATTERNS { get; set; }

        /// <summary>
        /// Determined by <see cref="PARENT_REFS"/> BaseVariantRef
        /// </summary>
        [XmlIgnore]
        public virtual BaseVariant Parent { get; private set; }

        /// <summary>
        /// Holds the patterns from ECU_VARIANT_PATTERNS after initialize, or stays empty when the
        /// element is absent.
        /// </summary>
        public readonly List<EcuVariantPatternContainer> EcuVariantPatterns;
        #endregion

        public EcuVariant()
        {
            Helpers.Extensions.CheckLicense();
            EcuVariantPatterns = new List<EcuVariantPatternContainer>();
        }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            if (ECU_VARIANT_PATTERNS?.Count > 0)
                EcuVariantPatterns.AddRange(ECU_VARIANT_PATTERNS);
        }

        /// <summary>
        /// Get Refs from <see cref="PARENT_REFS"/> BaseVariantRef
        /// </summary>
        /// <param name="odx"></param>
        public virtual void buildRefs(ODXRoot odx)
        {
            if (PARENT_REFS == null) return;
            foreach (IdRef r in PARENT_REFS)
            {
                if (r is BaseVariantRef br)
                {
                    // Parent refs of other kinds, and refs that resolve to nothing, are skipped
                    // here. If several BaseVariantRef entries resolve, each parent's content is
                    // appended and Parent ends up as the last one.
                    var parent = odx.GetRef<BaseVariant>(br);
                    if (parent == null) continue;
                    Parent = parent;
                    // Copies whatever the parent's lists hold at this moment, so content the
                    // parent gains later is not inherited.
                    DiagServices.AddRange(Parent.DiagServices);
                    FunctClasses.AddRange(Parent.FunctClasses);
                    ComparamRefs.AddRange(Parent.ComparamRefs);
                    Requests.AddRange(Parent.Requests);
                    PosResponses.AddRange(Parent.PosResponses);
                    NegResponses.AddRange(Parent.NegResponses);
                    StateCharts.AddRange(Parent.StateCharts);
                    DiagDataDictionarySpec.AddSPec(Parent.DiagDataDictionarySpec);
                    if (br.NOT_INHERITED_DIAG_COMMS?.Count > 0)
                    {
                        // A short name that matches nothing gives Remove a null, which removes
                        // nothing. Otherwise only the first matching entry is removed.
                        foreach (NotInheritedDiagComm nidc in br.NOT_INHERITED_DIAG_COMMS)
                            DiagServices.Remove(odx.FindById<DiagService>(odx.DiagServices, nidc.DIAG_COMM_SNREF, false));
                    }
                }
            }
        }

        public Protocol[] getSupportedProtocols()
        {
            // A BaseVariant answers with its own protocols, and any other variant with its
            // parent's. The result is null when there is no parent or when Protocols has not been
            // built.
            if (!(this is BaseVariant bv)) bv = Parent;
            return bv?.Protocols?.ToArray();
        }
    }

    /// <summary>
    /// Base diagnose object for a group of ECU variants, so called car types (e.g. sedan or truck).  
    /// </summary>
    public sealed class BaseVariant : EcuVariant, ODXInterfaces.IODXRefBuilder
    {
        #region Instance Properties

        /// <summary>
        /// Hidden from the property grid and from serialization, but still returns the parent set
        /// by the inherited buildRefs.
        /// </summary>
        [Browsable(false)]
        [XmlIgnore]
        public override BaseVariant Parent => base.Parent;

        /// <summary>
        /// Parsed from <see cref="EcuVariant.PARENT_REFS"/>
        /// </summary>
        [XmlIgnore][ReadOnly(true)] // PARENT-REFS > PROTOCOL-REF
        public List<Protocol> Protocols { get; set; }
        #endregion      
        
        public BaseVariant()
        {
            Helpers.Extensions.CheckLicense();
        }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            odx.BaseVariants[SHORT_NAME] = this;
        }

        /// <summary>
        /// Read <see cref="Protocol"/>s for this base variant. IMPORT-REFS are other base variants (<see cref="ODXInterfaces.IODXRefBuilder.buildRefs"/>)
        /// </summary>
        /// <param name="odx"></param>
        public override void buildRefs(ODXRoot odx)
        {
            // Parent inheritance runs first, so imported and shared refs are copied on top of it.
            base.buildRefs(odx);
            if (IMPORT_REFS != null)
            {
                foreach (IdRef ir in IMPORT_REFS)
                {
                    if (odx.GetRef<NamedDescId>(ir) is EcuSharedData esd)
                        CopyRefs(esd);
                }
            }

            // Rebuilt on every call, so calling buildRefs twice does not duplicate protocols.
            Protocols = new List<Protocol>();
            if (PARENT_REFS != null)
            {
                foreach (IdRef p in PARENT_REFS)
                {
                    switch(p)
                    {
                        case EcuSharedDataRef sdr:
                            var esd = odx.GetRef<EcuSharedData>(sdr);
                            // Inside the switch, continue moves to the next parent ref.
                            if (esd == null) continue;
                            CopyRefs(esd);
                            break;
                        case ProtocolRef pr:
                            var rp = odx.GetRef<Protocol>(pr);
                            if (rp == null) continue;
                            Protocols.Add(rp);
                            break;
                        case FunctionalGroupRef fgr:
                            var fg = odx.GetRef<FunctionalGroup>(fgr);
                            if (fg != null)
                            {
                                CopyRefs(fg);
                                // Only Protocol entries among the group's raw parent refs count.
                                // They are resolved through the group's own root and added to this
                                // root's Protocols when no entry has the same SHORT_NAME.
                                foreach (IdRef dopr in fg.PARENT_REFS ?? new IdRef[0])
                                {
                                    if (fg.Odx.GetRef<NamedDescId>(dopr) is Protocol prc)
                                    {
                                        if (!odx.Protocols.ContainsKey(prc.SHORT_NAME))
                                            odx.Protocols[prc.SHORT_NAME] = prc;
                                        Protocols.Add(prc);
                                    }
                                }
                            }
                            break;
                    }
                }
            }
        }
    }
}
