/*
 * Holds one deserialized ODX document and resolves the references between its objects and objects
 * in other ODX files. After XmlSerializer builds the object tree, initlookup walks it by
 * reflection three times: first to initialize objects, then to build references, then to resolve
 * programming data. A reference that carries a DOCREF is looked up in roots that are already
 * loaded, or it causes another file to be loaded; that new root shares this root's lookup tables,
 * event list and file lists. Parser messages are collected and counted through AddMessage, and the
 * query methods read variants, services, trouble codes and negative response codes from the loaded
 * model.
 */
namespace bravelia.Diagnose.ODX
{
	using bravelia.ASAP2.Properties;
	using bravelia.Helpers;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.IO;
	using System.Linq;
	using System.Reflection;
	using System.Xml.Serialization;

	// Root element "ODX". The XmlInclude list registers the derived model types, so the serializer
	// can read and write them where a base type is declared.
	[System.Xml.Serialization.XmlRootAttribute("ODX")]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(VehicleConnector))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(VehicleConnectorPin))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParCodedConst))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParSystem))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParDynamic))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParPhysConst))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(VehicleInformation))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(IcOEM))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(IcEcuProxy))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(FunctionalGroupRef))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(IcVehicleType))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(VehicleInfoSpec))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(IcModelYear))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(IcVehicleModel))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParLength))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(BaseVariantRef))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(MemberLogicalLink))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(EcuSharedDataRef))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ProtocolRef))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(PhysSegmentSize))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(Filter))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(PhysSegmentAddr))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(FlashDataIntern))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(GatewayLogicalLink))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(FlashDataExtern))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(DiagCodedTypePL))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParReserved))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParTableKey))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParNrcConst))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParValue))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParMatchRequestParam))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(DiagCodedTypeMinMax))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(DiagCodedTypeLL))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(DiagCodedTypeStd))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParTableEntry))]
	[System.Xml.Serialization.XmlIncludeAttribute(typeof(ParTableStruct))]
	public sealed class ODXRoot
	{
		// Signature of the per-object action that InitializeObjectModel applies to every visited
		// node in one pass.
		private delegate void ODXInitDel(object odxChild, ODXRoot odx);

		// The targets of the references can be found in other odx files, so internally this
		// dictionary is used to collect all objects implementing IId and allows getting the corresponding object solely
		// by its ID reference.
		internal readonly IDictionary<string, IId> mIdLookupOfAllInstances;

		/// <summary>
		/// The following LookUps are only for optimization of performance.
		/// The default searches would have many iteration then.
		/// </summary>
		internal IDictionary<string, Protocol> mLookupProtocols;

		// The name-keyed lookups below are not created here. An externally loaded root gets the
		// same dictionary instances from the root that loaded it.
		internal IDictionary<string, Session> mLookupSession;
		internal IDictionary<string, BaseVariant> mLookupBaseVariants;
		internal IDictionary<string, DiagService> mLookupDiagnosticServices;
		internal IDictionary<string, ParBase> mLookupPaRams;
		internal IDictionary<string, NamedId> mLookupRefSpNames;
		internal IDictionary<string, ProtStack> mLookupProtStack;

		[XmlIgnore]
		public EventHandler<ParserEventArgs> ParserMessage;

		// Not created by the constructor. It must be assigned through ParserEvents before
		// AddMessage is called, and roots loaded later share the same list.
		private List<ParserEventArgs> mParserEvents;
		private int mCountErrors = 0;
		private int mCountWarnings = 0;
		private string mSourceFile;
		private string vMODEL_VERSION;
		private DiagLayerContainer vDIAG_LAYER_CONTAINER;

		private VehicleInfoSpec vVEHICLE_INFO_SPEC;

		private Flash vFLASH;

		private ComParamSpec vCOMPARAM_SPEC;

		private ComParamSubset vCOMPARAM_SUBSET;
		
		// Every root of one load shares this list, so each of them sees every file loaded so far.
		private IList<ODXRoot> mExternalReferences;

		// Candidate files that can still be loaded for DOCREF references. A file is removed once
		// it has been loaded.
		private IList<string> mAvailableFiles;

		public ODXRoot()
		{
			// Each root keeps its own ID table, so an ID only has to be unique within its own
			// file.
			mIdLookupOfAllInstances = new Dictionary<string, IId>();
		}

		#region Properties

		/// <summary>
		/// Gets or sets the events that occured, while parsing this odx file.
		/// </summary>
		[Browsable(false)]
		[XmlIgnore]
		public List<ParserEventArgs> ParserEvents
		{
			get { return this.mParserEvents; }
			internal set { this.mParserEvents = value; }
		}

		/// <summary>
		/// Gets the count of parser events of the type error.
		/// </summary>
		[XmlIgnore]
		public int CountErrors
		{
			get { return mCountErrors; }
			private set { mCountErrors = value; }
		}

		/// <summary>
		/// Gets the count of parser events of the type warning.
		/// </summary>
		[XmlIgnore]
		public int CountWarnings
		{
			get { return mCountWarnings; }
			private set { mCountWarnings = value; }
		}

		[XmlIgnore]
		[Browsable(false)]
		public string SourceFile
		{
			get { return this.mSourceFile; }
			internal set { this.mSourceFile = value; }
		}

		[XmlAttribute("MODEL-VERSION")]
		public string MODEL_VERSION
		{
			get
			{
				return this.vMODEL_VERSION;
			}
			set
			{
				this.vMODEL_VERSION = value;
			}
		}

		[XmlElement("DIAG-LAYER-CONTAINER")]
		public DiagLayerContainer DIAG_LAYER_CONTAINER
		{
			get
			{
				return this.vDIAG_LAYER_CONTAINER;
			}
			set
			{
				this.vDIAG_LAYER_CONTAINER = value;
			}
		}

		[XmlElement("VEHICLE-INFO-SPEC")]
		public VehicleInfoSpec VEHICLE_INFO_SPEC
		{
			get
			{
				return this.vVEHICLE_INFO_SPEC;
			}
			set
			{
				this.vVEHICLE_INFO_SPEC = value;
			}
		}

		public Flash FLASH
		{
			get
			{
				return this.vFLASH;
			}
			set
			{
				this.vFLASH = value;
			}
		}

		[XmlElement("COMPARAM-SPEC")]
		public ComParamSpec COMPARAM_SPEC
		{
			get
			{
				return this.vCOMPARAM_SPEC;
			}
			set
			{
				this.vCOMPARAM_SPEC = value;
			}
		}
		
		[XmlElement("COMPARAM-SUBSET")]
		public ComParamSubset COMPARAM_SUBSET
		{
			get
			{
				return this.vCOMPARAM_SUBSET;
			}
			set
			{
				this.vCOMPARAM_SUBSET = value;
			}
		}

		// Falls back in three steps: the container's first protocol, then the first base variant
		// that has protocols, then the first ECU variant whose own or parent base variant lists a
		// protocol. It returns null if none is found.
		public Protocol PhysicalProtocol
		{
			get
			{
				if (DIAG_LAYER_CONTAINER == null)
					return null;
				if (DIAG_LAYER_CONTAINER.PROTOCOLS?.Count > 0)
					return DIAG_LAYER_CONTAINER.PROTOCOLS[0];
				else
				{
					if (DIAG_LAYER_CONTAINER.BASE_VARIANTS != null)
					{
						foreach (BaseVariant variant in DIAG_LAYER_CONTAINER.BASE_VARIANTS)
						{
							if (variant.Protocols?.Count > 0)
								return variant.Protocols[0];
						}
					}
					if (DIAG_LAYER_CONTAINER.ECU_VARIANTS != null)
					{
						foreach (EcuVariant variant in DIAG_LAYER_CONTAINER.ECU_VARIANTS)
						{
							// An ECU variant that is itself a BaseVariant uses its own protocols;
							// otherwise its Parent's protocols are used.
							if (((variant as BaseVariant) ?? variant.Parent)?.Protocols?.FirstOrDefault() is Protocol protocol)
								return protocol;
						}
					}
					return null;
				}
			}
		}


		[XmlIgnore]
		public IList<ODXRoot> ExternalReferences
		{
			get { return this.mExternalReferences; }
			set { this.mExternalReferences = value; }
		}

		[XmlIgnore]
		public IList<string> AvailableFiles
		{
			get { return this.mAvailableFiles; }
			set { this.mAvailableFiles = value; }
		}

		#endregion Properties

		#region Messages

		// Only Warning and Error raise the counters. Any other type, such as Debug, is stored and
		// forwarded without being counted.
		internal void AddMessage(ParserEventArgs e)
		{
			switch (e.Type)
			{
				case MessageType.Warning:
					CountWarnings++;
					break;
				case MessageType.Error:
					CountErrors++;
					break;
			}
			mParserEvents.Add(e);
			// Subscribers get the event synchronously, after it has been stored and counted.
			ParserMessage?.Invoke(this, e);
		}

		internal void RaiseFailedReference(object sender, IdRef idRef, MessageType level = MessageType.Warning)
		{
			// The message names the file without its folder or extension, for example "Engine" for
			// "C:\odx\Engine.odx".
			string odxName = Path.GetFileNameWithoutExtension(SourceFile);
			AddMessage(new ParserEventArgs(sender, level,
			               string.Format(Resources.strODXFailedReference, idRef.ID_REF, odxName)));

		}
		internal void RaiseFailedReference(object sender, SnRef idRef, MessageType level = MessageType.Warning)
		{
			string odxName = Path.GetFileNameWithoutExtension(SourceFile);
			AddMessage(new ParserEventArgs(sender, level,
			               string.Format(Resources.strODXFailedReference, idRef.SHORT_NAME, odxName)));

		}

		#endregion Messages

		#region ID management

		/// <summary>
		/// This function is used to initialize a new ID for objects, that are not part of the ODX-File yet, but that are about to be added.
		/// </summary>
		public void buildNewId(IId idInstance)
		{
			// The candidate is "_" followed by the low 32 bits of the current tick count. On a
			// collision the loop reads the clock again until it gets a key that is not yet in this
			// root's table.
			string id = "_" + ((uint)DateTime.Now.Ticks).ToString();
			while (this.mIdLookupOfAllInstances.ContainsKey(id))
			{
				id = "_" + ((uint)DateTime.Now.Ticks).ToString();
			}
			idInstance.ID = id;
			// The new object is registered right away, so a second call cannot hand out the same
			// ID.
			this.mIdLookupOfAllInstances[id] = idInstance;
		}

		public IId findId(string id)
		{
			// Searches only the roots in ExternalReferences, in list order, and returns the first
			// match.
			foreach (var odx in this.ExternalReferences)
			{
				if (odx.mIdLookupOfAllInstances.TryGetValue(id, out IId res))
				{
					return res;
				}
			}
			return null;
		}

		internal T GetInstanceByName<T>(IDictionary<string, T> lookupTable, SnRef modelReference, bool errorIfNotFound = true)
			where T : class
		{
			// A missing reference or an empty short name is treated as "no reference": it gives
			// null and raises no message.
			if (string.IsNullOrEmpty(modelReference?.SHORT_NAME))
				return null;
			if (!lookupTable.TryGetValue(modelReference.SHORT_NAME, out T destination))
			{
				if (errorIfNotFound)
					RaiseFailedReference(this, modelReference);
				return null;
			}
			return destination;
		}

		// Resolves an ID reference. An empty ID gives null silently, and a reference already
		// marked FailedToLoad only repeats the warning. Without a DOCREF the local table is used;
		// with one the search goes to other files.
		internal T getRefObject<T>(IdRef modelReference) where T : class, IId
		{
			if (string.IsNullOrEmpty(modelReference?.ID_REF))
				return null;
			if (modelReference.FailedToLoad)
			{
				RaiseFailedReference(this, modelReference);
				return null;
			}
				
			if (string.IsNullOrEmpty(modelReference.DOCREF))
			{
				if (!this.mIdLookupOfAllInstances.TryGetValue(modelReference.ID_REF, out IId idInstance))
				{
					// Marking the failure lets later calls skip the lookup and only report it
					// again.
					modelReference.FailedToLoad = true;
					RaiseFailedReference(this, modelReference);
					return null;
				}
				// If the object is found but is not of type T, the cast gives null and no message
				// is raised.
				return idInstance as T;
			}
			else
			{
				var inst = getExternalInstance<T>(modelReference);
				if (inst == null)
					RaiseFailedReference(this, modelReference);
				return inst;
			}
		}

		// Registers an extra key for an existing object. Any earlier entry under that key is
		// overwritten.
		internal void buildNewIdRef(string newIdRef, IId idInstance)
		{
			this.mIdLookupOfAllInstances[newIdRef] = idInstance;
		}

		/// <summary>
		/// Used to change an ID in the whole ODX.
		/// </summary>
		public void changeId(IId odxObjectToChangeId, string newIdRefValue)
		{
			// Checked first, so a clash changes nothing: the old ID stays registered and the
			// object keeps it.
			if (this.mIdLookupOfAllInstances.ContainsKey(newIdRefValue))
			{
				throw new System.ApplicationException("Id " + newIdRefValue + " is already existing, a different id value is required!");
			}

			string oldIdRef = odxObjectToChangeId.ID;

			this.mIdLookupOfAllInstances.Remove(oldIdRef);
			odxObjectToChangeId.ID = newIdRefValue;
			this.mIdLookupOfAllInstances.Add(newIdRefValue, odxObjectToChangeId);

			// Only references reachable from this root are rewritten. Roots in ExternalReferences
			// are not visited.
			correctIdRefs(oldIdRef, newIdRefValue, this);
		}
		// Selects properties worth walking into: not primitive, not an enum, not a string, and
		// with a fully uppercase name. So DIAG_LAYER_CONTAINER is followed, but PhysicalProtocol
		// and ExternalReferences are not.
		static bool isSpecProp(PropertyInfo pi)
		{
			return !pi.PropertyType.GetTypeInfo().IsPrimitive &&
				!pi.PropertyType.GetTypeInfo().IsEnum &&
				pi.PropertyType != typeof(string) &&
				pi.Name == pi.Name.ToUpper();
		}
		// Walks the object graph depth-first through the properties that isSpecProp selects. Every
		// IdRef on the way whose ID_REF equals oldId gets newId.
		void correctIdRefs(string oldId, string newId, object o)
		{
			if (o is IdRef)
				if (((IdRef)o).ID_REF == oldId)
					((IdRef)o).ID_REF = newId;

			PropertyInfo[] piSpecs = o.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);
			foreach(PropertyInfo pi in piSpecs)
			{
				if (isSpecProp(pi))
				{
					if (pi.PropertyType.GetInterface("IEnumerable") == null)
					{
						object obj = pi.GetValue(o, null);
						if (obj != null)
							correctIdRefs(oldId, newId, obj);
					}
					else
					{
						// The cast relies on covariance, so only collections of reference-type
						// elements are walked. If the elements are value types, such as a
						// dictionary's KeyValuePair entries, the cast gives null and the property
						// is skipped.
						System.Collections.Generic.IEnumerable<object> enumo = pi.GetValue(o, null)
							as System.Collections.Generic.IEnumerable<object>;
						if (enumo != null)
							foreach (object innero in enumo)
							{
								if (innero != null)
									correctIdRefs(oldId, newId, innero);
							}
					}
				}
			}
		}

		#endregion ID management

		#region External References

		// The loaded roots are checked in order. A root holding the ID returns it at once. A root
		// whose file name matches the DOCREF ends the search as failed, because the target file is
		// loaded and lacks the ID.
		private T getExternalInstance<T>(IdRef modelReference) where T : class, IId
		{
			foreach (ODXRoot foreignRoot in this.ExternalReferences)
			{
				if (foreignRoot.mIdLookupOfAllInstances.TryGetValue(modelReference.ID_REF, out IId idInstance))
					return idInstance as T;
				if (Path.GetFileNameWithoutExtension(foreignRoot.SourceFile)
					.Equals(modelReference.DOCREF, StringComparison.OrdinalIgnoreCase))
				{
					modelReference.FailedToLoad = true;
					return null;
				}
			}
			// No loaded root matched, so a candidate file for the reference is looked up in
			// AvailableFiles.
			string strODXFile = ODXFile.findFile(this.AvailableFiles, modelReference);

			if (strODXFile != null)
			{
				using (FileStream odxStream = new FileStream(strODXFile, FileMode.Open, FileAccess.Read))
				{
					ODXRoot odx = (ODXRoot)ODXFile.mXmlSerializer.Deserialize(odxStream);
					// Removing the path keeps a later reference from loading the same file a
					// second time.
					AvailableFiles.Remove(strODXFile);
					odx.SourceFile = strODXFile;
					odx.ExternalReferences = ExternalReferences;
					odx.AvailableFiles = AvailableFiles;
					// odx instances share all their lookup tables,
					// remote lookup dictionaries all point to the same instances as in local odx.
					odx.mLookupProtocols = this.mLookupProtocols;
					odx.mLookupSession = this.mLookupSession;
					odx.mLookupBaseVariants = this.mLookupBaseVariants;
					odx.mLookupDiagnosticServices = this.mLookupDiagnosticServices;
					odx.mLookupPaRams = this.mLookupPaRams;
					odx.mLookupRefSpNames = this.mLookupRefSpNames;
					odx.mLookupProtStack = this.mLookupProtStack;
					odx.ParserEvents = ParserEvents;
					// The new root is added before its initialization. This way, references inside
					// it can already resolve against every loaded root, including itself.
					ExternalReferences.Add(odx);

					odx.initlookup();

					// The search runs again, now including the new root. That root holds either
					// the ID or the file name that marks the reference as failed.
					return getExternalInstance<T>(modelReference);
				}
			}
			modelReference.FailedToLoad = true;
			return null;
		}

		#endregion External References
		
		#region Lookup

		// First-pass action: each object implementing IId is initialized against the given root.
		private void doNothingMethod(object odxChild, ODXRoot odx)
		{
			if (odxChild is IId asNamedId)
				asNamedId.initialize(odx);
		}

		// Second-pass action: objects that implement IODXRefBuilder build their references.
		private void refsSetup(object odxChild, ODXRoot odx)
		{
			if (odxChild is ODXInterfaces.IODXRefBuilder lookup)
				lookup.buildRefs(odx);
		}

		// Third-pass action: objects that implement IOdxResolvable resolve their data.
		private void initProgrammingSpec(object odxChild, ODXRoot odx)
		{
			if (odxChild is Internal.IOdxResolvable flashObject)
				flashObject.resolve(odx);
		}

		// Applies the action to the object itself first, then recurses into the properties
		// selected by isSpecProp, with the same rules as correctIdRefs.
		private void InitializeObjectModel(ODXInitDel del, object o, ODXRoot odx)
		{
			del(o, odx);

			PropertyInfo[] piSpecs = o.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);
			foreach(PropertyInfo pi in piSpecs)
			{
				if (isSpecProp(pi))
				{
					if (pi.PropertyType.GetInterface("IEnumerable") == null)
					{
						object propObj = pi.GetValue(o, null);
						if (propObj != null)
							InitializeObjectModel(del, propObj, odx);
					}
					else
					{
						System.Collections.Generic.IEnumerable<object> enumerable = pi.GetValue(o, null)
							as System.Collections.Generic.IEnumerable<object>;
						if (enumerable != null)
							foreach (object innero in enumerable)
							{
								if (innero != null)
									InitializeObjectModel(del, innero, odx);
							}
					}
				}
			}
		}

		internal void initlookup()
		{

			string odxName = Path.GetFileNameWithoutExtension(SourceFile);
			AddMessage(new ParserEventArgs(this, MessageType.Debug, string.Format(Resources.strODXInitStartMsg, odxName)));
			// Three complete passes over the whole tree. Every object has been through initialize
			// before any buildRefs runs, and every buildRefs has run before any resolve.
			InitializeObjectModel(new ODXInitDel(doNothingMethod), this, this);
			InitializeObjectModel(new ODXInitDel(refsSetup), this, this);
			InitializeObjectModel(new ODXInitDel(initProgrammingSpec), this, this);
			AddMessage(new ParserEventArgs(this, MessageType.Debug, string.Format(Resources.strODXInitEndMsg, odxName)));
		}

		#endregion Lookup

		#region Model Properties

		internal string GetDocumentationID()
		{
			// Takes the first non-null ID in this order: diagnostic layer container, vehicle info
			// spec, comparam spec, comparam subset.
			return DIAG_LAYER_CONTAINER?.ID ?? VEHICLE_INFO_SPEC?.ID ?? COMPARAM_SPEC?.ID ?? COMPARAM_SUBSET?.ID;
		}

		// Requires DIAG_LAYER_CONTAINER to be set. The company and the team member are added, each
		// with a new ID, only if Contains does not already find them. The modification goes into
		// the revision whose label equals revision, or into a new revision.
		public void addModification(Modification mod, string revision, string stateText, TeamMember tm, CompanyData company)
		{
			DiagLayerContainer dlc = this.DIAG_LAYER_CONTAINER;

			if (dlc.COMPANY_DATAS == null)
			{
				dlc.COMPANY_DATAS = new List<CompanyData>();
			}
			if (!dlc.COMPANY_DATAS.Contains(company))
			{
				buildNewId(company);
				dlc.COMPANY_DATAS.Add(company);
			}

			if (company.TEAM_MEMBERS == null)
			{
				company.TEAM_MEMBERS = new List<TeamMember>();
			}
			if (!company.TEAM_MEMBERS.Contains(tm))
			{
				buildNewId(tm);
				company.TEAM_MEMBERS.Add(tm);
			}

			if (dlc.ADMIN_DATA == null)
			{
				dlc.ADMIN_DATA = new AdminData();
            }
            if (dlc.ADMIN_DATA.DOC_REVISIONS == null)
			{
				dlc.ADMIN_DATA.DOC_REVISIONS = new List<DocRevision>();
            }
			DocRevision docRev = null;
			foreach (DocRevision dr in dlc.ADMIN_DATA.DOC_REVISIONS)
			{
				if (dr.REVISION_LABEL == revision)
				{
					docRev = dr;
					break;
				}
			}
			bool addNew = false;
			if (docRev == null)
			{
				docRev = new DocRevision(revision, tm, stateText);
				addNew = true;
			}

			// MODIFICATIONS is an array, so it is copied to a list, extended by one entry and
			// stored back as a new array.
			List<Modification> modsList = docRev.MODIFICATIONS != null ? new List<Modification>(docRev.MODIFICATIONS) : new List<Modification>();
			modsList.Add(mod);
			docRev.MODIFICATIONS = modsList.ToArray();

			// A new revision is appended only after its modification has been set, and only when
			// no revision with that label existed.
			if (addNew)
				dlc.ADMIN_DATA.DOC_REVISIONS.Add(docRev);
		}

		#endregion Model Properties

		#region Diagnostics

		/// <summary>
		/// Gets diagnostic variants in an odx file.
		/// </summary>
		public EcuVariant[] getVariants(bool includeBaseVariants = false)
		{
			// Base variants come first, then ECU variants. This order decides which variant wins
			// in getDTC and getService.
			List<EcuVariant> variants = new List<EcuVariant>();
			if (this.DIAG_LAYER_CONTAINER.BASE_VARIANTS != null)
			{
				foreach (BaseVariant baseVar in this.DIAG_LAYER_CONTAINER.BASE_VARIANTS)
				{
					variants.Add(baseVar);
				}
			}
			if (this.DIAG_LAYER_CONTAINER.ECU_VARIANTS != null)
			{
				foreach (EcuVariant ecuVar in this.DIAG_LAYER_CONTAINER.ECU_VARIANTS)
				{
					variants.Add(ecuVar);
				}
			}
			return variants.ToArray();
		}

		// Matches on SHORT_NAME exactly. A base variant wins over an ECU variant with the same
		// name.
		public EcuVariant getVariant(string variantName)
		{
			if (this.DIAG_LAYER_CONTAINER.BASE_VARIANTS != null)
			{
				foreach (BaseVariant baseVar in this.DIAG_LAYER_CONTAINER.BASE_VARIANTS)
				{
					if (baseVar.SHORT_NAME == variantName)
					{
						return baseVar;
					}
				}
			}
			if (this.DIAG_LAYER_CONTAINER.ECU_VARIANTS != null)
			{
				foreach (EcuVariant ecuVar in this.DIAG_LAYER_CONTAINER.ECU_VARIANTS)
				{
					if (ecuVar.SHORT_NAME == variantName)
					{
						return ecuVar;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// The method returns Dtc by its code, it is not required to specify a variant (usually shared by all).
		/// In case no variant was specified it returns the first instance found in any variant.
		/// </summary>
		public Dtc getDTC(int troubleCode, string variantName = null)
		{
			EcuVariant[] variants = getVariants();
			foreach (EcuVariant ecuVar in variants)
			{
				if (!string.IsNullOrEmpty(variantName) && variantName != ecuVar.SHORT_NAME)
					continue;

				// Relies on every searched variant having a DiagDataDictionarySpec with DtcDops.
				foreach(DtcDop dtcDop in ecuVar.DiagDataDictionarySpec.DtcDops)
				{
					if (dtcDop.Dtcs.TryGetValue(troubleCode, out Dtc dtc))
						return dtc;
				}
			}
			return null;
		}

		/// <summary>
		/// Gets all diagnostic trouble codes, it is not required to specify a variant (usually shared by all).
		/// </summary>
		public IDictionary<int, Dtc> getDTCs(string variantName = null)
		{
			IDictionary<int, Dtc> dtcs =  new Dictionary<int, Dtc>();
			EcuVariant[] variants = getVariants();
			foreach (EcuVariant ecuVar in variants)
			{
				if (!string.IsNullOrEmpty(variantName) && variantName != ecuVar.SHORT_NAME)
					continue;

				foreach(DtcDop dtcDop in ecuVar.DiagDataDictionarySpec.DtcDops)
				{
					foreach(Dtc dtc in dtcDop.Dtcs.Values)
					{
						// Indexed assignment: if a code appears in several variants, the entry
						// found last is kept. Since ECU variants come after base variants, an ECU
						// variant's entry replaces the base one.
						dtcs[dtc.TROUBLE_CODE] = dtc;
					}
				}
			}
			return dtcs;
		}

		/// <summary>
		/// Gets the negative response codes.
		/// </summary>
		public IDictionary<byte, string> getNegResCodes(string variantName = null)
		{
			IDictionary<byte, string> negResCodes = new Dictionary<byte, string>();
			EcuVariant[] variants = this.getVariants();
			foreach (EcuVariant ecuVar in variants)
			{
				if (!string.IsNullOrEmpty(variantName) && variantName != ecuVar.SHORT_NAME)
					continue;

                // Order of filling: the parent's global responses, then the variant's own global
                // responses if it is a base variant, then its specific ones. A later entry for the
                // same code overwrites an earlier one.
                getNegResCodes(negResCodes, ecuVar?.Parent?.GLOBAL_NEG_RESPONSES);
                getNegResCodes(negResCodes, (ecuVar as BaseVariant)?.GLOBAL_NEG_RESPONSES);
                getNegResCodes(negResCodes, ecuVar.NEG_RESPONSES);
			}
			return negResCodes;
		}

		// Collects the text table entries of each value parameter whose DOP is a DataObjectProp
		// with a text table. The same dictionary is filled and returned.
		IDictionary<byte, string> getNegResCodes(IDictionary<byte, string> negResCodes, List<ParamContainer> neg_responses)
		{
			if (neg_responses == null)
				return negResCodes;
			foreach (ParamContainer global_neg_responses in neg_responses)
			{
				foreach (var param in global_neg_responses.PARAMS)
				{
					ParValue vParam = param as ParValue;
					DataObjectProp vDop = vParam?.DopRef as DataObjectProp;
					if (vParam != null && vDop != null && vDop.COMPU_METHOD.TextTable != null)
					{
						foreach (KeyValuePair<long, string> kvp in vDop.COMPU_METHOD.TextTable)
							negResCodes[(byte)kvp.Key] = kvp.Value;
					}
				}
			}
			return negResCodes;
		}

		public DiagService getService(byte serviceId, ushort identifier, string variantName = null) 
		{
			// 0xFF stands for "no subfunction", and the identifier narrows the match.
			return getService(serviceId, variantName, 0xFF, identifier);
		}

		public DiagService getService(byte serviceId, string variantName = null, byte subfunction = 0xFF, ushort identifier = 0xFFFF, bool filterNoResponse = true)
		{
			EcuVariant[] variants = getVariants();
			foreach (EcuVariant ecuVar in variants)
			{
				if (!string.IsNullOrEmpty(variantName) && variantName != ecuVar.SHORT_NAME)
					continue;

				// The subfunction must equal the requested one. If filterNoResponse is true and
				// the subfunction is not 0xFF, bit 0x80 must be clear. So asking for 0x81 with the
				// filter on matches nothing, while 0xFF always passes.
				IEnumerable<DiagService> services = ecuVar.DiagServices.Where(x => x.SID == serviceId && x.Subfunction == subfunction && (x.Subfunction == 0xFF || (!filterNoResponse || (x.Subfunction & 0x80) == 0)));
				if (services.Any())
				{
					// With an identifier given, a variant without a service carrying that
					// identifier is passed over, and the search moves on. Without an identifier,
					// the first matching service of the first matching variant is returned.
					if (identifier != 0xFFFF)
					{
						DiagService s = services.Where(x => x.Identifiers.FirstOrDefault(y => y.Identifier == identifier) != null).FirstOrDefault();
						if (s != null)
							return s;
					}
					else
						return services.First();
				}
			}
			return null;
		}

		public DiagService[] getServices(byte serviceId, string variantName= null, bool filterNoResponse = true)
		{
			List<DiagService> services = new List<DiagService>();
			EcuVariant[] variants = this.getVariants();
			foreach (EcuVariant ecuVar in variants)
			{
				if (!string.IsNullOrEmpty(variantName) && variantName != ecuVar.SHORT_NAME)
					continue;

				foreach (DiagService ds in ecuVar.DiagServices)
				{
					if (ds.SID == serviceId)
					{
						// Same bit rule as getService, but every subfunction of the SID is
						// collected. The result runs across all matching variants in the order of
						// getVariants.
						if (!filterNoResponse || ds.Subfunction == 0xFF || (ds.Subfunction & 0x80) <= 0)
							services.Add(ds);
					}
				}
			}
			return services.ToArray();
		}

		public List<DiagService> getSecurityAccessRequests(string variantName= null)
		{
			// Uses service ID 0x27, with services whose subfunction has bit 0x80 set filtered out.
			List<DiagService> services = new List<DiagService>(getServices(0x27, variantName));
			services.Sort((x, y) => { return x.Subfunction.CompareTo(y.Subfunction); });
			// After sorting, each iteration removes the entry just after index s, so the entries
			// at sorted positions 0, 2, 4 and so on remain. For example, subfunctions 1, 2, 3, 4
			// end up as 1 and 3.
			for (int s = 0; s < services.Count - 1; s++)
			{
				services.RemoveAt(s + 1);
			}
			return services;
		}

		#endregion Diagnostics

		public override string ToString()
		{
			return "ODX Root";
		}
	}
}
