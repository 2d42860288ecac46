/*
 * Writes and reads PAR parameter text files. save turns characteristics, or ready-made values,
 * into a header followed by one entry per value. An entry is a bracketed type and dimension tag,
 * its raw and physical function values, and then the axis point lines. open does the reverse. It
 * waits for a recognized version header, then matches each entry line with the two static regexes.
 * It looks the name up in the project's characteristic dictionary and builds an empty value object
 * through getCharValue. Continuation lines for arrays and axes are then pulled through
 * readValueLine, which skips ';' comment lines. Results go to Values, and values that can't be
 * built go to SkippedValues.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;

using bravelia.Helpers;

namespace bravelia.ASAP2.Values
{
    public sealed class PARFile : DataConservation
    {
        #region Enums

        /// <summary>
        /// Unknown is used only while reading, until a version header line has been recognized.
        /// </summary>
        public enum ParType
        {
            Unknown,
            CANape_v3_1,
            CANape_v3_2,
        }

        /// <summary>
        /// The names are written literally into the bracketed type tag and parsed back with
        /// Enum.Parse, so they must match the alternatives in dataTypeDimRegEx.
        /// </summary>
        enum DataType
        {
            STRING,
            INT,
            UINT,
            FLOAT,
            DOUBLE,
        }

        #endregion

        #region Fields

        /// <summary>
        /// Splits an entry line into the name, any device text, the bracket contents and the rest.
        /// For "Gain [DOUBLE(64)] 1.5 ; 1.5", name is "Gain", param is "DOUBLE(64)" and value is
        /// "1.5 ; 1.5".
        /// </summary>
        static readonly Regex parHeaderRegEx = new Regex(@"(?<name>[\w\d\.\[\]]+)\s+(?<device>.*)\s*\[(?<param>.*)\]\s*(?<value>.*)");
        /// <summary>
        /// Parses the bracket contents. "UINT(16),(1,5)" gives type UINT, size 16 and dim "1,5". A
        /// scalar tag such as "DOUBLE(64)" has no dim group.
        /// </summary>
        static readonly Regex dataTypeDimRegEx = new Regex(@"(?<type>STRING|INT|UINT|FLOAT|DOUBLE)(?:\s*\((?<size>\d+)\)(?:\s*,\s*\((?<dim>.*)\))*)*");
        /// <summary>
        /// Splits continuation lines. ": 3 ; 3" gives an empty first part, the raw value " 3 " and
        /// the physical value. "X : 1 ; 1" puts the axis letter in part 0.
        /// </summary>
        static readonly char[] delimiter = new char[] { ':', ';' };

        #endregion

        #region Methods

        /// <summary>
        /// Builds a value for each characteristic, using all of the module's characteristics when
        /// none are given. It also collects referenced axis objects into a set so that each is
        /// written once. The set is turned into extra values, and the result is passed to the
        /// writing overload. Returns that overload's count, or -1 on failure.
        /// </summary>
        public static int save(string a2LSource, IDataFile dataFile, A2LMODULE module, string path, 
            string description, IEnumerable<A2LCHARACTERISTIC> characteristics = null,
            Encoding encoding = null, ParType type = ParType.CANape_v3_1, bool deviceNumber = true, bool onlyCurrentVariant = false,
            string user = "", string department = "", string project = "", string subject = "")
        {
            // The HashSet drops duplicates from the caller's list, so a characteristic is written
            // only once.
            var chars = characteristics == null ? new HashSet<A2LCHARACTERISTIC>(module.getNodeList<A2LCHARACTERISTIC>()) : new HashSet<A2LCHARACTERISTIC>(characteristics);
            var calibRecLayRef = new HashSet<A2LRECORD_LAYOUT_REF>();
            var values = new List<ICharValue>(chars.Count());

            foreach (A2LCHARACTERISTIC c in chars)
            {
                values.Add(CharacteristicValue.createValue(dataFile, c, ValueObjectFormat.Physical));
                // Only characteristic types ordered at or after CUBOID in the CHAR_TYPE enum have
                // their axis descriptions scanned for references.
                if (c.CharType < CHAR_TYPE.CUBOID)
                    continue;
                                
                foreach (A2LAXIS_DESCR ad in c.getNodeList<A2LAXIS_DESCR>())
                {
                    switch (ad.AxisType)
                    {
                        // Common axis point objects are always added, even when they also appear
                        // among the characteristics.
                        case AXIS_TYPE.COM_AXIS: // common axis
                            if (ad.RefAxisPtsRef != null)
                                calibRecLayRef.Add((A2LRECORD_LAYOUT_REF)ad.RefAxisPtsRef);
                            break;
                        case AXIS_TYPE.CURVE_AXIS:
                            if (ad.RefCurveAxisRef != null && !chars.Contains(ad.RefCurveAxisRef)) // if ref curve is included in chars, don't add ref
                                calibRecLayRef.Add((A2LRECORD_LAYOUT_REF)ad.RefCurveAxisRef);
                            break;
                    }
                }
            }
            

            foreach (A2LRECORD_LAYOUT_REF clref in calibRecLayRef)
            {
                values.Add(CharacteristicValue.createValue(dataFile, clref, ValueObjectFormat.Physical));
            }
            

            // The description passes through addEPKMsg before being written to the header.
            description = addEPKMsg(module, description);
            return save(path, description, a2LSource, dataFile.SourceFilename, values, encoding, type, deviceNumber, onlyCurrentVariant, user, department, project, subject);
        }

        /// <summary>
        /// create PAR file
        /// </summary>
        /// <param name="path"></param>
        /// <param name="description"></param>
        /// <param name="a2LSource"></param>
        /// <param name="dataSource"></param>
        /// <param name="values"></param>
        /// <param name="encoding"></param>
        /// <param name="type"></param>
        /// <param name="deviceNumber"></param>
        /// <param name="onlyCurrentVariant"></param>
        /// <param name="user"></param>
        /// <param name="department"></param>
        /// <param name="project"></param>
        /// <param name="subject"></param>
        /// <returns>Returns count of written values</returns>
        public static int save(string path, string description, string a2LSource, string dataSource, 
                               IEnumerable<ICharValue> values, 
                               Encoding encoding = null, ParType type = ParType.CANape_v3_1, 
                               bool deviceNumber = true, bool onlyCurrentVariant = false, 
                               string user = "", string department = "", string project = "", string subject = "")
        {
            // Any exception raised while writing ends the method with -1, and the file may be left
            // partly written.
            try
            {
                // When no encoding is given, Encoding.Default is used, which is the same encoding
                // open reads with.
                encoding = encoding ?? Encoding.Default;
                using (var writer = new StreamWriter(path, false, encoding, Constants.FILE_CACHE))
                {
                    createHeader(writer, a2LSource, dataSource, description, type, deviceNumber, onlyCurrentVariant,
                        new string[4] { user, department, project, subject });

                    // values
                    int count = 0;
                    foreach (var v in values)
                    {
                        // Each value carries its record layout reference. It is a characteristic
                        // for curves, maps and similar, or another reference type, such as axis
                        // points, which has no CharType.
                        var recLayRef = v.Characteristic;
                        var recLay = recLayRef.RefRecordLayout;

                        recLayRef.getDefCharacteristicFunction();
                        var c = recLayRef as A2LCHARACTERISTIC;
                        var charType = c?.CharType;
                        double[] linearX;
                        int size;
                        DataType dataType;
                        bool written = false;
                        // A null charType means the reference is not a characteristic, so it goes
                        // to the generic array branch below.
                        if (charType != null)
                        {
                            written = true;
                            switch (charType.Value)
                            {
                                case CHAR_TYPE.VALUE:
                                    // Values that are NaN are left out of the file and not
                                    // counted.
                                    if (v.Value is double && double.IsNaN((double)v.Value))
                                        continue;

                                    size = getArrayDim_CANape(recLay.FncValues.DataType, out dataType);
                                    // Example output: "Gain [UINT(16)] 3 ; 3", which is the name,
                                    // type and bit size, raw value, ';' and single-value text.
                                    writer.WriteLine( $"{c.Name} [{dataType}({size})] {v.getFncValue()} ; {v.toSingleValue(true)}");
                                    break;
                                case CHAR_TYPE.ASCII:
                                    string s = v.Value as string;
                                    if (string.IsNullOrEmpty(s))
                                        continue;

                                    // Each character is written as its integer code, then the text
                                    // follows the ';'. "AB" becomes "Name [STRING(2)] 65 66 ; AB".
                                    writer.Write($"{c.Name} [{DataType.STRING}({s.Length})] ");
                                    foreach (char ch in s.ToCharArray())
                                    {
                                        writer.Write($"{(int)ch} ");
                                    }
                                    writer.Write("; ");
                                    writer.WriteLine(s);
                                    break;
                                case CHAR_TYPE.VAL_BLK:
                                    linearX = v.Value as double[];
                                    if ((linearX != null && linearX.Length < 1) || double.IsNaN(linearX[0]))
                                        continue;

                                    c.getNumberOfElements();
                                    size = getArrayDim_CANape(recLay.FncValues.DataType, out dataType);
                                    // Blocks are tagged as one row of n values, for example
                                    // ",(1,8)" for eight values.
                                    writer.Write($"{c.Name} [{dataType}({size}),({1},{linearX.Length})] ");
                                    writeValueList(writer, c, v, type);
                                    break;
                                case CHAR_TYPE.CURVE: // curve
                                    linearX = v.Value as double[];
                                    if ((linearX != null && linearX.Length < 1) || double.IsNaN(linearX[0]))
                                        continue;

                                    size = getArrayDim_CANape(recLay.FncValues.DataType, out dataType);
                                    writer.Write($"{c.Name} [{dataType}({size}),({1},{linearX.Length})] ");
                                    writeValueList(writer, c, v, type);                                    
                                    break;

                                case CHAR_TYPE.MAP: // Map
                                    var plane = v.Value as double[,];
                                    if ((plane?.Length < 1) || double.IsNaN(plane[0,0]))
                                        continue;

                                    size = getArrayDim_CANape(recLay.FncValues.DataType, out dataType);
                                    // For a plane with 3 rows (GetLength(0)) and 4 columns, the
                                    // tag is ",(4,3)". open reads this back as a [3,4] array.
                                    writer.Write($"{c.Name} [{dataType}({size}),({plane.GetLength(1)},{plane.GetLength(0)})] "); // row[column]] - y=row,x=column

                                    writeValueList(writer, c, v, type);                                   
                                    break;
                                default:
                                    // Other characteristic types fall through to the generic
                                    // one-row array format below.
                                    written = false;
                                    break;
                            }
                        }

                        if (!written)
                        {
                            linearX = v.Value as double[];
                            if ((linearX != null && linearX.Length < 1) || double.IsNaN(linearX[0]))
                                continue;

                            // Without function values, the element type comes from the first axis
                            // points entry of the record layout.
                            size = getArrayDim_CANape(recLay.AxisPts[0].DataType, out dataType);
                            writer.Write($"{recLayRef.Name} [{dataType}({size}),({1},{linearX.Length})] "); // linear array = row[,columns]
                            writeValueList(writer, recLayRef, v, type);
                        }

                        var axisList = recLayRef.getNodeList<A2LAXIS_DESCR>();
                        // An axis is written only when the record layout stores points at the same
                        // index. Its letter is X, Y or Z from that index, and each point becomes a
                        // line "X : raw ; phys".
                        for (int i = 0; i < axisList.Count ; i++)
                        {
                            if (recLay.AxisPts[i] != null)
                            {
                                var axis = axisList[i];
                                string axisType = i == 0 ? "X" : i == 1 ? "Y" : "Z";
                                var axisCompuTabVerb = axis.RefCompuMethod?.RefCompuTab as A2LCOMPU_VTAB;
                                var axisVerbs = axisCompuTabVerb?.Verbs;

                                double[] axisValues = v.AxisValue[i];
                                foreach (double axisValue in axisValues)
                                {
                                    object axisPhys = axis.RefCompuMethod.toPhysical(axisValue);
                                    if (axisVerbs != null)
                                    {
                                        // A verbal table replaces the physical value with the
                                        // matching text. Unmatched values use the table's
                                        // DefaultValue.
                                        axisPhys = axisVerbs.TryGetValue(Convert.ToInt64(axisValue), out string verb) ? verb : axisCompuTabVerb.DefaultValue;
                                    }
                                    writer.WriteLine($"{axisType} : {axisValue} ; {axisPhys}");
                                }
                            }
                        }
                        // Counts only entries that reached this point. Entries skipped by continue
                        // are not included.
                        count++;
                    }


                    return count;
                }
            }
            catch
            {
                return -1;
            }
        }

        public static DataConservation open(string path, A2LMODULE module)
        {
            // The file is opened read-only with sequential-scan hints and closed once parsing
            // returns.
            using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, Constants.FILE_CACHE, FileOptions.SequentialScan))
            {
                return open(stream, module);
            }
        }
        public static DataConservation open(Stream stream, A2LMODULE module)
        {
            var import = new PARFile();

            // Entry names are resolved through the character dictionary of the module's parent
            // project.
            var recLayRefDict = module.getParent<A2LPROJECT>().CharDict;
            ParType type = ParType.Unknown;

            using (var reader = new StreamReader(stream, Encoding.Default, false, Constants.FILE_CACHE))
            {
                Match m;
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    // Every line before the first version header line is ignored. Once the version
                    // is known it is not checked again.
                    if (type == ParType.Unknown)
                    {
                        if (line.StartsWith("CANape PAR V3.1"))
                        {
                            type = ParType.CANape_v3_1;
                            continue;
                        }

                        if (line.StartsWith("CANape PAR V3.2"))
                        {
                            type = ParType.CANape_v3_2;
                            continue;
                        }
                        continue;
                    }

                    if ((m = parHeaderRegEx.Match(line)).Success)
                    {
                        var name = m.Groups["name"].Value;
                        var device = m.Groups["device"].Value;
                        var dataTypeDim = m.Groups["param"].Value;
                        string valueStr = m.Groups["value"].Value;
                        // Only the raw part before ';' is kept. An entry whose values start on the
                        // next line leaves this empty.
                        valueStr = valueStr?.Split(new char[]{ ';' })?[0].Trim();

                        if ((m = dataTypeDimRegEx.Match(dataTypeDim)).Success)
                        {
                            DataType dataType = (DataType)Enum.Parse(typeof(DataType), m.Groups["type"].Value);
                            var dim = m.Groups["dim"].Value;
                            // "1,5" becomes [1, 5], and a missing dim becomes [1], which marks a
                            // scalar.
                            List<int> dimensions = new List<string>(string.IsNullOrEmpty(dim) ? new string[] { "1" } : dim.Split(',')).ConvertAll(x => int.Parse(x));

                            // Names not present in the dictionary are passed over without an entry
                            // in SkippedValues.
                            if (recLayRefDict.TryGetValue(name, out A2LRECORD_LAYOUT_REF recLayRef))
                            {
                                // References that aren't characteristics are parsed like a curve.
                                CHAR_TYPE ct = recLayRef is A2LCHARACTERISTIC ch ? ch.CharType : CHAR_TYPE.CURVE;
                                var value = getCharValue(recLayRef, ct, dataType, dimensions);
                                // getCharValue returns null for type and dimension combinations it
                                // doesn't support.
                                if (value == null)
                                {
                                    import.SkippedValues.Add(new Tuple<string, ErrorType>(name, ErrorType.NotFound));
                                    continue;
                                }

                                switch (ct)
                                {
                                    case CHAR_TYPE.VALUE:
                                        value.Value = getDouble(valueStr);
                                        break;
                                    case CHAR_TYPE.ASCII:
                                        // Reverses the ASCII output. "65 66" becomes "AB".
                                        string[] ascii = valueStr.Split(Constants.WS_DELIMITER, StringSplitOptions.RemoveEmptyEntries);
                                        var asciiValues = new List<char>();
                                        foreach (var a in ascii)
                                            asciiValues.Add(Convert.ToChar(int.Parse(a)));
                                        value.Value = new string(asciiValues.ToArray());
                                        break;
                                    case CHAR_TYPE.VAL_BLK:
                                    case CHAR_TYPE.CURVE:
                                        // dimensions[1] is the number of values. When the header
                                        // line held one, it is stored first and the rest are read
                                        // from continuation lines.
                                        double[] vals = new double[dimensions[1]];
                                        int j = 0;
                                        if (!string.IsNullOrEmpty(valueStr))
                                            vals[j++] = getDouble(valueStr);
                                        for (; j < vals.Length; j++)
                                        {
                                            line = readValueLine(reader);
                                            var valParts = line.Split(delimiter);
                                            vals[j] = getDouble(valParts[1].Trim());
                                        }
                                        value.Value = vals;
                                        break;
                                    case CHAR_TYPE.MAP: // row[col]
                                        // Rows come from dimensions[1] and columns from
                                        // dimensions[0]. For a tag of (4,3), 12 values are read:
                                        // for each column k, rows l 0 to 2. Only the first column
                                        // skips a value already taken from the header line.
                                        var vals2 = new double[dimensions[1], dimensions[0]];
                                        j = 0;
                                        if (!string.IsNullOrEmpty(valueStr))
                                            vals2[0, j++] = getDouble(valueStr);
                                        for (int k = 0; k < vals2.GetLength(1); k++)
                                        {
                                            for (int l = j; l < vals2.GetLength(0); l++)
                                            {
                                                line = readValueLine(reader);
                                                var valParts = line.Split(delimiter);
                                                vals2[l, k] = getDouble(valParts[1].Trim());
                                            }
                                            j = 0;
                                        }
                                        value.Value = vals2;
                                        break;
                                    case CHAR_TYPE.CUBOID: // row[col]
                                        // Works like the map case with a third index. Only the
                                        // first innermost run skips the value taken from the
                                        // header line.
                                        var vals3 = new double[dimensions[2], dimensions[1], dimensions[0]];
                                        j = 0;
                                        if (!string.IsNullOrEmpty(valueStr))
                                            vals3[0, 0, j++] = getDouble(valueStr);
                                        for (int k = 0; k < vals3.GetLength(2); k++)
                                        {
                                            for (int l = 0; l < vals3.GetLength(1); l++)
                                            {
                                                for (int o = j; o < vals3.GetLength(0); o++)
                                                {
                                                    line = readValueLine(reader);
                                                    var valParts = line.Split(delimiter);
                                                    vals3[o, l, k] = getDouble(valParts[1].Trim());
                                                }
                                                j = 0;
                                            }
                                        }
                                        value.Value = vals3;
                                        break;
                                }

                                // Read Axis
                                var axis = recLayRef.getNodeList<A2LAXIS_DESCR>();
                                var recLay = recLayRef.RefRecordLayout;
                                // nrVals starts at the last dimension and counts down, so axis X
                                // takes dimensions[last]. For a curve tag (1,n), X reads n points.
                                for (int i = 0, nrVals = dimensions.Count-1; i < axis.Count; i++) // dimensions = #cols,rows
                                {
                                    if (recLay.AxisPts[i] != null)
                                    {
                                        string axisType = i == 0 ? "X" : i == 1 ? "Y" : "Z";
                                        int nrValues = dimensions[nrVals--];
                                        // Lines whose first field isn't this axis letter are still
                                        // consumed, but their value is not stored.
                                        for (int j = 0; j < nrValues; j++)
                                        {
                                            line = readValueLine(reader);
                                            var valParts = line.Split(delimiter);
                                            if (valParts[0].Trim() == axisType)
                                                value.AxisValue[i][j] = getDouble(valParts[1].Trim());
                                        }
                                    }
                                }

                                import.Values.Add(value);
                            }
                        }
                    }
                }
            }

            // The result holds every entry that was parsed, plus the names that were skipped.
            return import;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Writes the version tag and ": ", then the source file name (quoted if it contains
        /// whitespace, or "~" if absent), and the device-number and variant flags as 1 or 0. The
        /// data source file name ends that line. For example, "ecu model.a2l" is written as "\"ecu
        /// model.a2l\"".
        /// </summary>
        static void createHeader(StreamWriter writer, string source, string originator, string description, ParType type, bool deviceNo, bool curVariant, IEnumerable<string> descriptionLines)
        {
            writer.Write( ((type == ParType.CANape_v3_1) ? "CANape PAR V3.1" : "CANape PAR V3.2") + ": ");

            string srcFileName = string.IsNullOrEmpty(source) ? string.Empty : Path.GetFileName(source);
            if (!string.IsNullOrEmpty(srcFileName))
            {
                if (srcFileName.IndexOfAny(Constants.WS_DELIMITER) != -1)
                    writer.Write($"\"{srcFileName}\" ");
                else
                    writer.Write(srcFileName + " ");
            }
            else
            {
                writer.Write("~ ");
            }

            writer.Write($"{(deviceNo ? '1' : '0')} ");
            writer.Write($"{(curVariant ? '1' : '0')} ");

            srcFileName = string.IsNullOrEmpty(originator) ? string.Empty : Path.GetFileName(originator);
            if (!string.IsNullOrEmpty(srcFileName))
            {
                writer.Write(srcFileName ?? "");
            }

            writer.WriteLine();

            // User, department, project and subject always become "; " comment lines, even when
            // they are empty.
            foreach(string s in descriptionLines)
            {
                writer.WriteLine("; " + s);
            }

            if (!string.IsNullOrEmpty(description))
            {
                // Empty lines in the description are dropped. Each remaining line becomes a
                // comment line, and a blank line ends the header.
                var descs = description.Split(Constants.CRLF_DELIMITER, StringSplitOptions.RemoveEmptyEntries);
                foreach(string s in descs)
                {
                    writer.WriteLine("; " + s);
                }
            }
            writer.WriteLine();
        }

        /// <summary>
        /// Maps the data type onto the file's type tokens. Float types give FLOAT, signed integers
        /// give INT and unsigned integers give UINT, while any other type stays DOUBLE. Returns the
        /// bit size, so UWORD gives UINT and 16.
        /// </summary>
        static int getArrayDim_CANape(DATA_TYPE type, out DataType ty)
        {
            ty = DataType.DOUBLE;

            switch (type)
            {
                case DATA_TYPE.FLOAT32_IEEE:
                case DATA_TYPE.FLOAT16_IEEE:
                    ty = DataType.FLOAT;
                    break;
                case DATA_TYPE.SBYTE:
                case DATA_TYPE.SWORD:
                case DATA_TYPE.SLONG:
                    ty = DataType.INT;
                    break;
                case DATA_TYPE.UBYTE:
                case DATA_TYPE.UWORD:
                case DATA_TYPE.ULONG:
                    ty = DataType.UINT;
                    break;
            }

            return type.getSizeInBit();
        }

        static void writeValueList(StreamWriter writer, A2LRECORD_LAYOUT_REF recLayRef, ICharValue charValue, ParType type)
        {
            bool first = true;
            // In version 3.1 the first value continues the tag line. In version 3.2 every value
            // goes on its own line, starting with ": ".
            if (type == ParType.CANape_v3_2)
            {
                first = false;
                writer.WriteLine();
            }

            var compuTabVerb = recLayRef.RefCompuMethod?.RefCompuTab as A2LCOMPU_VTAB;
            var verbs = compuTabVerb?.Verbs;
            foreach (var valx in charValue.GetFncValuesEnumerator())
            {
                object phys = recLayRef.RefCompuMethod.toPhysical(valx);
                if (verbs != null)
                {
                    // Raw values are rounded to long for the verbal table lookup, and values that
                    // aren't found fall back to the table's DefaultValue.
                    if (verbs.TryGetValue(Convert.ToInt64(valx), out string verb))
                        phys = verb; // string verb
                    else
                        phys = compuTabVerb.DefaultValue;
                }
                if (first)
                {
                    writer.WriteLine(string.Format("{0} ; {1}", valx, phys));
                    first = false;
                    continue;
                }
                writer.WriteLine(string.Format(": {0} ; {1}", valx, phys));                                      
            }
        }

        /// <summary>
        /// Returns the next line, trimmed, skipping any line that starts with ';'. Returns null at
        /// the end of the stream.
        /// </summary>
        static string readValueLine(StreamReader reader)
        {
            string line = ";";
            while (line != null)
            {
                line = reader.ReadLine();
                if (line == null)
                    return line;
                line = line.Trim();
                if (line.StartsWith(";"))
                    continue;
                break;
            }
            return line;
        }

        /// <summary>
        /// Picks an empty value object from the number of dimensions. One dimension allows only
        /// VALUE or ASCII, where STRING gives an ASCIIValue. Two dimensions give a block, curve or
        /// map with axis buffers, and three give a cuboid. Any other combination returns null.
        /// </summary>
        static ICharValue getCharValue(A2LRECORD_LAYOUT_REF recLayRef, CHAR_TYPE type, DataType dataType, IList<int> dimensions)
        {
            ICharValue value = null;
            switch (dimensions.Count)
            {
                case 1:
                    if (type == CHAR_TYPE.VALUE || type == CHAR_TYPE.ASCII)
                    {
                        value = (dataType != DataType.STRING) ? (ICharValue)new SingleValue(recLayRef) : new ASCIIValue(recLayRef);
                    }
                    break;
                case 2:
                    // A block must be tagged as a single row, (1,n), to become a ValBlkValue.
                    if (type == CHAR_TYPE.VAL_BLK && dimensions[0] == 1)
                    {
                        value = new ValBlkValue(recLayRef);
                    }
                    else
                    {
                        value = type == CHAR_TYPE.CURVE ? (ICharValue)new CurveValue() : (ICharValue)new MapValue();
                        if (type == CHAR_TYPE.CURVE && dimensions[0] == 1)
                        {
                            value = new CurveValue(recLayRef);
                        }
                        if (type == CHAR_TYPE.MAP) // Map
                        {
                            value = new MapValue(recLayRef);
                        }

                        var axis = recLayRef.getNodeList<A2LAXIS_DESCR>();
                        value.AxisValue = new double[axis.Count][];
                        for (int i = 0; i < axis.Count; i++)
                        {
                            // Common axes and axes stored in the record layout get an axis buffer,
                            // sized by MaxAxisPoints. Entries for other axes stay null.
                            if (axis[i].AxisType == AXIS_TYPE.COM_AXIS || recLayRef.RefRecordLayout.AxisPts[i] != null)
                                value.AxisValue[i] = new double[axis[i].MaxAxisPoints];
                        }
                    }
                    break;
                case 3:
                    var axis2 = recLayRef.getNodeList<A2LAXIS_DESCR>();
                    // Unlike the two-dimensional case, every axis of a cuboid gets a buffer sized
                    // by MaxAxisPoints.
                    value = new CuboidValue(recLayRef);
                    value.AxisValue = new double[axis2.Count][];
                    for (int i = 0; i < axis2.Count; i++)
                    {
                        value.AxisValue[i] = new double[axis2[i].MaxAxisPoints];
                    }
                    break;
            }

            // Parsed values are marked Physical, matching the format save writes them in.
            if (value != null)
                value.ValueFormat = ValueObjectFormat.Physical;

            return value;
        }

        #endregion
    }
}
