/*
 * Gathers the data-dictionary entries of several ODX layers into one set of flat lists.
 * XmlSerializer fills DiagDataDictionarySpec from one element, and any list missing from the XML
 * stays null. DiagDataDictSpec owns lists that are always allocated and grows them through two Add
 * overloads: one takes a deserialized element, the other takes another aggregate.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    /// <summary>
    /// The lists are readonly and created in the constructor, so they are never null. Merging
    /// appends without deduplication, so adding the same source twice stores each entry twice.
    /// </summary>
    public sealed class DiagDataDictSpec
	{
		public readonly List<DtcDop> DtcDops;
		public readonly List<EnvDataDesc> EnvDataDescs;
		public readonly List<DataObjectProp> DataObjectProps;
		public readonly List<Structure> Structures;
		public readonly List<StaticField> StaticFields;
		public readonly List<EndOfPDUField> EndOfPDUFields;
		public readonly List<Mux> Muxs;
		public readonly List<DynamicLengthField> DynamicLengthFields;
		public readonly List<Table> Tables;
		public readonly UnitSpecs UnitSpec;

		/// <summary>
		/// A deserialized element may have any list set to null, so a null element or a null list
		/// is skipped rather than reported.
		/// </summary>
		internal void Add(DiagDataDictionarySpec e)
		{
			if (e == null)
				return;

			if (e.DTC_DOPS != null)
				DtcDops.AddRange(e.DTC_DOPS);

			if (e.ENV_DATA_DESCS != null)
				EnvDataDescs.AddRange(e.ENV_DATA_DESCS);

			if (e.DATA_OBJECT_PROPS != null)
				DataObjectProps.AddRange(e.DATA_OBJECT_PROPS);

			if (e.STRUCTURES != null)
				Structures.AddRange(e.STRUCTURES);

			if (e.STATIC_FIELDS != null)
				StaticFields.AddRange(e.STATIC_FIELDS);

			if (e.END_OF_PDU_FIELDS != null)
				EndOfPDUFields.AddRange(e.END_OF_PDU_FIELDS);

			if (e.MUXS != null)
				Muxs.AddRange(e.MUXS);

			if (e.DYNAMIC_LENGTH_FIELDS != null)
				DynamicLengthFields.AddRange(e.DYNAMIC_LENGTH_FIELDS);

			if (e.TABLES != null)
				Tables.AddRange(e.TABLES);

			// Unit data sits one level deeper, so UNIT_SPEC and each of its two lists are checked
			// separately.
			if (e.UNIT_SPEC != null)
			{
				if (e.UNIT_SPEC.UNITS != null)
					UnitSpec.Units.AddRange(e.UNIT_SPEC.UNITS);

				if (e.UNIT_SPEC.PHYSICAL_DIMENSIONS != null)
					UnitSpec.PhysicalDimensions.AddRange(e.UNIT_SPEC.PHYSICAL_DIMENSIONS);
			}
		}

		/// <summary>
		/// Needs a non-null e but does not check its lists. They are readonly and allocated by the
		/// constructor of any DiagDataDictSpec.
		/// </summary>
		internal void Add(DiagDataDictSpec e)
		{
			DtcDops.AddRange(e.DtcDops);
			EnvDataDescs.AddRange(e.EnvDataDescs);
			DataObjectProps.AddRange(e.DataObjectProps);
			Structures.AddRange(e.Structures);
			StaticFields.AddRange(e.StaticFields);
			EndOfPDUFields.AddRange(e.EndOfPDUFields);
			Muxs.AddRange(e.Muxs);
			DynamicLengthFields.AddRange(e.DynamicLengthFields);
			Tables.AddRange(e.Tables);
			UnitSpec.Units.AddRange(e.UnitSpec.Units);
			UnitSpec.PhysicalDimensions.AddRange(e.UnitSpec.PhysicalDimensions);
		}

		public DiagDataDictSpec()
		{
			DtcDops = new List<DtcDop>();
			EnvDataDescs = new List<EnvDataDesc>();
			DataObjectProps = new List<DataObjectProp>();
			Structures = new List<Structure>();
			StaticFields = new List<StaticField>();
			EndOfPDUFields = new List<EndOfPDUField>();
			Muxs = new List<Mux>();
			DynamicLengthFields = new List<DynamicLengthField>();
			Tables = new List<Table>();
			UnitSpec = new UnitSpecs();
		}
	}

	public sealed class DiagDataDictionarySpec
	{
        [XmlArray("DTC-DOPS"), XmlArrayItem("DTC-DOP")]
		public List<DtcDop> DTC_DOPS { get; set; }

        [XmlArray("ENV-DATA-DESCS"), XmlArrayItem("ENV-DATA-DESC")]
		public List<EnvDataDesc> ENV_DATA_DESCS { get; set; }

        [XmlArray("ENV-DATAS"), XmlArrayItem("ENV-DATA")]
		public List<EnvDataParamContainer> ENV_DATAS { get; set; }

        [XmlArray("DATA-OBJECT-PROPS"), XmlArrayItem("DATA-OBJECT-PROP")]
		public List<DataObjectProp> DATA_OBJECT_PROPS { get; set; }

		/// <summary>
		/// With only XmlArrayItem given, XmlSerializer uses the property name as the wrapper
		/// element, so the tag is exactly STRUCTURES (likewise MUXS and TABLES).
		/// </summary>
		[XmlArrayItem("STRUCTURE")]
		public List<Structure> STRUCTURES { get; set; }

        [XmlArray("STATIC-FIELDS"), XmlArrayItem("STATIC-FIELD")]
		public List<StaticField> STATIC_FIELDS { get; set; }

        [XmlArray("END-OF-PDU-FIELDS"), XmlArrayItem("END-OF-PDU-FIELD")]
		public List<EndOfPDUField> END_OF_PDU_FIELDS { get; set; }

		[XmlArrayItem("MUX")]
		public List<Mux> MUXS { get; set; }

        [XmlArray("DYNAMIC-LENGTH-FIELDS"), XmlArrayItem("DYNAMIC-LENGTH-FIELD")]
		public List<DynamicLengthField> DYNAMIC_LENGTH_FIELDS { get; set; }

		[XmlElement("UNIT-SPEC")]
		public UnitSpec UNIT_SPEC { get; set; }

		[XmlArrayItem("TABLE")]
		public List<Table> TABLES { get; set; }
	}
}
