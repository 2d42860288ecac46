/*
 * Groups four typed values read from one SECURITY entry: the method, firmware signature, firmware
 * checksum and VALIDITY-FOR, each stored as a TYPE attribute plus text.
 */
using bravelia.Helpers;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    public struct Security
    {
        #region XML Serialized Properties

        [XmlElement("SECURITY-METHOD")]
        public TypeValueElement SECURITY_METHOD { get; set; }

        [XmlElement("FW-SIGNATURE")]
        public TypeValueElement FW_SIGNATURE { get; set; }

        [XmlElement("FW-CHECKSUM")]
        public TypeValueElement FW_CHECKSUM { get; set; }

        [XmlElement("VALIDITY-FOR")]
        public TypeValueElement VALIDITY_FOR { get; set; }

        #endregion
    }
}
