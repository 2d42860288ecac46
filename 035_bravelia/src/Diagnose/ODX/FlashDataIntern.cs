/*
 * Maps an INTERN-FLASHDATA element whose payload is held as a hex string in DATA, and converts
 * that string to and from a byte array through the Data property.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [XmlType("INTERN-FLASHDATA")]
    public sealed class FlashDataIntern : NamedId
    {
        #region XML Serialized Properties

        public DataFormat DATAFORMAT { get; set; }

        [DefaultValue(null)]
        [XmlElement("ENCRYPT-COMPRESS-METHOD")]
        public TypeValueElement ENCRYPT_COMPRESS_METHOD { get; set; }

        [DefaultValue(null)]
        [XmlElement("DATA")]
        public string DATA_ { get; set; }

        #endregion XML Serialized Properties

        [Browsable(false)]
        [XmlIgnore]
        public byte[] Data
        {
            get
            {
                List<byte> ret = new List<byte>();
                if (!string.IsNullOrEmpty(this.DATA_))
                {
                    // Calls toByte once per even offset, so a four-character string yields two
                    // bytes, and a null or empty string yields an empty array.
                    for (int i = 0; i < this.DATA_.Length; i += 2)
                        ret.Add(Extensions.toByte(this.DATA_, i));
                }
                return ret.ToArray();
            }
            set
            {
                StringBuilder sb = new StringBuilder();
                foreach (var b in value)
                {
                    // Each byte becomes exactly two uppercase hex digits, for example 10 becomes
                    // "0A", so the string is always twice as long as the array.
                    sb.Append(string.Format("{0:X2}", b));  // hex
                }
                // An empty array stores null rather than an empty string, so the DATA element is
                // left out when serializing.
                this.DATA_ = sb.Length > 0 ? sb.ToString() : null;
            }
        }
    }
}
