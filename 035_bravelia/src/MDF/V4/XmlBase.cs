/*
 * Holds the base and data types for the XML embedded in MDF 4 comments, mapped by XmlSerializer
 * attributes. serialize writes an object with the MDF namespace as default and without an XML
 * declaration. deserialize reads through a namespace-ignoring reader and yields null on any
 * failure. CommentBase adds the TX text and a common_properties list of e entries and nested tree
 * nodes, and TreeType nests those two kinds again.
 */
using bravelia.Helpers;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace bravelia.MDF.V4
{
    public abstract class XmlBase
    {
        #region Members
        public const string MDF_NS = "http://www.asam.net/mdf/v4";
        /// <summary>
        /// Maps the empty prefix to MDF_NS so serialized elements carry it as the default namespace
        /// without a prefix.
        /// </summary>
        private static XmlSerializerNamespaces xns;
        #endregion
        static XmlBase()
        {
            xns = new XmlSerializerNamespaces();
            xns.Add(string.Empty, XmlBase.MDF_NS);
        }

        protected internal abstract string serialize();
        /// <summary>
        /// Any parse or cast failure is swallowed and gives null, so callers must check the result.
        /// </summary>
        private protected static T deserialize<T>(XmlSerializer serializer, string xml) where T : CommentBase
        {
            try
            {
                using (StringReader sr = new StringReader(xml))
                using (IgnoreNSXmlTextReader reader = new IgnoreNSXmlTextReader(sr))
                    return (T) serializer.Deserialize(reader);
            }
            catch {}
            return null;
        }
        /// <summary>
        /// With the declaration omitted, the string starts directly with the root element.
        /// </summary>
        protected internal string serialize(XmlSerializer serializer)
        {
            StringBuilder sb = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(sb, new XmlWriterSettings() { OmitXmlDeclaration = true }))
                serializer.Serialize(writer, this, xns);
            return sb.ToString();
        }
    }

    public sealed class AddressType
    {
        [XmlText]
        public string Address;
        /// <summary>
        /// DefaultValue makes XmlSerializer omit the attribute when it equals the given value, here
        /// zero; the same holds for the other attributes below.
        /// </summary>
        [XmlAttribute, DefaultValue(0)]
        public int byte_count;
    }

    public abstract class NamesBase
    {
        [XmlText]
        public string Text;
        [XmlAttribute, DefaultValue(0)]
        public int ci;
    }
    public sealed class NamesType : NamesBase { }
    public sealed class DisplayType : NamesBase { }
    public sealed class VendorType : NamesBase { }
    public sealed class DescType : NamesBase { }

    public sealed class RasterType
    {
        [XmlText]
        public double value;
        [XmlAttribute, DefaultValue(0d)]
        public double min;
        [XmlAttribute, DefaultValue(0d)]
        public double max;
        [DefaultValue(null), XmlAttribute]
        public string unit;
        [DefaultValue(null), XmlAttribute]
        public string unit_ref;
    }

    public abstract class EBase
    {
        [XmlAttribute]
        public string name;
        [XmlAttribute]
        public string desc;
    }
    public sealed class EType : EBase
    {
        [XmlText]
        public string Text;

        [XmlAttribute, DefaultValue(0)]
        public int ci;
        [XmlAttribute, DefaultValue("string")]
        public string type;
        [XmlAttribute, DefaultValue(false)]
        public bool ro;
        [DefaultValue(null), XmlAttribute]
        public string unit;
        [DefaultValue(null), XmlAttribute]
        public string unit_ref;
    }
    public sealed class TreeType : EBase
    {
        /// <summary>
        /// Without a wrapper element, sub-nodes appear directly as tree or e children in list
        /// order, the element name chosen by each item's type.
        /// </summary>
        [DefaultValue(null), XmlElement("tree", typeof(TreeType))]
        [XmlElement("e", typeof(EType))]
        public System.Collections.Generic.List<EBase> SubNodes;
    }

    public abstract class CommentBase : XmlBase
    {
        public string TX = string.Empty;

        /// <summary>
        /// Serialized as a common_properties element whose children are e and tree items.
        /// </summary>
        [XmlArray]
        [XmlArrayItem("e", Type = typeof(EType))]
        [XmlArrayItem("tree", Type = typeof(TreeType))]
        [DefaultValue(null)]
        public System.Collections.Generic.List<EBase> common_properties;
    }

    /// <summary>
    /// An XML reader that ignores namespaces, so comments without the MDF namespace read too.
    /// </summary>
    internal sealed class IgnoreNSXmlTextReader : XmlTextReader
    {
        /// <summary>
        /// With namespace handling off and NamespaceURI always empty, every element is matched by
        /// its local name alone.
        /// </summary>
        public IgnoreNSXmlTextReader(TextReader reader) : base(reader) { Namespaces = false; }

        public override string NamespaceURI => string.Empty;
    }
}
