/*
 * Resolves each PARENT-REFS entry through the root into ParentRefs and drops entries that resolve
 * to null. BaseVariant.buildRefs reads the raw PARENT_REFS array, not ParentRefs, when it looks
 * for protocols.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    /// <summary>Diagnose data object for functional groups  </summary>
    public sealed class FunctionalGroup : EcuSharedData, ODXInterfaces.IODXRefBuilder
    {
        [XmlArray("PARENT-REFS"), XmlArrayItem("PARENT-REF")]
        public IdRef[] PARENT_REFS;

        [XmlIgnore] public List<IId> ParentRefs { get; private set; } = new List<IId>();

        public void buildRefs(ODXRoot odx)
        {
            if (PARENT_REFS?.Length > 0)
            {
                foreach (var r in PARENT_REFS)
                {
                    // Any IId target is accepted, so ParentRefs can mix protocols and other kinds
                    // of objects.
                    IId iid = odx.GetRef<IId>(r);
                    if (iid != null) ParentRefs.Add(iid);
                }
            }
        }

        public FunctionalGroup()
        {
            Helpers.Extensions.CheckLicense();
        }


    }
}
