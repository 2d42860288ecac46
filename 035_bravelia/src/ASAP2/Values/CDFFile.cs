/*
 * Writes calibration values to the ASAM CDF XML format and reads them back into characteristic
 * values. When saving, the two module-based overloads read an ICharValue from the data file for
 * each characteristic. They then hand the list to the third overload, which builds an MSRSW object
 * tree with one SW-INSTANCE per characteristic, holding value and axis containers. That overload
 * serializes the tree through the shared XmlSerializer. When opening, the file is deserialized and
 * each instance is matched to a characteristic by short name. Text entries are turned back into
 * raw numbers, flat lists are reshaped into arrays and axes are filled in. Instances that cannot
 * be placed are recorded in SkippedValues with an error type.
 */
using bravelia.ASAP2.Values.CDF;
using bravelia.Helpers;
using bravelia.Logging;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace bravelia.ASAP2.Values
{
	/// <summary>
	/// Data converation CDF file format
	/// </summary>
	/// <seealso cref="DataConservation" />
	public sealed class CDFFile : DataConservation
	{
		/// <summary>
		/// Built once for the MSRSW root type and shared by the save path and fromStream.
		/// </summary>
		private static readonly XmlSerializer _xmlSerializer = new XmlSerializer(typeof(MSRSW));
		private static readonly ILog _log = LogManager.GetLogger(typeof(CDFFile));

		/// <summary>
		/// Save file as data conservation
		/// </summary>
		/// <param name="dataFile">Source data file</param>
		public static int save(string a2LSource, IDataFile dataFile, A2LMODULE module, string path, string description,
			bool addParameterDesc)
		{
			// Takes every characteristic of the owning project, so this overload exports the whole
			// dictionary.
			var chars = module.getParent<A2LPROJECT>().CharDict;
			var values = new List<ICharValue>(chars.Count);
			foreach (var characteristic in chars.Values)
			{
				values.Add(CharacteristicValue.createValue(dataFile, characteristic));
			}
			// Functions are always passed here, so the output gets the feature collection and
			// per-instance feature references. This overload passes the description on without
			// addEPKMsg.
			var functions = ((A2LPROJECT)module.Parent).FuncDict.Values.Cast<A2LFUNCTION>();
			return save(path, description, a2LSource, dataFile.SourceFilename, values, functions, addParameterDesc);
		}

		/// <summary>
		/// Save file as data conservation
		/// </summary>
		/// <param name="dataFile">Source data file</param>
		public static int save(string a2LSource, IDataFile dataFile, A2LMODULE module, string path, string description,
			IEnumerable<A2LCHARACTERISTIC> characteristics, bool exportFunctions, bool addParameterDesc)
		{
			// Count() enumerates the sequence once to size the list, and the loop enumerates it a
			// second time.
			var values = new List<ICharValue>(characteristics.Count());
			foreach (var characteristic in characteristics)
			{
				values.Add(CharacteristicValue.createValue(dataFile, characteristic));
			}
			// Passing null for functions leaves out both the SW-CS-COLLECTION list and every
			// SWFEATUREREF in the writer below.
			var functions = exportFunctions ? ((A2LPROJECT)module.Parent).FuncDict.Values.Cast<A2LFUNCTION>() : null;
			description = addEPKMsg(module, description);
			return save(path, description, a2LSource, dataFile.SourceFilename, values, functions, addParameterDesc);
		}

		/// <summary> Save file as data conservation </summary>
		public static int save(string path, string description, string a2LSource, string dataSource,
			IList<ICharValue> values, IEnumerable<A2LFUNCTION> functions, bool addParameterDesc)
		{
			// Any exception, such as an I/O or serialization failure, makes the result -1. On
			// success the result is the number of values passed in, including those skipped below
			// for NaN data or for not being an A2LCHARACTERISTIC.
			try
			{
				var msrsw = new MSRSW("CDF", Extensions.AppName, Extensions.AppVersion?.ToString(), description);
				SWINSTANCESPEC specs = default;
				List<SWCSCOLLECTION> systemFunctions = null;
				if (functions != null)
				{
					systemFunctions = new List<SWCSCOLLECTION>();
					foreach (var function in functions)
					{
						systemFunctions.Add(new SWCSCOLLECTION("FEATURE", function.Name));
					}
				}
				var instances = new List<SWINSTANCE>();
				SWINSTANCE instance = null;
				// Only values whose characteristic is an A2LCHARACTERISTIC produce an instance;
				// other values are passed over.
				foreach (var value in values)
				{
					var characteristic = value.Characteristic;
					if (characteristic is A2LCHARACTERISTIC c)
					{
						var cont = new SWVALUECONT();
						if (!string.IsNullOrEmpty(value.Unit))
						{
							cont.UNITDISPLAYNAME = value.Unit;
						}
						instance = new SWINSTANCE(characteristic.Name, value.CharType.ToString(), cont);
						if (addParameterDesc && !string.IsNullOrEmpty(characteristic.Description))
						{
							instance.LONGNAME = characteristic.Description;
						}
						if (functions != null)
						{
							var function = characteristic.getDefCharacteristicFunction();
							if (function != null)
							{
								instance.SWFEATUREREF = function.Name;
							}
						}
						// Read here so the axis containers can be written after the value switch,
						// one per descriptor and in descriptor order.
						var axisDescs = c.getNodeList<A2LAXIS_DESCR>(false);
						switch (value.CharType)
						{
							case CHAR_TYPE.VALUE:
								// A NaN scalar skips the characteristic entirely; the continue
								// also skips the axis and instances.Add steps.
								if (value.Value is double dv && double.IsNaN(dv))
								{
									continue;
								}
								// With a verbal table conversion the value is written as its text,
								// otherwise as the number itself.
								if (characteristic.RefCompuMethod.ConversionType == CONVERSION_TYPE.TAB_VERB)
								{
									cont.Vs = new object[] { characteristic.toStringValue((double)value.Value) };
								}
								else
								{
									cont.Vs = new object[] { value.Value };
								}
								break;
							case CHAR_TYPE.ASCII:
								cont.SWARRAYSIZE = new[] { c.getNumberOfElements() };
								cont.Vs = new[] { stripText((string)value.Value) };
								break;
							case CHAR_TYPE.VAL_BLK:
								// Only the first element is tested for NaN. The element count
								// comes from the characteristic, so the array must hold at least
								// that many entries.
								if (value.Value is double[] dvs && double.IsNaN(dvs[0]))
								{
									continue;
								}
								var count = c.getNumberOfElements();
								cont.SWARRAYSIZE = new[] { count };
								var vl = new object[count];
								for (int i = 0; i < count; i++)
								{
									var val = ((double[])value.Value)[i];
									vl[i] = getPhysOrRawValue(val, characteristic.RefCompuMethod.ConversionType, ref characteristic);
								}
								cont.Vs = vl;
								break;
							case CHAR_TYPE.CURVE:
								if (value.Value is double[] dvs2 && double.IsNaN(dvs2[0]))
								{
									continue;
								}
								var a = (double[])value.Value;
								vl = new object[a.Length];
								for (int i = 0; i < a.Length; i++)
								{
									var val = a[i];
									vl[i] = getPhysOrRawValue(val, characteristic.RefCompuMethod.ConversionType, ref characteristic);
								}
								cont.Vs = vl;
								break;
							case CHAR_TYPE.MAP:
								if (value.Value is double[,] dvs3 && double.IsNaN(dvs3[0, 0]))
								{
									continue;
								}
								var m = (double[,])value.Value;
								var vlm = new List<VG>();
								// Writes the map one column at a time. Each VG is labelled with
								// the Y axis value and holds that column's X-direction entries, so
								// a 3x2 map becomes 2 groups of 3 entries.
								for (int c2 = 0; c2 < m.GetLength(1); c2++)
								{
									vl = new object[m.GetLength(0)];
									for (int r = 0; r < vl.Length; r++)
									{
										var val = m[r, c2];
										vl[r] = getPhysOrRawValue(val, characteristic.RefCompuMethod.ConversionType, ref characteristic);
									}
									vlm.Add(new VG(value.AxisValue[1][c2].ToString(), vl));
								}
								cont.Vs = vlm.ToArray();
								break;
							case CHAR_TYPE.CUBOID:
								if (value.Value is double[,,] dvs4 && double.IsNaN(dvs4[0, 0, 0]))
								{
									continue;
								}
								var m3 = (double[,,])value.Value;
								var vm3 = new List<VG>();
								// Each Z layer becomes a group labelled with its index (0, 1,
								// ...), and inside it one group per Y column as for a map.
								for (int l = 0; l < m3.GetLength(2); l++)
								{
									vlm = new List<VG>();
									for (int c2 = 0; c2 < m3.GetLength(1); c2++)
									{
										vl = new object[m3.GetLength(0)];
										for (int r = 0; r < vl.Length; r++)
										{
											var val = m3[r, c2, l];
											vl[r] = getPhysOrRawValue(val, characteristic.RefCompuMethod.ConversionType, ref characteristic);
										}
										vlm.Add(new VG(value.AxisValue[1][c2].ToString(), vl));
									}
									vm3.Add(new VG(l.ToString(), vlm.ToArray()));
								}
								cont.Vs = vm3.ToArray();
								break;
						}
						// One SW-AXIS-CONT per descriptor, with its category taken from the axis
						// type.
						if (axisDescs.Count > 0)
						{
							var conts = new SWAXISCONT[axisDescs.Count];
							for (int i = 0; i < axisDescs.Count; i++)
							{
								var axisDesc = axisDescs[i];
								conts[i] = new SWAXISCONT
								{
									CATEGORY = axisDesc.AxisType.ToString(),
								};
								SWAXISCONT cont_2 = conts[i];
								var c1 = axisDesc.RefCompuMethod;
								var axis = value.AxisValue[i];
								var adl = new object[axis.Length];
								for (int j = 0; j < axis.Length; j++)
								{
									// For verbal table axes the text comes from toSingleValue,
									// with j placed at the current axis's position. The other
									// positions are -1, or 0 for the third; for example, axis 1
									// entry 4 asks for (-1, 4, 0).
									adl[j] = c1.ConversionType == CONVERSION_TYPE.TAB_VERB ? value.toSingleValue(i == 0 ? j : -1, i == 1 ? j : -1, i == 2 ? j : 0) : (object)axis[j];
								}
								if (!string.IsNullOrEmpty(value.UnitAxis[i]))
								{
									cont_2.UNITDISPLAYNAME = value.UnitAxis[i];
								}
								cont_2.Vs = adl;
							}
							instance.SWAXISCONTS = conts.ToArray();
						}
						instances.Add(instance);
					}
				}
				var tree_origin = new SWINSTANCETREEORIGIN(a2LSource, dataSource);
				// The tree name and the second argument are fixed strings. The origin records the
				// A2L and data file names.
				var tree = new SWINSTANCETREE("sepp", "NO_VCD", tree_origin, systemFunctions, instances);
				specs.SWINSTANCETREEs = new List<SWINSTANCETREE>(new[] { tree });
				var system = new SWSYSTEM(specs);
				msrsw.SWSYSTEMS = new List<SWSYSTEM>(new[] { system });
				// Creates or overwrites the file at path and writes it as UTF-8, indented with one
				// tab per level.
				using (XmlTextWriter writer = new XmlTextWriter(path, Encoding.UTF8))
				{
					writer.Formatting = Formatting.Indented;
					writer.IndentChar = '\t';
					writer.Indentation = 1;
					var ns = new XmlSerializerNamespaces();
					// An empty prefix and namespace keep the serializer from adding its default
					// xsi/xsd namespace declarations to the root element.
					ns.Add("", "");
					writer.WriteStartDocument();
					// Emits the CDF 2.1 DOCTYPE. On reading, fromStream ignores this declaration.
					writer.WriteDocType("MSRSW", "-//ASAM//DTD CALIBRATION DATA FORMAT:V2.1:LAI:IAI:XML//EN",
						"cdf_v2.1.0.sl.dtd", null);
					_xmlSerializer.Serialize(writer, msrsw, ns);
				}
				return values.Count;
			}
			catch
			{
				return -1;
			}
		}

		/// <summary>
		/// Open file
		/// </summary>
		/// <param name="path">       Path </param>
		/// <returns>DataConservation</returns>
		public static DataConservation open(string path, A2LMODULE module)
		{
			// FileShare.Read lets other readers open the file at the same time. The stream is
			// disposed after parsing.
			using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
			{
				return open(stream, module);
			}
		}

		/// <summary>
		/// Open stream
		/// </summary>
		/// <param name="stream">       Stream </param>
		/// <returns>DataConservation</returns>
		public static DataConservation open(Stream stream, A2LMODULE module)
		{
			// This object is returned even after a fatal exception, holding whatever was collected
			// up to that point.
			var conversation = new CDFFile();
			try
			{
				var msrsw = fromStream(stream);
				// Returns null rather than an empty result when the document produced no root.
				if (msrsw == null)
				{
					return null;
				}
				var values = msrsw.GetInstances();
				var characteristicDict = module.getParent<A2LPROJECT>().CharDict;
				ICharValue value = null;
				// Walks the instances from last to first, so Values and SkippedValues come out in
				// reverse document order.
				for (int i = values.Count - 1; i >= 0; i--)
				{
					var instance = values[i];
					// An instance without a value container, or with an empty value list, is
					// recorded as a format error.
					if (instance.SWVALUECONT == null || instance.SWVALUECONT.Vs?.Length == 0)
					{
						conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME, ErrorType.Format));
						continue;
					}
					// Instances are matched to characteristics by exact short name; unknown names
					// are recorded as NotFound.
					if (!characteristicDict.TryGetValue(instance.SHORTNAME, out var characteristic))
					{
						conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME, ErrorType.NotFound));
						continue;
					}
					// Yields the axis descriptors for the characteristic. count gets one slot per
					// descriptor and stays null when there are none.
					getAxisInfoFromRecordLayout(characteristic, out var axisDescs, out var axisDescStds);
					try
					{
						// For text entries getRawValue tries the verbal table first and the range
						// table second.
						var compuTab = characteristic.RefCompuMethod.RefCompuTab as A2LCOMPU_VTAB;
						var compuRangeTab = characteristic.RefCompuMethod.RefCompuTab as A2LCOMPU_VTAB_RANGE;
						int[] count = axisDescs != null ? new int[axisDescs.Length] : null;
						int cntIndex = 0;
						// Characteristics that are not A2LCHARACTERISTIC, such as axis point
						// lists, are read as value blocks.
						var charType = (characteristic as A2LCHARACTERISTIC)?.CharType ?? CHAR_TYPE.VAL_BLK;
						switch (charType)
						{
							case CHAR_TYPE.VALUE:
								{
									value = new SingleValue(characteristic);
									value.Value = getRawValue(instance.SWVALUECONT.Vs[0], compuTab, compuRangeTab);
									break;
								}
							case CHAR_TYPE.ASCII:
								{
									value = new ASCIIValue(characteristic);
									value.Value = (string)instance.SWVALUECONT.Vs[0];
									break;
								}
							case CHAR_TYPE.VAL_BLK:
								{
									value = new ValBlkValue(characteristic);
									var values2 = new List<double>();
									setRawValues(instance.SWVALUECONT.Vs, compuTab, compuRangeTab, values2);
									// The upper bound is MaxAxisPoints for axis points, otherwise
									// the element count. It is doubled when the record layout has
									// NoRescaleX, so 8 becomes 16. Extra entries are dropped.
									var maxLength = (characteristic as A2LAXIS_PTS)?.MaxAxisPoints ?? ((A2LCHARACTERISTIC)characteristic).getNumberOfElements();
									if (characteristic.RefRecordLayout?.NoRescaleX != null)
									{
										maxLength *= 2;
									}
									setValueDimension(values2, value, maxLength);
									break;
								}
							case CHAR_TYPE.CURVE:
								{
									// The X count is derived from the number of file entries. A
									// result of 0 rejects the curve before any value is built.
									if (0 == (count[cntIndex] = getNoOfValuesToCopy(axisDescs, axisDescStds, cntIndex,
										instance.SWVALUECONT.Vs.Length)))
									{
										conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME,
											ErrorType.XAxisInvalid));
										continue;
									}
									value = new CurveValue(characteristic);
									var values2 = new List<double>();
									setRawValues(instance.SWVALUECONT.Vs, compuTab, compuRangeTab, values2);
									setValueDimension(values2, value, values2.Count);
									value.Value = values2.ToArray();
									break;
								}
							case CHAR_TYPE.MAP:
								{
									// The number of entries in the first group gives X and the
									// number of groups gives Y, the same layout save writes.
									if (0 == (count[cntIndex] = getNoOfValuesToCopy(axisDescs, axisDescStds, cntIndex,
										(instance.SWVALUECONT.Vs[0] as VG)?.Vs.Length ?? 0)))
									{
										conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME,
											ErrorType.XAxisInvalid));
										continue;
									}
									cntIndex++;
									if (0 == (count[cntIndex] =
										getNoOfValuesToCopy(axisDescs, axisDescStds, cntIndex, instance.SWVALUECONT.Vs?.Length ?? 0)))
									{
										conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME,
											ErrorType.YAxisInvalid));
										continue;
									}
									value = new MapValue(characteristic);
									var values2 = new List<double>();
									setRawValues(instance.SWVALUECONT.Vs, compuTab, compuRangeTab, values2);
									setMapMultiValueDimension(values2, value, count);
									break;
								}
							case CHAR_TYPE.CUBOID:
								{
									// The X count comes from the innermost group, Y from the
									// number of groups in the first layer, and Z from the number
									// of layers.
									if (0 == (count[cntIndex] = getNoOfValuesToCopy(axisDescs, axisDescStds, cntIndex,
										((instance.SWVALUECONT.Vs[0] as VG).Vs[0] as VG).Vs?.Length ?? 0)))
									{
										conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME,
											ErrorType.XAxisInvalid));
										continue;
									}
									cntIndex++;
									if (0 == (count[cntIndex] = getNoOfValuesToCopy(axisDescs, axisDescStds, cntIndex,
										(instance.SWVALUECONT.Vs[0] as VG)?.Vs.Length ?? 0)))
									{
										conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME,
											ErrorType.YAxisInvalid));
										continue;
									}
									cntIndex++;
									if (0 == (count[cntIndex] =
											getNoOfValuesToCopy(axisDescs, axisDescStds, cntIndex, instance.SWVALUECONT.Vs?.Length ?? 0)))
									{
										conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME,
											ErrorType.ZAxisInvalid));
										continue;
									}
									value = new CuboidValue(characteristic);
									var values2 = new List<double>();
									setRawValues(instance.SWVALUECONT.Vs, compuTab, compuRangeTab, values2);
									setMapMultiValueDimension(values2, value, count);
									break;
								}
							default:
								conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME, ErrorType.NotSupported));
								continue;
						}
						// -1 means every axis was set. Otherwise the failing axis index is added
						// to XAxisInvalid to pick the error type.
						var axisIndex = setAxisValues(values, axisDescs, count, instance.SWAXISCONTS, value);
						if (-1 != axisIndex)
						{
							conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME, ErrorType.XAxisInvalid + axisIndex));
							continue;
						}
						conversation.Values.Add(value);
					}
					catch
					{
						conversation.SkippedValues.Add(new Tuple<string, ErrorType>(instance.SHORTNAME, ErrorType.Format));
					}
				}
			}
			catch (Exception ex)
			{
				// Failures outside the per-instance handling, such as deserialization errors, are
				// logged and do not propagate.
				_log.Fatal(ex);
			}
			return conversation;
		}

		/// <summary>
		/// Flattens nested VG groups depth-first in document order. For example, groups [1,2,3] and
		/// [4,5,6] append 1..6, each entry passing through getRawValue.
		/// </summary>
		private static void setRawValues(object[] array, A2LCOMPU_VTAB compuTab, A2LCOMPU_VTAB_RANGE compuRangeTab, IList<double> list)
		{
			if (array == null)
			{
				return;
			}
			for (int i = 0; i < array.Length; i++)
			{
				var obj = array[i];
				if (obj is VG vg)
				{
					setRawValues(vg.Vs, compuTab, compuRangeTab, list);
					continue;
				}
				list.Add(getRawValue(obj, compuTab, compuRangeTab));
			}
		}

		/// <summary>
		/// Cuts the list down to max entries but never pads it. With 10 entries and max 8, the
		/// first 8 are kept.
		/// </summary>
		private static void setValueDimension(IList<double> phys, ICharValue value, int max)
		{
			value.Value = max < phys.Count ?
				phys.Take(max).ToArray() :
				phys.ToArray();
		}

		/// <summary>
		/// Fills the array with the first index varying fastest, matching the order setRawValues
		/// flattens the groups. With counts {3,2}, phys[0..2] goes to map[0..2,0] and phys[3..5]
		/// goes to map[0..2,1]. Any other number of counts leaves value.Value unchanged.
		/// </summary>
		private static void setMapMultiValueDimension(IList<double> phys, ICharValue value, IList<int> count)
		{
			int c = 0;
			switch (count?.Count)
			{
				case 2:
					{
						var map = new double[count[0], count[1]];
						for (int j = 0; j < count[1]; j++)
							for (int i = 0; i < count[0]; i++)
								map[i, j] = phys[c++];
						value.Value = map;
						break;
					}
				case 3:
					{
						var map = new double[count[0], count[1], count[2]];
						for (int k = 0; k < count[2]; k++)
							for (int j = 0; j < count[1]; j++)
								for (int i = 0; i < count[0]; i++)
									map[i, j, k] = phys[c++];
						value.Value = map;
						break;
					}
				case 4:
					{
						var map = new double[count[0], count[1], count[2], count[3]];
						for (int l = 0; l < count[3]; l++)
							for (int k = 0; k < count[2]; k++)
								for (int j = 0; j < count[1]; j++)
									for (int i = 0; i < count[0]; i++)
										map[i, j, k, l] = phys[c++];
						value.Value = map;
						break;
					}
				case 5:
					{
						var map = new double[count[0], count[1], count[2], count[3], count[4]];
						for (int m = 0; m < count[4]; m++)
							for (int l = 0; l < count[3]; l++)
								for (int k = 0; k < count[2]; k++)
									for (int j = 0; j < count[1]; j++)
										for (int i = 0; i < count[0]; i++)
											map[i, j, k, l, m] = phys[c++];
						value.Value = map;
						break;
					}
			}
		}

		/// <summary>
		/// Pairs axis containers with descriptors by position. It returns the index of the first
		/// axis that cannot be filled, or -1 when all are set or there are no descriptors.
		/// </summary>
		private static int setAxisValues(IEnumerable<SWINSTANCE> instances, A2LAXIS_DESCR[] axisDescs, int[] count,
			SWAXISCONT[] axisConts, ICharValue value)
		{
			if (axisDescs == null)
			{
				return -1;
			}
			value.AxisValue = new double[axisDescs.Length][];
			for (int i = 0; i < axisDescs.Length; i++)
			{
				var instanceAxis = axisConts[i];
				var axis = axisDescs[i];
				var compuTab = axis.RefCompuMethod.RefCompuTab as A2LCOMPU_VTAB;
				var compuRangeTab = axis.RefCompuMethod.RefCompuTab as A2LCOMPU_VTAB_RANGE;

				// A container without inline values refers to another instance by short name.
				// First() throws when that instance is absent, and the caller catches it.
				if (instanceAxis.Vs == null)
				{
					switch (axis.AxisType)
					{
						case AXIS_TYPE.COM_AXIS:
						case AXIS_TYPE.RES_AXIS:
							var sw = instances.First(x => x.SHORTNAME == instanceAxis.SWINSTANCEREF);
							var list = new List<double>();
							setRawValues(sw.SWVALUECONT.Vs, compuTab, compuRangeTab, list);
							value.AxisValue[i] = list.ToArray();
							continue;
						case AXIS_TYPE.CURVE_AXIS:
							sw = instances.First(x => x.SHORTNAME == instanceAxis.SWINSTANCEREF);
							list = new List<double>();
							// For a curve axis the values come from the referenced instance's
							// first axis container, not its value container.
							setRawValues(sw.SWAXISCONTS[0].Vs, compuTab, compuRangeTab, list);
							value.AxisValue[i] = list.ToArray();
							continue;
						case AXIS_TYPE.STD_AXIS:
							return i;
						default:
							continue;
					}
				}
				// Inline axis values must match exactly the count derived earlier for that axis; a
				// mismatch fails this axis.
				if (instanceAxis.Vs.Length != count[i])
				{
					return i;
				}
				var values = new List<double>();
				setRawValues(instanceAxis.Vs, compuTab, compuRangeTab, values);
				value.AxisValue[i] = values.ToArray();
			}
			return -1;
		}

		/// <summary>
		/// Text with a verbal table is looked up through that table. Any other object is unboxed as
		/// a double, so a numeric string with no table fails the cast. In that case the catch
		/// returns 1 for "true", 0 for "false", and NaN otherwise.
		/// </summary>
		private static double getRawValue(object value, A2LCOMPU_VTAB compuTab, A2LCOMPU_VTAB_RANGE compuRangeTab)
		{
			var valueStr = value as string;
			try
			{
				return compuTab != null && valueStr != null ?
					compuTab.toRaw(valueStr) :
					compuRangeTab != null && valueStr != null ?
						compuRangeTab.toRaw(valueStr) :
						(double)value;
			}
			catch
			{
				return valueStr == "true" ? 1 : valueStr == "false" ? 0 : double.NaN;
			}
		}

		/// <summary>
		/// Replaces each control character with '?', so "A\tB" is written as "A?B".
		/// </summary>
		private static object stripText(string text)
		{
			StringBuilder sb = new StringBuilder();
			for (int i = 0; i < text.Length; i++)
			{
				char ch = text[i];
				sb.Append(Char.IsControl(ch) ? '?' : ch);
			}
			return sb.ToString();
		}

		private static MSRSW fromStream(Stream stream)
		{
			var set = new XmlReaderSettings();
			// Ignoring DTD processing lets the DOCTYPE written by save be skipped instead of
			// resolved or rejected.
			set.DtdProcessing = DtdProcessing.Ignore;
			using (var reader = XmlReader.Create(stream, set))
			{
				return (MSRSW)_xmlSerializer.Deserialize(reader);
			}
		}

		/// <summary>
		/// Values with a verbal table conversion become their text through the characteristic. All
		/// others are returned as the boxed double.
		/// </summary>
		private static object getPhysOrRawValue(double val, CONVERSION_TYPE conversionType, ref A2LRECORD_LAYOUT_REF characteristic)
		{
			if (conversionType != CONVERSION_TYPE.TAB_VERB)
			{
				return val;
			}
			return characteristic.toStringValue(val);
		}
	}
}
