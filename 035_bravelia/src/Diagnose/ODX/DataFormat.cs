/*
 * Exposes the SELECTION attribute as a DataFormatType enum, translating between the hyphenated
 * spelling used in XML and the underscored enum member names.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public struct DataFormat
    {
        #region XML Serialized Properties

        [XmlIgnore]
        public DataFormatType Selection { get; set; }

        [Browsable(false)]
        [XmlAttribute("SELECTION")]
        public string SELECTION_
        {
            get { return Selection.ToString().Replace('_', '-');  }
            // Text that matches no member leaves TryParse's out value at its default, so Selection
            // falls back to the enum's zero value instead of throwing.
            set { System.Enum.TryParse(value.Replace('-', '_'), out DataFormatType ret); Selection = ret; }
        }

        #endregion XML Serialized Properties
    }
}
