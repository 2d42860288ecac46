/*
 * Deserialization target for a diagnostic layer container. On top of what BaseDocInfoContainer
 * maps, it collects protocols, shared ECU data, base variants, ECU variants and functional groups,
 * each as a list of child elements inside its own plural wrapper element.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    public sealed class DiagLayerContainer : BaseDocInfoContainer
    {
        #region XML Serialized Properties

        /// <summary>
        /// With no XmlArray attribute, the wrapper element name is taken from the property name,
        /// PROTOCOLS.
        /// </summary>
        [XmlArrayItem("PROTOCOL")]
        public List<Protocol> PROTOCOLS { get; set; }

        [XmlArray("ECU-SHARED-DATAS")]
        [XmlArrayItem("ECU-SHARED-DATA")]
        public List<EcuSharedData> ECU_SHARED_DATAS { get; set; }

        [XmlArray("BASE-VARIANTS")]
        [XmlArrayItem("BASE-VARIANT")]
        public List<BaseVariant> BASE_VARIANTS { get; set; }

        [XmlArray("ECU-VARIANTS")]
        [XmlArrayItem("ECU-VARIANT")]
        public List<EcuVariant> ECU_VARIANTS { get; set; }

        [XmlArray("FUNCTIONAL-GROUPS")]
        [XmlArrayItem("FUNCTIONAL-GROUP")]
        public List<FunctionalGroup> FUNCTIONAL_GROUPS { get; set; }

        #endregion XML Serialized Properties
    }
}
