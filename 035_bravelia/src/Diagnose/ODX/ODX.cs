/*
 * Holds the XML-serializable model for ODX document data: ids and references, special data groups,
 * revision history, company and team data, audiences and protocol stacks. Types derived from Id
 * register themselves with an ODXRoot in initialize, which also stores that root in Odx. Types
 * implementing IODXRefBuilder later turn their serialized IdRef values into object links in
 * buildRefs, through the root's resolveRef. The ExpandableObjectConverter attributes let a
 * property grid expand these objects in place.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract class Id : IId
	{
		/// <summary>
		/// Registers this object with the root under its ID and keeps the root in Odx, which stays
		/// null until this runs; overrides such as ProtStack call this base first.
		/// </summary>
		public virtual void initialize(ODXRoot odx)
		{
			odx.addId(ID, this);
			Odx = odx;
		}

		[Browsable(false), XmlAttribute]
		public string ID { get; set; }

		[Browsable(false), XmlIgnore]
		public ODXRoot Odx { get; private set; }
	}

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class IdRef
	{
        public IdRef () { }
        public IdRef(string idRef) { ID_REF = idRef; }

        [XmlAttribute("ID-REF")]
		public string ID_REF { get; set; }

        [XmlAttribute]
		public string DOCREF { get; set; }

        [XmlAttribute]
		public string DOCTYPE { get; set; }

		/// <summary>
		/// Not serialized; only code inside this assembly can set it.
		/// </summary>
		[XmlIgnore]
		public bool FailedToLoad { get; internal set; }

		/// <summary>
		/// Returns the XmlType name when the runtime type carries one, otherwise the class name.
		/// Only the first attribute declared directly on the runtime type is checked, so an
		/// XmlTypeAttribute listed after another attribute is not found; a plain IdRef yields
		/// "IdRef".
		/// </summary>
		public override string ToString()
		{
			var type = GetType();
            var custom = type.GetCustomAttributes(false);
            if (custom.Length > 0 && custom[0] is XmlTypeAttribute)
            {
                return ((XmlTypeAttribute)custom[0]).TypeName;
			}
			return type.Name;
		}
    }

	/// <summary>
	/// SNREF is a simpler type for a reference to a named XML-element that only needs its SHORT-NAME to be determined.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class SnRef
	{
        [XmlAttribute("SHORT-NAME")]
        public string SHORT_NAME { get; set; }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class NamedId : Id
	{
        [XmlElement("SHORT-NAME")]
		public string SHORT_NAME { get; set; }

        [XmlElement("LONG-NAME")]
        public string LONG_NAME { get; set; }

		[XmlArrayItem("SDG")]
		public Sdg[] SDGS { get; set; }

        /// <summary>
        /// A non-empty LONG_NAME wins; for example, SHORT_NAME "Sess" with an empty LONG_NAME
        /// displays "Sess".
        /// </summary>
        public override string ToString()
        {
			return string.IsNullOrEmpty(LONG_NAME) ? SHORT_NAME : LONG_NAME;
        }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class NamedDescId : NamedId, IDescription
	{
		/// <summary>
		/// Keeps the whole DESC element as a raw node so its inner markup is kept as it was read;
		/// Description exposes that markup as a string.
		/// </summary>
		[XmlAnyElement("DESC")]
		public System.Xml.XmlNode DESC;

		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor),
				typeof(UITypeEditor)), XmlIgnore]
		public string Description
		{
			// A missing DESC reads as an empty string rather than null.
			get { return DESC?.InnerXml ?? string.Empty; }
			// ODXFile.wrapXmlNode receives the current node together with the new text and returns
			// the node to store.
			set { DESC = ODXFile.wrapXmlNode(DESC, value); }
		}
	}

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class Sdg : ODXInterfaces.IODXRefBuilder
	{
		[XmlElement("SDG-CAPTION")]
		public NamedDescId SDG_CAPTION { get; set; }

		[XmlElement("SDG-CAPTION-REF")]
		public IdRef SDG_CAPTION_REF;

		[XmlAnyElement("SD")]
		public System.Xml.XmlNode[] SDs { get; set; }

		[XmlElement("SDG")]
		public Sdg[] SDGS { get; set; }

		[XmlIgnore]
		public NamedDescId Caption { get; private set; }

		/// <summary>
		/// Resolves the caption once references can be looked up through the root; nested SDGS are
		/// not visited here.
		/// </summary>
		public void buildRefs(ODXRoot odx)
		{
			// An SDG-CAPTION-REF, when present, takes priority over an inline SDG-CAPTION. With
			// neither present, Caption is null.
			Caption = SDG_CAPTION_REF == null ? SDG_CAPTION : odx.resolveRef<NamedDescId>(SDG_CAPTION_REF);
		}
	}

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class Modification
	{
		public Modification() { }
		public Modification(string change, string reason)
		{
			CHANGE = change;
			REASON = reason;
		}

		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor),
				typeof(UITypeEditor))]
		public string CHANGE { get; set; }

		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor),
				typeof(UITypeEditor))]
		public string REASON { get; set; }
	}

	public sealed class DocRevision : ODXInterfaces.IODXRefBuilder
	{
		[XmlElement("TEAM-MEMBER-REF")]
		public IdRef TEAM_MEMBER_REF;

		[XmlElement("REVISION-LABEL")]
		public string REVISION_LABEL { get; set; }

		public string STATE { get; set; }

		public DateTime DATE { get; set; }//2000-12-31T00:00:00

		public string TOOL { get; set; }

		[XmlArrayItem("MODIFICATION")]
		public Modification[] MODIFICATIONS { get; set; }

		[XmlIgnore]
		public TeamMember TeamMemberRef { get; internal set; }

		public void buildRefs(ODXRoot odx)
		{
            TeamMemberRef = odx.resolveRef<TeamMember>(TEAM_MEMBER_REF);
        }

		/// <summary>
		/// parameterless constructor required for serialization
		/// </summary>
		public DocRevision() { }

		/// <summary>
		/// Sets both the object link and the serialized IdRef from tm, so the two agree before any
		/// buildRefs call; tm must not be null, because tm.ID is read.
		/// </summary>
		public DocRevision(string revLabel, TeamMember tm, string state)
		{
			REVISION_LABEL = revLabel;
			TeamMemberRef = tm;
			TEAM_MEMBER_REF = new IdRef(tm.ID);
			STATE = state;
			// Uses local time, not UTC.
			DATE = DateTime.Now;
			System.Reflection.AssemblyName an = System.Reflection.Assembly.GetExecutingAssembly().GetName();
			// Produces the executing assembly's name, two spaces, then "v" and its version.
			TOOL = string.Format("{0}  v{1}", an.Name, an.Version);
		}

		public override string ToString() => REVISION_LABEL;
	}

	public sealed class AdminData
	{
		public string LANGUAGE { get; set; }

		[XmlArray("DOC-REVISIONS"), XmlArrayItem("DOC-REVISION")]
		public List<DocRevision> DOC_REVISIONS { get; set; }
	}

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class TeamMember : NamedId
	{
		public string ADDRESS { get; set; }
		public string ZIP { get; set; }
		public string CITY { get; set; }
		public string DEPARTMENT { get; set; }
		public string PHONE { get; set; }
		public string FAX { get; set; }
		public string EMAIL { get; set; }
	}

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public struct XDoc
	{
		[XmlElement("SHORT-NAME")]
		public string SHORT_NAME { get; set; }

        [XmlElement("LONG-NAME")]
        public string LONG_NAME { get; set; }

		public string NUMBER { get; set; }

		public string STATE { get; set; }

		public DateTime DATE { get; set; }    //2000-12-31T00:00:00

		public string PUBLISHER { get; set; }

		/// <summary>
		/// Uses the same display rule as NamedId: LONG_NAME when non-empty, otherwise SHORT_NAME.
		/// </summary>
		public override string ToString()
		{
			return string.IsNullOrEmpty(LONG_NAME) ? SHORT_NAME : LONG_NAME;
        }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public struct RelatedDoc
	{
        public XDoc XDOC { get; set; }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class CompanySpecificInfo
	{
        [XmlArray("RELATED-DOCS"), XmlArrayItem("RELATED-DOC")]
        public RelatedDoc[] RELATED_DOCS { get; set; }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class CompanyData : NamedId
	{
        [XmlArray("TEAM-MEMBERS"), XmlArrayItem("TEAM-MEMBER")]
        public List<TeamMember> TEAM_MEMBERS { get; set; }

		[XmlElement("COMPANY-SPECIFIC-INFO")]
        public CompanySpecificInfo COMPANY_SPECIFIC_INFO { get; set; }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class Audience
	{
		/// <summary>
		/// With DefaultValue(true), XmlSerializer leaves out an attribute whose value is true, so
		/// only false values are written.
		/// </summary>
		[XmlAttribute("IS-MANUFACTURING"), DefaultValue(true)]
		public bool IS_MANUFACTURING { get; set; }

		[XmlAttribute("IS-DEVELOPMENT"), DefaultValue(true)]
		public bool IS_DEVELOPMENT { get; set; }

		[XmlAttribute("IS-SUPPLIER"), DefaultValue(true)]
		public bool IS_SUPPLIER { get; set; }

		[XmlAttribute("IS-AFTERSALES"), DefaultValue(true)]
		public bool IS_AFTERSALES { get; set; }

		[XmlAttribute("IS-AFTERMARKET"), DefaultValue(true)]
		public bool IS_AFTERMARKET { get; set; }

        /// <summary>
        /// Sets all five flags to true so the in-memory default matches DefaultValue. An attribute
        /// left out of the XML therefore reads back as true.
        /// </summary>
        public Audience()
        {
			IS_MANUFACTURING =
			IS_DEVELOPMENT =
			IS_SUPPLIER =
			IS_AFTERSALES =
			IS_AFTERMARKET = true;
		}
    }

    /// <summary>
    /// abstract base class containing Document Information Data of an ODX-file
    /// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract class BaseDocInfoContainer : NamedDescId
	{
        [XmlElement("ADMIN-DATA")]
        public AdminData ADMIN_DATA { get; set; }

        [XmlArray("COMPANY-DATAS"), XmlArrayItem("COMPANY-DATA")]
        public List<CompanyData> COMPANY_DATAS { get; set; }
    }

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class ProtStack : NamedDescId, ODXInterfaces.IODXRefBuilder
	{
		[XmlElement("PDU-PROTOCOL-TYPE")]
		public string PDU_PROTOCOL_TYPE { get; set; }

        [XmlArray("COMPARAM-SUBSET-REFS"), XmlArrayItem("COMPARAM-SUBSET-REF")]
        public IdRef[] COMPARAM_SUBSET_REFS;

        [XmlIgnore]
        public List<ComParamSubset> COMParamSubsetRefs { get; private set; }

        /// <summary>
        /// Besides the id registration, indexes the stack by SHORT_NAME in the root's PROT_STACKS;
        /// a later stack with the same short name replaces the earlier entry.
        /// </summary>
        public override void initialize(ODXRoot odx)
        {
		    base.initialize(odx);
            odx.PROT_STACKS[SHORT_NAME] = this;
		}

        /// <summary>
        /// Appends every subset that resolves to a non-null result and skips the rest. The list is
        /// never cleared, so a second call adds the same subsets again.
        /// </summary>
        public void buildRefs(ODXRoot odx)
        {
            if (COMPARAM_SUBSET_REFS != null && COMPARAM_SUBSET_REFS.Length > 0)
            {
                foreach (IdRef idRef in COMPARAM_SUBSET_REFS)
                {
                    var reference = odx.resolveRef<ComParamSubset>(idRef);
                    if (reference != null)
                    {
                        COMParamSubsetRefs.Add(reference);
                    }
                }
            }
        }

        /// <summary>
        /// Creates the list here so that buildRefs can add to it without a null check, even after
        /// deserialization, which runs this constructor.
        /// </summary>
        public ProtStack()
        {
            COMParamSubsetRefs = new List<ComParamSubset>();
		}
	}
}
