/*
 * Reads and writes calibration values as a line-oriented keyword text format: each value is a
 * block opened by a keyword such as FESTWERT, KENNLINIE or KENNFELD and closed by END. For
 * writing, the module-based save overloads turn characteristics into ICharValue objects. The core
 * save then writes a header, a format line and an optional function list, and writeValues emits
 * one block per value. For reading, open walks the lines and keeps the currently open value plus
 * cursor indexes across lines. A block keyword creates the value; WERT/TEXT, ST/X and ST/Y lines
 * fill its arrays; END stores it and resets the state. Entries that cannot be read are recorded in
 * SkippedValues with a reason, and blocks are only accepted after a format line of major version 2
 * or higher.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.IO;
using System.Text;
using bravelia.Logging;
using bravelia.Helpers;

namespace bravelia.ASAP2.Values {
	// *****************************************************************************
	// read / write DCM files
	// *****************************************************************************
	public sealed class DCMFile : DataConservation {

		static readonly ILog _log = LogManager.GetLogger(typeof(DCMFile));
		/// <summary>
		/// The reader skips any line whose first non-blank character is one of these, so header
		/// lines and the "*SSTX"/"*SSTY" lines written for group axes are never parsed back.
		/// </summary>
		static readonly char[] _cmtChars = new[] { '*', '!', '.' };
		#region private fields

		// split on whitespaces or substring (enclosed by '"')
		private static readonly Regex _parser = new Regex(@"(""[^""\\]*(?:\\.[^""\\]*)*"")|(?:[^\s\t]+)");

		#endregion

		#region writer

		private static string axisHeader(bool isText) {
			// The trailing space separates the keyword from the first value, which formatValue
			// appends.
			return (isText ? "ST_TX/X" : "ST/X") + " ";
		}

		private static void getMatrixSize(A2LCHARACTERISTIC characteristic, out int sizeX, out int sizeY) {
			// The default is one row holding all elements. The first two MatrixDim entries are
			// used only when there are at least two entries and any third entry is at most 1.
			// Example: {4,3} gives 4 x 3, while {4,3,2} stays a single row of getNumberOfElements.
			sizeX = characteristic.getNumberOfElements();
			sizeY = 1;
			int[] matrixDim = characteristic.MatrixDim;
			if (matrixDim == null || matrixDim?.Length > 2 && matrixDim[2] > 1)
				return;
			if (matrixDim.Length > 1) {
				sizeX = matrixDim[0];
				sizeY = matrixDim[1];
			}
		}
		/// <returns>number of successfully exported characteristics</returns>
		public static int save(IDataFile dataFile, A2LMODULE module, string path, string description, bool forceFmt = true) {
			// Exports every axis-points object plus characteristics whose CharType is at or below
			// VAL_BLK in enum order. The cast only runs for non-AXIS_PTS entries because of the
			// short-circuit. This overload always exports the function list and uses the default
			// encoding.
			var allCharacteristics = module.getParent<A2LPROJECT>().CharDict;
			var chars = new List<ICharValue>(allCharacteristics.Count);

			foreach (var c in allCharacteristics.Values.Where(x => x.Type == A2LType.AXIS_PTS || ((A2LCHARACTERISTIC)x).CharType <= CHAR_TYPE.VAL_BLK))
				chars.Add(CharacteristicValue.createValue(dataFile, c));

			var functions = ((A2LPROJECT)module.Parent).FuncDict.Values.Cast<A2LFUNCTION>();
			return save(path, description, chars.ToArray(), functions, null, forceFmt);
		}
		/// <returns>number of successfully exported characteristics</returns>
		public static int save(IDataFile dataFile, A2LMODULE module, string path, string description, IEnumerable<A2LCHARACTERISTIC> characteristics, bool exportFunctions, Encoding encoding = null, bool forceFmt = true) {
			// The given characteristics are enumerated twice, once for Count and once for the
			// loop. The function list is written only when exportFunctions is set, and the
			// description is passed through addEPKMsg first.
			var chars = new List<ICharValue>(characteristics.Count());
			foreach (var c in characteristics)
				chars.Add(CharacteristicValue.createValue(dataFile, c));

			var functions = exportFunctions ? ((A2LPROJECT)module.Parent).FuncDict.Values.Cast<A2LFUNCTION>() : null;
			description = addEPKMsg(module, description);
			return save(path, description, chars.ToArray(), functions, encoding, forceFmt);
		}

		private static string formatSingleValue(ICharValue value, bool isString, bool forceFmt) {
			// A scalar stands alone on its line, so unlike formatValue no separating space is
			// appended.
			string valStr = value.toSingleValue(forceFmt);
			if (isString)
				return "\"" + valStr + "\"";
			return valStr;
		}

		private static string formatValue(ICharValue value, int x, int y, int dim, bool isString, bool forceFmt) {
			// The x, y and dim arguments go straight to toSingleValue. The callers below pass y =
			// -1 for X-axis values and x = -1 for Y-axis values.
			string valStr = value.toSingleValue(x, y, dim, forceFmt);
			if (!isString)
				return valStr + " ";
			return "\"" + valStr + "\" ";
		}

		private static int writeValues(StreamWriter str, IEnumerable<ICharValue> values, bool forceFmt) {
			// Returns how many values were written. Every skip path uses continue, which bypasses
			// the ++i at the end of the loop, so skipped values are not counted. For axis points
			// charValue is null, so they land in the default branch.
			int i = 0;
			foreach (var value in values) {
				var valueType = value.Characteristic;
				var function = value.Characteristic.getDefCharacteristicFunction();
				var charValue = valueType as A2LCHARACTERISTIC;
				switch (charValue?.CharType) {
					case CHAR_TYPE.VALUE:

						// A NaN scalar is treated as having no data; the value is not written and
						// not counted.
						if (value.Value is double && double.IsNaN((double)value.Value))
							continue;

						// scalar
						str.WriteLine("FESTWERT {0}", charValue.Name);
						str.WriteLine("LANGNAME \"{0}\"", charValue.Description);
						if (function != null)
							str.WriteLine("FUNKTION {0}", function.Name);
						str.WriteLine("EINHEIT_W \"{0}\"", value.Unit);
						var isScalarString = charValue.RefCompuMethod.IsString;
						str.Write(isScalarString ? " TEXT " : " WERT ");
						str.WriteLine(formatSingleValue(value, isScalarString, forceFmt));
						str.WriteLine("END{0}", mEOL);
						break;
					case CHAR_TYPE.ASCII:

						// ascii string
						var strVal = value.Value as string;
						// Null or empty strings are not written.
						if (string.IsNullOrEmpty(strVal))
							continue;
						str.WriteLine("TEXTSTRING {0}", charValue.Name);
						str.WriteLine("LANGNAME \"{0}\"", charValue.Description);
						if (function != null)
							str.WriteLine("FUNKTION {0}", function.Name);
						str.WriteLine(" TEXT \"" + strVal + "\"");
						str.WriteLine("END{0}", mEOL);
						break;
					case CHAR_TYPE.VAL_BLK:

						// Only the first element is checked for NaN.
						if (value.Value is double[] && double.IsNaN(((double[])value.Value)[0]))
							continue;

						getMatrixSize(charValue, out int sizeX, out int sizeY);

						// value block
						str.Write("FESTWERTEBLOCK {0} {1}", charValue.Name, sizeX);
						if (sizeY > 1)
							str.Write(string.Format(" @ {0}", sizeY));
						str.WriteLine();
						str.WriteLine("LANGNAME \"{0}\"", charValue.Description);
						if (function != null)
							str.WriteLine("FUNKTION {0}", function.Name);
						str.WriteLine("EINHEIT_W \"{0}\"", value.Unit);
						var isValBlkString = charValue.RefCompuMethod.IsString;
						str.Write(isValBlkString ? " TEXT " : " WERT ");
						// Values are written row by row from a flat index row * sizeX + col. With
						// sizeX 4, row 1 column 2 reads index 6, and each row after the first
						// starts on a new line.
						for (int sizeYIdx = 0; sizeYIdx < sizeY; sizeYIdx++) {
							for (int sizeXIdx = 0; sizeXIdx < sizeX; sizeXIdx++) {
								var xIdx = sizeYIdx * sizeX + sizeXIdx;
								str.Write(formatValue(value, xIdx, 0, 0, isValBlkString, forceFmt));
							}
							if (sizeYIdx < sizeY - 1)
								str.WriteLine();
						}
						str.WriteLine("{0}END{0}", mEOL);
						break;
					case CHAR_TYPE.CURVE: {

						if (value.Value is double[] && double.IsNaN(((double[])value.Value)[0]))
							continue;

						// curve
						var axisDescrs = charValue.getNodeList<A2LAXIS_DESCR>(false);
						// A curve counts as a group curve when its first axis references shared
						// axis points. The referenced name is then written as a '*' line, which
						// the reader ignores.
						var isGroup = axisDescrs[0].RefAxisPtsRef != null;
						str.WriteLine("{0} {1} {2}", isGroup ? "GRUPPENKENNLINIE" : "KENNLINIE", charValue.Name, value.AxisValue[0].Length);
						str.WriteLine("LANGNAME \"{0}\"", charValue.Description);
						if (function != null)
							str.WriteLine("FUNKTION {0}", function.Name);
						str.WriteLine("EINHEIT_X \"{0}\"", value.UnitAxis[0]);
						str.WriteLine("EINHEIT_W \"{0}\"", value.Unit);
						if (isGroup)
							str.WriteLine("*SSTX " + axisDescrs[0].RefAxisPtsRef.Name);
						var isCurveAxisString = axisDescrs[0].RefCompuMethod.IsString;
						str.Write(axisHeader(isCurveAxisString));
						// The axis row passes y = -1 and the data row passes y = 0; both iterate
						// over the length of the first axis.
						for (int x = 0; x < value.AxisValue[0].Length; x++)
							str.Write(formatValue(value, x, dim: 0, y: -1, isString: isCurveAxisString, forceFmt: forceFmt));
						str.WriteLine();
						var isCurveString = charValue.RefCompuMethod.IsString;
						str.Write(isCurveString ? " TEXT " : " WERT ");
						for (int x = 0; x < value.AxisValue[0].Length; x++)
							str.Write(formatValue(value, x, y: 0, dim: 0, isString: isCurveString, forceFmt: forceFmt));
						str.WriteLine("{0}END{0}", mEOL);
						break;
					}
					case CHAR_TYPE.MAP: {

						if (value.Value is double[,] && double.IsNaN(((double[,])value.Value)[0, 0]))
							continue;

						// map
						var axisDescrs = charValue.getNodeList<A2LAXIS_DESCR>(false);
						// The map is written as a group map if either axis references shared axis
						// points.
						var isXGroup = axisDescrs[0].RefAxisPtsRef != null;
						var isYGroup = axisDescrs[1].RefAxisPtsRef != null;
						str.WriteLine("{0} {1} {2} {3}",
							(isXGroup || isYGroup) ? "GRUPPENKENNFELD" : "KENNFELD",
							charValue.Name, value.AxisValue[0].Length, value.AxisValue[1].Length);
						str.WriteLine("LANGNAME \"{0}\"", charValue.Description);
						if (function != null)
							str.WriteLine("FUNKTION {0}", function.Name);
						str.WriteLine("EINHEIT_X \"{0}\"", value.UnitAxis[0]);
						str.WriteLine("EINHEIT_Y \"{0}\"", value.UnitAxis[1]);
						str.WriteLine("EINHEIT_W \"{0}\"", value.Unit);
						if (isXGroup)
							str.WriteLine("*SSTX " + axisDescrs[0].RefAxisPtsRef.Name);
						if (isYGroup)
							str.WriteLine("*SSTY " + axisDescrs[1].RefAxisPtsRef.Name);
						var isMapAxisXString = axisDescrs[0].RefCompuMethod.IsString;
						str.Write(axisHeader(isMapAxisXString));
						for (int x = 0; x < value.AxisValue[0].Length; x++)
							str.Write(formatValue(value, x, dim: 0, y: -1, isString: isMapAxisXString, forceFmt: forceFmt));

						var isMapString = charValue.RefCompuMethod.IsString;
						var isMapAxisYString = axisDescrs[1].RefCompuMethod.IsString;
						string header = isMapAxisYString ? "ST_TX/Y" : "ST/Y";
						// Each Y-axis point produces a line break, an "ST/Y" line holding that
						// single Y value, and a WERT/TEXT line with that row's values. This is the
						// row layout the reader's MAP branch consumes.
						for (int y = 0; y < value.AxisValue[1].Length; y++) {
							str.WriteLine();
							str.WriteLine(header + " " + formatValue(value, -1, y, 0, isMapAxisYString, forceFmt));
							str.Write(isMapString ? " TEXT " : " WERT ");
							for (int x = 0; x < value.AxisValue[0].Length; x++)
								str.Write(formatValue(value, x, y, 0, isMapString, forceFmt));
						}
						str.WriteLine("{0}END{0}", mEOL);
						break;
					}
					default: {
						// axis pts
						double[] axisVals = value.Value as double[];
						// Axis points whose Value is not a double[] or whose first element is NaN
						// are skipped. An empty array is still written, with a count of 0.
						if (axisVals == null || axisVals.Length > 0 && double.IsNaN(axisVals[0]))
							continue;
						var axisPts = valueType;
						str.WriteLine("STUETZSTELLENVERTEILUNG {0} {1}", axisPts.Name, axisVals.Length);
						str.WriteLine("LANGNAME \"{0}\"", axisPts.Description);
						if (function != null)
							str.WriteLine("FUNKTION {0}", function.Name);
						str.WriteLine("EINHEIT_X \"{0}\"", value.Unit);
						var isAxisString = axisPts.RefCompuMethod.IsString;
						str.Write(axisHeader(isAxisString));
						for (int x = 0; x < axisVals.Length; x++)
							str.Write(formatValue(value, x, dim: 0, y: 0, isString: isAxisString, forceFmt: forceFmt));
						str.WriteLine("{0}END{0}", mEOL);
						break;
					}
				}
				++i;
			}
			return i;
		}
		public static int save(string path, string description, IEnumerable<ICharValue> values, IEnumerable<A2LFUNCTION> functions, Encoding encoding = null, bool forceFmt = true) {
			// Opens the file with append set to false, so an existing file is replaced. Any
			// exception is logged and turned into -1. A failure after writing has started leaves
			// the lines written so far in the file.
			try {
				var enc = encoding ?? Encoding.Default;
				using (var str = new StreamWriter(path, false, enc, Constants.FILE_CACHE)) {
					// The reader in this class does not read this line back; it always decodes
					// with Encoding.Default.
					str.WriteLine("* encoding=\"{0}\"", enc.BodyName);
					str.WriteLine("* DAMOS Format");
					str.WriteLine(string.Format("* Created by {0} ({1})", Extensions.AppName, Extensions.AppVersion?.ToString()));
					var now = DateTime.Now;
					str.WriteLine(string.Format("* Created at {0} {1}", now.ToShortDateString(), now.ToLongTimeString()));
					if (!string.IsNullOrEmpty(description)) {
						// Each description line becomes a '*' comment, with surrounding spaces
						// trimmed.
						var lines = description.Split(new[] { mEOL }, StringSplitOptions.None);
						for (int i = 0; i < lines.Length; i++)
							str.WriteLine("* " + lines[i].Trim(' '));
					}
					str.WriteLine();
					// The reader accepts blocks only after this line reports a major version of at
					// least 2.
					str.WriteLine("KONSERVIERUNG_FORMAT 2.0");
					str.WriteLine();

					if (functions != null && functions.Count() > 0) {
						str.WriteLine("FUNKTIONEN");
						foreach (var function in functions)
							str.WriteLine("FKT {0} \"{1}\" \"{2}\"", function.Name, function.Version, function.Description);
						str.WriteLine("END{0}", mEOL);
					}
					return writeValues(str, values, forceFmt);
				}
			}
			catch (Exception ex) {
				_log.Error(string.Format("caught exception while writing ({0})", path), ex);
				return -1;
			}
		}

		#endregion

		#region reader

		public static DataConservation open(string path, A2LMODULE module) {
			// Read-only with shared read access. The stream is disposed once parsing returns.
			using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, Constants.FILE_CACHE, FileOptions.SequentialScan))
				return open(stream, module);
		}

		public static DataConservation open(Stream stream, A2LMODULE module) {
			var file = new DCMFile();
			var charDict = module.getParent<A2LPROJECT>().CharDict;
			// Disposing the StreamReader also closes the passed-in stream.
			using (var reader = new StreamReader(stream, Encoding.Default)) {
				bool hasFormat = false;
				int lineIdx = 0;
				ICharValue value = null;
				A2LRECORD_LAYOUT_REF charValue = null;
				A2LAXIS_DESCR[] axes = null;
				bool[] fixAxes = null;
				A2LCOMPU_TAB_BASE compuTab = null, compuTabX = null, compuTabY = null;
				// idx is the cursor into data values, idy the cursor into X-axis values (or
				// axis-point values), idz the current map row, and idAxisY the cursor into Y-axis
				// values. numX/numY are the sizes taken from the block header and j is scratch.
				int idx = 0, idy = 0, idz = 0, idAxisY = 0, numX = 0, numY = 0, j;
				string line;
				while ((line = reader.ReadLine()) != null) {
					lineIdx++;
					line = line.Trim();
					if (string.IsNullOrEmpty(line) || line.IndexOfAny(_cmtChars) == 0)
						continue;

					// An exception here is logged with the line number and parsing continues with
					// the next line. The open block keeps whatever was filled so far.
					try {
						var split = split2Values(line);
						var type = split[0];
						var name = split.Count > 1 ? split[1] : null;
						switch (type) {
							case "KONSERVIERUNG_FORMAT":
								// "2.0" parses as 2 and is accepted; "1.0" leaves hasFormat false.
								// A missing version token makes name null, and the resulting
								// exception is caught below.
								if (!int.TryParse(name.Split('.')[0], out j) || j < 2)
									break;
								hasFormat = true;
								break;
							case "FESTWERT":
								// On failure value stays null, so the block's following data lines
								// are ignored until END. charValue is set through ref even on a
								// type mismatch.
								if (!canValueBeCreated(file, charDict, name, hasFormat, type, ref charValue))
									continue;
								value = new SingleValue(charValue);
								compuTab = charValue.RefCompuMethod.RefCompuTab;
								break;
							case "TEXTSTRING":
								if (!canValueBeCreated(file, charDict, name, hasFormat, type, ref charValue))
									continue;
								value = new ASCIIValue(charValue);
								break;

							case "STUETZSTELLENVERTEILUNG":
							case "FESTWERTEBLOCK":
								if (!canValueBeCreated(file, charDict, name, hasFormat, type, ref charValue))
									continue;

								// The header count numX * numY must match the element count from
								// the description. Example: "FESTWERTEBLOCK X 4 @ 3" needs 12
								// elements. A mismatched block is skipped without a SkippedValues
								// entry.
								j = charValue is A2LAXIS_PTS ?
									((A2LAXIS_PTS)charValue).MaxAxisPoints :
									((A2LCHARACTERISTIC)charValue).getNumberOfElements();

								numX = (int)split[2].parse2IntVal();
								numY = split.Count > 4 ? (int)split[4].parse2IntVal() : 1;
								if (numX * numY != j)
									continue;

								// Axis-point distributions are held in a ValBlkValue too; their
								// values arrive on ST/X lines, whose VAL_BLK branch casts to
								// A2LAXIS_PTS.
								value = new ValBlkValue(charValue);
								compuTab = charValue.RefCompuMethod.RefCompuTab;
								break;

							case "GRUPPENKENNLINIE":
							case "FESTKENNLINIE":
							case "KENNLINIE":
								if (!canValueBeCreated(file, charDict, name, hasFormat, type, ref charValue))
									continue;

								getAxisInfoFromRecordLayout(charValue, out axes, out fixAxes);
								// The returned count sizes the curve's data and axis arrays. A
								// result of zero skips the block.
								if ((numX = getNoOfValuesToCopy(axes, fixAxes, 0, (int)split[2].parse2IntVal())) == 0) { // kein Eintrag
									file.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.XAxisInvalid));
									continue;
								}

								value = new CurveValue(charValue);
								compuTab = charValue.RefCompuMethod.RefCompuTab;
								compuTabX = axes[0].RefCompuMethod.RefCompuTab;
								break;

							case "KENNFELD":
							case "GRUPPENKENNFELD":
							case "FESTKENNFELD":
								if (!canValueBeCreated(file, charDict, name, hasFormat, type, ref charValue))
									continue;

								getAxisInfoFromRecordLayout(charValue, out axes, out fixAxes);
								if ((numX = getNoOfValuesToCopy(axes, fixAxes, 0, (int)split[2].parse2IntVal())) == 0) {
									file.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.XAxisInvalid));
									continue;
								}
								if ((numY = getNoOfValuesToCopy(axes, fixAxes, 1, (int)split[3].parse2IntVal())) == 0) {
									file.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.XAxisInvalid));
									continue;
								}

								value = new MapValue(charValue);
								compuTab = charValue.RefCompuMethod.RefCompuTab;
								compuTabX = axes[0].RefCompuMethod.RefCompuTab;
								compuTabY = axes[1].RefCompuMethod.RefCompuTab;
								break;

							case "WERT":
							case "TEXT":
								// Dispatches on the open value's type; with no open value nothing
								// happens. Arrays are allocated on the first data line, and idx
								// carries over so a block's values may span several lines.
								switch (value?.CharType) {
									case CHAR_TYPE.VALUE:
										value.Value = getDouble(split[1], compuTab);
										break;
									case CHAR_TYPE.ASCII:
										value.Value = split[1];
										break;
									case CHAR_TYPE.VAL_BLK:
										if (!(value.Value is double[] valBlkArr))
											value.Value = valBlkArr = new double[(charValue as A2LAXIS_PTS)?.MaxAxisPoints ?? ((A2LCHARACTERISTIC)charValue).getNumberOfElements()];
										for (j = 1; j < split.Count; j++)
											valBlkArr[idx++] = getDouble(split[j], compuTab);
										break;
									case CHAR_TYPE.CURVE:
										if (!(value.Value is double[] curveArr))
											value.Value = curveArr = new double[numX];
										for (j = 1; j < split.Count; j++)
											curveArr[idx++] = getDouble(split[j], compuTab);
										break;
									case CHAR_TYPE.MAP:
										// The array is indexed [x, row]. idx wraps to 0 and idz
										// moves to the next row once numX values are stored.
										// Example with numX 3: six values fill [0..2,0] and then
										// [0..2,1].
										if (!(value.Value is double[,] mapArr))
											value.Value = mapArr = new double[numX, numY];
										for (j = 1; j < split.Count; j++) {
											mapArr[idx++, idz] = getDouble(split[j], compuTab);
											if (idx == mapArr.GetLength(0)) {
												idx = 0;
												idz++;
											}
										}
										break;
								}
								break;

							// X-axis values are appended at idy. For maps both axis arrays are
							// allocated here so a later ST/Y line can fill the second.
							case "ST/X":
							case "ST_TX/X":
								switch (value?.CharType) {
									case CHAR_TYPE.VAL_BLK:
										if (!(value.Value is double[] stvalBlkArr))
											value.Value = stvalBlkArr = new double[((A2LAXIS_PTS)charValue).MaxAxisPoints];
										for (j = 1; j < split.Count; j++)
											stvalBlkArr[idy++] = getDouble(split[j], compuTab);
										break;
									case CHAR_TYPE.CURVE: {
										var axisValues = value.AxisValue;
										if (axisValues == null)
											value.AxisValue = axisValues = new double[1][] { new double[numX] };

										for (j = 1; j < split.Count; j++)
											axisValues[0][idy++] = getDouble(split[j], compuTabX);
										break;
									}
									case CHAR_TYPE.MAP: {
										var axisValues = value.AxisValue;
										if (axisValues == null)
											value.AxisValue = axisValues = new double[2][] { new double[numX], new double[numY] };

										for (j = 1; j < split.Count; j++)
											axisValues[0][idy++] = getDouble(split[j], compuTabX);
										break;
									}
								}
								break;
							// Each ST/Y line appends its Y-axis values at idAxisY. For types other
							// than MAP the line is ignored.
							case "ST/Y":
							case "ST_TX/Y":
								switch (value?.CharType) {
									case CHAR_TYPE.MAP:
										var axVals = value.AxisValue;
										if (axVals == null) {
											value.AxisValue = axVals = new double[2][];
											axVals[0] = new double[numX];
											axVals[1] = new double[numY];
										}

										for (j = 1; j < split.Count; j++)
											axVals[1][idAxisY++] = getDouble(split[j], compuTabY);
										break;
									default:
										break;
								}

								break;
							case "EINHEIT_W":
								if (value != null)
									value.Unit = split[1];
								break;
							case "EINHEIT_X":
								if (value != null) {
									// The unit array has two slots for maps and one otherwise.
									if (value.UnitAxis == null)
										value.UnitAxis = new string[value.CharType == CHAR_TYPE.MAP ? 2 : 1];
									value.UnitAxis[0] = split[1];
								}
								break;
							case "EINHEIT_Y":
								if (value != null) {
									if (value.UnitAxis == null)
										value.UnitAxis = new string[value.CharType == CHAR_TYPE.MAP ? 2 : 1];
									value.UnitAxis[1] = split[1];
								}
								break;
							case "END":
								// Only a successfully created value is stored. All cursors and
								// tables are reset so the next block starts from a clean state,
								// while numX/numY are set again by each block header.
								if (value != null)
									file.Values.Add(value);
								value = null;
								charValue = null;
								axes = null;
								compuTabY = null;
								compuTabX = null;
								compuTab = null;
								idx = idy = idz = idAxisY = 0;
								break;
						}
					}
					catch (Exception ex) {
						_log.Error(string.Format("caught parser exception in line ({0})", lineIdx), ex);
					}
				}
			}

			return file;
		}

		private static bool isTypeValid(A2LRECORD_LAYOUT_REF charValue, string type) {
			// Maps a block keyword to the characteristic type it requires. Only
			// STUETZSTELLENVERTEILUNG accepts axis points, and unknown keywords yield false.
			A2LCHARACTERISTIC ch = charValue as A2LCHARACTERISTIC;
			bool valid = false;

			switch (type) {
				case "FESTWERT":
					valid = ch?.CharType == CHAR_TYPE.VALUE;
					break;
				case "TEXTSTRING":
					valid = ch?.CharType == CHAR_TYPE.ASCII;
					break;
				case "STUETZSTELLENVERTEILUNG":
					valid = charValue is A2LAXIS_PTS;
					break;
				case "FESTWERTEBLOCK":
					valid = ch?.CharType == CHAR_TYPE.VAL_BLK;
					break;
				case "GRUPPENKENNLINIE":
				case "FESTKENNLINIE":
				case "KENNLINIE":
					valid = ch?.CharType == CHAR_TYPE.CURVE;
					break;
				case "GRUPPENKENNFELD":
				case "KENNFELD":
				case "FESTKENNFELD":
					valid = ch?.CharType == CHAR_TYPE.MAP;
					break;
			}
			return valid;
		}

		private static bool canValueBeCreated(DCMFile file, IDictionary<string, A2LRECORD_LAYOUT_REF> dict, string name, bool formatValid, string type, ref A2LRECORD_LAYOUT_REF value) {
			// The checks run in order (format, name lookup, type), and only the first failing
			// reason is recorded. On success value holds the looked-up object.
			if (!formatValid) {
				file.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.Format));
				return false;
			}
			if (!dict.TryGetValue(name, out value)) {
				file.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.NotFound));
				return false;
			}
			if (!isTypeValid(value, type)) {
				file.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.TypeDiffers));
				return false;
			}
			return true;
		}

		private static IList<string> split2Values(string text) {
			// Trim removes all leading and trailing quote characters, so a token `""` becomes an
			// empty string.
			var result = new List<string>();
			var match = _parser.Matches(text);
			foreach (Match m in match)
				result.Add(m.Value.Trim('\"'));
			return result;
		}

		private static double getDouble(string value, A2LCOMPU_TAB_BASE tab) {
			// Verbal conversion tables map text back to raw numbers. Without one, including when
			// tab is null, the token is parsed as a number.
			if (tab is A2LCOMPU_VTAB ctValue)
				return ctValue.toRaw(value);
			if (tab is A2LCOMPU_VTAB_RANGE ctRangeValue)
				return ctRangeValue.toRaw(value);
			return value.parse2DoubleVal();
		}
		#endregion
	}
}
