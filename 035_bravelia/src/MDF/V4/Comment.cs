/*
 * Holds the XML comment payloads of version 4 blocks, one class per block kind, each turned to and
 * from XML by a shared XmlSerializer. Each class keeps a static serializer built once for its own
 * type. Its internal Deserialize and its serialize override both pass that serializer to helpers
 * in the base classes. Public fields become XML elements, and members marked DefaultValue are left
 * out of the output while they hold that default. BaseNames adds a names list whose XML element
 * names pick the concrete NamesBase subtype.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Header
    /// </summary>
    public sealed class HDcomment : CommentBase
    {
        #region Fields

        /// <summary>
        /// Built once per class and shared by Deserialize and serialize, so the type is not
        /// analysed again for every comment.
        /// </summary>
        static readonly XmlSerializer ser = new XmlSerializer(typeof(HDcomment));

        #endregion

        #region Properties

        /// <summary>
        /// XmlSerializer skips a member whose value equals its DefaultValue, so a null time_source
        /// writes no element.
        /// </summary>
        [DefaultValue(null)]
        public string time_source;

        #endregion

        #region Methods

        internal static HDcomment Deserialize(string xml)
        {
            return XmlBase.deserialize<HDcomment>(ser, xml);
        }

        protected internal override string serialize()
        {
            return base.serialize(ser);
        }

        #endregion
    }

    /// <summary>
    /// File history
    /// </summary>
    public sealed class FHcomment : CommentBase
    {
        #region Fields

        static readonly XmlSerializer ser = new XmlSerializer(typeof(FHcomment));
        public string tool_id;
        public string tool_vendor;
        public string tool_version;
        public string user_name;

        #endregion

        #region Methods

        internal static FHcomment Deserialize(string xml)
        {
            return XmlBase.deserialize<FHcomment>(ser, xml);
        }

        protected internal override string serialize()
        {
            return base.serialize(ser);
        }

        #endregion

        #region Constructors

        /// <summary>
        /// The fields start as empty strings rather than null, so XmlSerializer writes all four
        /// elements, even if empty, unless a caller sets them to null.
        /// </summary>
        public FHcomment()
        {
            tool_id = string.Empty;
            tool_vendor = string.Empty;
            tool_version = string.Empty;
            user_name = string.Empty;
        }

        #endregion
    }

    /// <summary>
    /// Source Information
    /// </summary>
    public sealed class SIcomment : BaseNames
    {
        #region Fields

        static readonly XmlSerializer ser = new XmlSerializer(typeof(SIcomment));

        [DefaultValue(null)]
        public NamesBase path;
        [DefaultValue(null)]
        public NamesBase bus;
        [DefaultValue(null)]
        public string protocol;

        #endregion

        #region Methods

        internal static SIcomment Deserialize(string xml)
        {
            return XmlBase.deserialize<SIcomment>(ser, xml);
        }

        protected internal override string serialize()
        {
            return base.serialize(ser);
        }

        #endregion
    }

    /// <summary>
    /// Channel Comment
    /// </summary>
    public sealed class CNcomment : BaseNames
    {
        #region Fields

        static readonly XmlSerializer ser = new XmlSerializer(typeof(CNcomment));

        [DefaultValue(null)]
        public RasterType raster;

        [DefaultValue(null)]
        public string linker_name;

        [DefaultValue(null)]
        public AddressType linker_address;

        /// <summary>
        /// When it is NotSet, the axis_monotony element is left out of the XML. When reading, a
        /// missing element leaves the field at the enum's default value.
        /// </summary>
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        public MONOTONY_TYPE axis_monotony;

        #endregion

        #region Methods

        internal static CNcomment Deserialize(string xml)
        {
            return XmlBase.deserialize<CNcomment>(ser, xml);
        }

        protected internal override string serialize()
        {
            return base.serialize(ser);
        }

        #endregion
    }

    /// <summary>
    /// Shared base for comments that carry a names list. On reading, the element names description,
    /// vendor, display and name inside the array choose DescType, VendorType, DisplayType or
    /// NamesType. On writing, each item's runtime type picks its element name.
    /// </summary>
    public abstract class BaseNames : CommentBase
    {
        [DefaultValue(null)]
        [XmlArray, XmlArrayItem("description", typeof(DescType)),
         XmlArrayItem("vendor", typeof(VendorType)),
         XmlArrayItem("display", typeof(DisplayType)),
         XmlArrayItem("name", Type = typeof(NamesType))]
        public List<NamesBase> names;
    }
}
