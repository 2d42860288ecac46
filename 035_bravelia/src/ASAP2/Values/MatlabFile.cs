/*
 * Converts calibration values described by an A2L module to and from a MATLAB-style text script of
 * '%' comments and 'Name = [...];' assignments. On the write side, the two module-based save
 * overloads collect ICharValue objects from a data file and hand them to the core save. The core
 * save writes a '%' header, then one statement per value, then, through writeAxisValues, one
 * '<Name>_<letter>_AXIS' statement per axis. On the read side, open drops whole-line comments,
 * joins all lines, splits the text on ';' and matches assignments with rgxValue. It rebuilds typed
 * values whose shapes come from the A2L axis descriptions, then attaches the axis arrays by name.
 * The only shared state is the static readonly fields; axesNames must stay the same for writer and
 * reader so that axis names round-trip.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using static bravelia.Helpers.Extensions;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// Instances only serve as the DataConservation container that open fills and returns; all
    /// reading and writing is done by the static methods.
    /// </summary>
    public sealed class MatlabFile : DataConservation
    {
        #region Static methods

        /// <summary>
        /// Exports every A2LRECORD_LAYOUT_REF child of the module. A2LAXIS_PTS nodes are read as
        /// value blocks, and characteristics as the value type chosen by their CharType. An unknown
        /// CharType throws NotSupportedException out of this method before any file is opened,
        /// because the switch runs outside the core save's try block. Returns the core save's
        /// result: the number of statements written, or -1.
        /// </summary>
        public static int save(IDataFile dataFile, A2LMODULE module, string path, string description, bool addParameterDesc)
        {
            var values = new List<ICharValue>();
            foreach (var parameter in module.enumChildNodes<A2LRECORD_LAYOUT_REF>())
            {
                ICharValue val = null;
                if (parameter is A2LAXIS_PTS axis)
                {
                    val = CharacteristicValue.getValue<ValBlkValue>(dataFile, axis);
                }
                else
                {
                    var characteristic = parameter as A2LCHARACTERISTIC;
                    switch (characteristic.CharType)
                    {
                        case CHAR_TYPE.VALUE:       val = CharacteristicValue.getValue<SingleValue>(dataFile, characteristic); break;
                        case CHAR_TYPE.ASCII:       val = CharacteristicValue.getValue<ASCIIValue>(dataFile, characteristic);break;
                        case CHAR_TYPE.VAL_BLK:     val = CharacteristicValue.getValue<ValBlkValue>(dataFile, characteristic);break;
                        case CHAR_TYPE.CURVE:       val = CharacteristicValue.getValue<CurveValue>(dataFile, characteristic);break;
                        case CHAR_TYPE.MAP:         val = CharacteristicValue.getValue<MapValue>(dataFile, characteristic);break;
                        case CHAR_TYPE.CUBOID:      val = CharacteristicValue.getValue<CuboidValue>(dataFile, characteristic);break;
                        case CHAR_TYPE.CUBE_4:      val = CharacteristicValue.getValue<Cube4Value>(dataFile, characteristic);break;
                        case CHAR_TYPE.CUBE_5:      val = CharacteristicValue.getValue<Cube5Value>(dataFile, characteristic);break;
                        default: throw new NotSupportedException(characteristic.CharType.ToString());
                    }
                }
                // A null from getValue is left out, so only values that were actually read reach
                // the writer.
                if (val != null)
                {
                    values.Add(val);
                }
            }
            // The module's parent is cast to A2LPROJECT to reach the project-wide FuncDict. Its
            // values are copied into an array and passed on to the core save.
            var dict = ((A2LPROJECT)module.Parent).FuncDict;
            var functions = new A2LFUNCTION[dict.Count];
            dict.Values.CopyTo(functions, 0);
            return save(path, description, values, functions, addParameterDesc);
        }

        /// <summary>
        /// Exports only the given characteristics. createValue chooses the value type for each one,
        /// so no CharType switch is needed here. Unlike the first overload, the description first
        /// goes through addEPKMsg together with the module.
        /// </summary>
        public static int save(IDataFile dataFile, 
            A2LMODULE module, 
            string path, 
            string description,
            IEnumerable<A2LCHARACTERISTIC> characteristics,
            bool exportFunctions,
            bool addParameterDesc)
        {
            // Count() sizes the list up front, and the loop then enumerates the sequence a second
            // time; a lazily built sequence is therefore evaluated twice.
            var values = new List<ICharValue>(characteristics.Count());
            foreach (var characteristic in characteristics)
            {
                values.Add(CharacteristicValue.createValue(dataFile, characteristic));
            }
            var functions = ((A2LPROJECT)module.Parent).FuncDict.Values.Cast<A2LFUNCTION>();
            description = addEPKMsg(module, description);
            return save(path, description, values, functions, addParameterDesc);
        }

        /// <summary>
        /// Writes the values as MATLAB-style assignments and returns how many were written. A value
        /// whose first element is NaN is neither written nor counted. Any exception is caught and
        /// turned into -1, including I/O failures and the NotSupportedException for an unknown
        /// CharType. In that case the file may already contain the statements written before the
        /// failure.
        /// </summary>
        public static int save(string path, string description, IEnumerable<ICharValue> values, IEnumerable<A2LFUNCTION> functions, bool addParameterDesc)
        {
            // open splits the joined text on ';' to separate statements, so a semicolon between
            // numbers would cut every array into pieces; a space keeps each array inside one
            // statement.
            const char ColSep = ' '; // attention: instead of semicolon...
            try
            {
                // Passing false for append overwrites an existing file. Encoding.Default is also
                // the encoding open reads with, so text round-trips on the same machine.
                using (var sw = new StreamWriter(path, false, Encoding.Default, Constants.FILE_CACHE))
                {
                    int savedCount = 0;

                    // Header lines start with '%', which open removes as whole-line comments.
                    sw.WriteLine(string.Format("% Created by {0} ({1})", AppName, AppVersion?.ToString()));
                    var dt = DateTime.Now;
                    sw.WriteLine(string.Format("% Created at {0} {1}", dt.ToShortDateString(), dt.ToLongTimeString()));

                    // write comment if exists
                    if (!string.IsNullOrEmpty(description))
                    {
                        // Each description line, split on mEOL only and trimmed of spaces, becomes
                        // its own '% ' comment, so a multi-line description never leaks into the
                        // parsed statements.
                        var lines = description.Split(new string[] { mEOL }, StringSplitOptions.None);
                        for (int i = 0; i < lines.Length; i++)
                        {
                            sw.WriteLine("% " + lines[i].Trim(' '));
                        }
                    }
                    // A blank line separates the header from the first statement.
                    sw.WriteLine();

                    foreach (var value in values)
                    {
                        if (addParameterDesc)
                        {
                            // createParameterDescription always returns at least a line break.
                            // With addParameterDesc set, each statement is therefore preceded by a
                            // blank line and, if the characteristic has a description, by its '% '
                            // lines.
                            var paraDesc = createParameterDescription(value.Characteristic);
                            if (!string.IsNullOrEmpty(paraDesc))
                            {
                                sw.Write(paraDesc);
                            }
                        }
                        // Values whose Characteristic is an A2LCHARACTERISTIC are written
                        // according to their CharType; every other value goes to the flat-array
                        // branch at the end.
                        if (value.Characteristic is A2LCHARACTERISTIC characteristic)
                        {
                            switch (characteristic.CharType)
                            {
                                case CHAR_TYPE.VALUE:
                                    // A NaN in the first element marks a value with no data. The
                                    // continue skips both the output and the savedCount++ below.
                                    if (value.Value is double dval && double.IsNaN(dval))
                                    {
                                        continue;
                                    }
                                    // With a verbal conversion table, the raw number is written
                                    // with the invariant culture, so the decimal separator is
                                    // always '.'; rgxValue's number pattern accepts no other. All
                                    // other scalars use the value's own toSingleValue(true)
                                    // formatting.
                                    if (characteristic.RefCompuMethod.RefCompuTab is A2LCOMPU_VTAB vtab)
                                    {
                                        sw.WriteLine("{0} = {1};", characteristic.Name,((double)value.Value).ToString(CultureInfo.InvariantCulture));
                                    }
                                    else
                                    {
                                        sw.WriteLine(characteristic.Name + " = " + value.toSingleValue(true) + ";");
                                    }
                                    break;

                                case CHAR_TYPE.ASCII:   
                                    // ASCII values are read as a string further down; the NaN
                                    // check only fires when the value is held as a double array
                                    // instead.
                                    if (value.Value is double[] dvals && double.IsNaN(dvals[0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    // Each character is written as its numeric code after a cast
                                    // to byte, so "AB" becomes [65 66]. open reverses this with
                                    // byte.Parse and a cast to char.
                                    var text = (string)value.Value;
                                    for (int i = 0; i < text.Length; i++)
                                    {
                                        sw.Write((byte)text[i]);
                                        if (i < text.Length - 1)
                                        {
                                            sw.Write(ColSep);
                                        }
                                    }
                                    sw.WriteLine("];");
                                    break;

                                case CHAR_TYPE.VAL_BLK: 
                                    if (value.Value is double[] dvals2 && double.IsNaN(dvals2[0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    // A value block is written as one flat space-separated list,
                                    // with no line breaks whatever its length.
                                    var vals = (double[])value.Value;
                                    for (int j = 0; j < vals.Length; j++)
                                    {
                                        sw.Write(vals[j].ToString(CultureInfo.InvariantCulture));
                                        if (j < vals.Length - 1)
                                        {
                                            sw.Write(ColSep);
                                        }
                                    }
                                    sw.WriteLine("];");
                                    break;

                                case CHAR_TYPE.CURVE:
                                    if (value.Value is double[] dvals3 && double.IsNaN(dvals3[0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    var curve = (double[])value.Value;
                                    for (int j = 0; j < curve.Length; j++)
                                    {
                                        sw.Write(curve[j].ToString(CultureInfo.InvariantCulture));
                                        if (j < curve.Length - 1)
                                        {
                                            sw.Write(ColSep);
                                        }
                                    }
                                    sw.WriteLine("];");
                                    // Curves and all higher types are followed by one axis
                                    // statement per axis description, named so that open can
                                    // attach the axes again.
                                    var axisDescrs =  characteristic.getNodeList<A2LAXIS_DESCR>(false);
                                    writeAxisValues(sw, axisDescrs, characteristic, value.AxisValue, addParameterDesc);
                                    break;

                                case CHAR_TYPE.MAP:
                                    if (value.Value is double[,] dvals4 && double.IsNaN(dvals4[0,0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    // The map is written one first-index run per text line. For a
                                    // 3 x 2 map the output is map[0,0] map[1,0] map[2,0], then a
                                    // line break, then map[0,1] map[1,1] map[2,1]. open fills its
                                    // array in the same order, with the first index varying
                                    // fastest.
                                    var map = (double[,])value.Value;
                                    var rows = map.GetLength(0);
                                    var columns = map.GetLength(1);
                                    for (int j = 0; j < columns; j++)
                                    {
                                        for (int k = 0; k < rows; k++)
                                        {
                                            sw.Write(map[k, j].ToString(CultureInfo.InvariantCulture));
                                            if (k < rows - 1)
                                            {
                                                sw.Write(ColSep);
                                            }
                                        }
                                        if (j < columns - 1)
                                        {
                                            // mEOL goes between runs but not after the last one,
                                            // so "];" closes the final line directly.
                                            sw.Write(mEOL);
                                        }
                                    }
                                    sw.WriteLine("];");

                                    axisDescrs = characteristic.getNodeList<A2LAXIS_DESCR>(false);
                                    writeAxisValues(sw, axisDescrs, characteristic, value.AxisValue, addParameterDesc);
                                    break;

                                case CHAR_TYPE.CUBOID:
                                    if (value.Value is double[,,] dvals5 && double.IsNaN(dvals5[0, 0, 0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    // Uses the same layout as the map, with the third index
                                    // outermost: each text line holds one first-index run.
                                    var cuboid = (double[,,])value.Value;
                                    rows = cuboid.GetLength(0);
                                    columns = cuboid.GetLength(1);
                                    var dim3Length = cuboid.GetLength(2);
                                    for (int z = 0; z < dim3Length; z++)
                                    {
                                        for (int j = 0; j < columns; j++)
                                        {
                                            for (int k = 0; k < rows; k++)
                                            {
                                                sw.Write(cuboid[k, j, z].ToString(CultureInfo.InvariantCulture));
                                                if (k < rows - 1)
                                                {
                                                    sw.Write(ColSep);
                                                }
                                            }
                                            // A break is needed whenever any outer index still has
                                            // iterations left, not only the column index. With 2
                                            // columns and 3 layers, a break follows j = 1 for z =
                                            // 0 and z = 1, but not for z = 2.
                                            if (j < columns - 1 || z < dim3Length - 1)
                                            {
                                                sw.Write(mEOL);
                                            }
                                        }
                                    }
                                    sw.WriteLine("];");

                                    axisDescrs = characteristic.getNodeList<A2LAXIS_DESCR>(false);
                                    writeAxisValues(sw, axisDescrs, characteristic, value.AxisValue, addParameterDesc);
                                    break;

                                case CHAR_TYPE.CUBE_4:
                                    if (value.Value is double[,,,] dvals6 && double.IsNaN(dvals6[0, 0, 0, 0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    // Four dimensions are laid out like the cuboid, with the
                                    // fourth index outermost and the first index fastest inside
                                    // each text line.
                                    var cube4 = (double[,,,])value.Value;
                                    rows = cube4.GetLength(0);
                                    columns = cube4.GetLength(1);
                                    dim3Length = cube4.GetLength(2);
                                    var dim4Length = cube4.GetLength(3);
                                    for (int w = 0; w < dim4Length; w++)
                                    {
                                        for (int z = 0; z < dim3Length; z++)
                                        {
                                            for (int j = 0; j < columns; j++)
                                            {
                                                for (int k = 0; k < rows; k++)
                                                {
                                                    sw.Write(cube4[k, j, z, w].ToString(CultureInfo.InvariantCulture));
                                                    if (k < rows - 1)
                                                    {
                                                        sw.Write(ColSep);
                                                    }
                                                }
                                                // A break follows every run except the one where all
                                                // outer indices are at their last position.
                                                if (j < columns - 1 || z < dim3Length - 1 || w < dim4Length - 1)
                                                {
                                                    sw.Write(mEOL);
                                                }
                                            }
                                        }
                                    }
                                    sw.WriteLine("];");

                                    axisDescrs = characteristic.getNodeList<A2LAXIS_DESCR>(false);
                                    writeAxisValues(sw, axisDescrs, characteristic, value.AxisValue, addParameterDesc);
                                    break;

                                case CHAR_TYPE.CUBE_5:
                                    if (value.Value is double[,,,,] dvals7 && double.IsNaN(dvals7[0, 0, 0, 0, 0]))
                                    {
                                        continue;
                                    }
                                    sw.Write(characteristic.Name + " = [");
                                    // Here j walks the fifth dimension and n the first. The write
                                    // cube5[n, m, l, k, j] therefore keeps the first index
                                    // fastest, like the other writers and like open's reader.
                                    var cube5 = (double[,,,,])value.Value;
                                    rows = cube5.GetLength(0);
                                    columns = cube5.GetLength(1);
                                    dim3Length = cube5.GetLength(2);
                                    dim4Length = cube5.GetLength(3);
                                    var dim5Length = cube5.GetLength(4);
                                    for (int j= 0; j < dim5Length; j++)
                                    {
                                        for (int k = 0; k < dim4Length; k++)
                                        {
                                            for (int l = 0; l < dim3Length; l++)
                                            {
                                                for (int m = 0; m < columns; m++)
                                                {
                                                    for (int n = 0; n < rows; n++)
                                                    {
                                                        sw.Write(cube5[n, m, l, k, j].ToString(CultureInfo.InvariantCulture));
                                                        if (n < rows - 1)
                                                        {
                                                            sw.Write(ColSep);
                                                        }
                                                    }
                                                    if (m < columns - 1 || l < dim3Length - 1 || k < dim4Length - 1 || j < dim5Length - 1)
                                                    {
                                                        sw.Write(mEOL);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    sw.WriteLine("];");

                                    axisDescrs = characteristic.getNodeList<A2LAXIS_DESCR>(false);
                                    writeAxisValues(sw, axisDescrs, characteristic, value.AxisValue, addParameterDesc);
                                    break;

                                default:
                                    throw new NotSupportedException(characteristic.CharType.ToString());
                            }
                        }
                        else // no parameter description available: write double array
                        {
                            // Without an A2LCHARACTERISTIC, the value is treated as a double array
                            // and written flat, with no axis statements.
                            if (value.Value is double[] dvals8 && double.IsNaN(dvals8[0]))
                            {
                                continue;
                            }
                            sw.Write(value.Characteristic.Name + " = [");
                            var vals = (double[])value.Value;
                            for (int i = 0; i < vals.Length; i++)
                            {
                                sw.Write(vals[i].ToString(CultureInfo.InvariantCulture));
                                if (i < vals.Length - 1)
                                {
                                    sw.Write(ColSep);
                                }
                            }
                            sw.WriteLine("];");
                        }
                        // Only reached when a statement was written; every NaN case leaves the
                        // loop through continue before this line.
                        savedCount++;
                    }
                    return savedCount;
                }
#pragma warning disable CA1031
            }
#pragma warning restore CA1031
            catch
            {
                // Any failure collapses to -1, so callers cannot tell an I/O error from an
                // unsupported type.
                return -1;
            }
        }

        /// <summary>
        /// Writes one '&lt;name&gt;_&lt;letter&gt;_AXIS = [...];' statement per axis description.
        /// The i-th statement takes its numbers from axisValues[i] and its letter from axesNames,
        /// so a map KL gives KL_X_AXIS and KL_Y_AXIS. axisValues needs an entry for each
        /// description.
        /// </summary>
        static void writeAxisValues(StreamWriter sw, 
            IList<A2LAXIS_DESCR> axisDescrs, 
            A2LCHARACTERISTIC a2l_char, 
            double[][] axisValues,
            bool addParameterDesc)
        {
            const char ColSep = ' '; // attention: instead of semicolon...
            for (int i = 0; i < axisDescrs.Count; i++)
            {
                var axisDescr = axisDescrs[i];
                if (addParameterDesc)
                {
                    // The unit comment is written only when the axis has a unit; otherwise nothing
                    // is written and the statement follows directly.
                    sw.Write(string.IsNullOrEmpty(axisDescr.Unit) ? string.Empty : ("% Unit: " + axisDescr.Unit + Environment.NewLine));
                }
                // open builds this exact name again from the characteristic name and axesNames to
                // pair each axis statement with its characteristic.
                var axisName = string.Format("{0}_{1}_AXIS", a2l_char.Name, axesNames[i]);
                sw.Write(axisName + " = [");
                for (int i2 = 0; i2 < axisValues[i].Length; i2++)
                {
                    sw.Write(axisValues[i][i2].ToString(CultureInfo.InvariantCulture));
                    if (i2 < axisValues[i].Length - 1)
                    {
                        sw.Write(ColSep);
                    }
                }
                sw.WriteLine("];");
            }
        }

        /// <summary>
        /// Open .mat file and update changed characteristics
        /// </summary>
        /// <param name="path">File path</param>
        /// <param name="module">Module</param>
        /// <returns>Conservation</returns>
        public static DataConservation open(string path, A2LMODULE module)
        {
            // The file is opened read-only for a single forward pass and is closed when the stream
            // overload returns.
            using (var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, Constants.FILE_CACHE, FileOptions.SequentialScan))
            {
                return open(fs, module);
            }
        }

        /// <summary>
        /// Open .mat stream and update changed characteristics
        /// </summary>
        /// <param name="stream">Stream</param>
        /// <param name="module">Module</param>
        /// <returns>Conservation</returns>
        public static DataConservation open(Stream stream, A2LMODULE module)
        {
            // The result object collects the parsed values in Values and the rejected curves in
            // SkippedValues.
            var conservation = new MatlabFile();
            // Names are looked up in the whole project's CharDict, not only in this module.
            var recordLayouts = module.getParent<A2LPROJECT>().CharDict;

            // read all lines, skip comment
            var lines = new StringBuilder();
            using (var sr = new StreamReader(stream, Encoding.Default))
            {
                string line;
                // ReadLine returns null at the end of the stream; the ?. keeps Trim from running
                // on null and ends the loop.
                while ((line = sr.ReadLine()?.Trim()) != null)
                {
                    if (!string.IsNullOrEmpty(line))
                    {
                        int i;
                        // Only a line that starts with '%' is dropped, since Substring(0, 0)
                        // empties it. A '%' later in a line leaves the whole line in place.
                        if ((i = line.IndexOfAny(COMMENT_CHAR)) == 0)
                        {
                            line = line.Substring(0, i);
                        }
                        if (!string.IsNullOrEmpty(line))
                        {
                            // Lines are joined with a leading space instead of a line break. A
                            // matrix written over several lines becomes one space-separated list,
                            // and statements stay separated only by ';'.
                            lines.Append(" " + line);
                        }
                    }
                }
            }

            // read characteristics and axis
            var data = new Dictionary<string, ICharValue>();
            var axes = new Dictionary<string, double[]>();
            // RemoveEmptyEntries drops the empty piece after the final ';' and any piece between
            // doubled semicolons.
            var splittedLines = lines.ToString().Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < splittedLines.Length; i++)
            {
                // rgxValue needs whitespace on both sides of '=' and takes either one number or a
                // bracketed list. 'KL = [1 2.5 -3e2]' gives group 1 'KL' and group 2 '[1 2.5
                // -3e2]'. Text that does not fit the pattern is ignored without any entry in
                // SkippedValues.
                var matches = rgxValue.Matches(splittedLines[i]);
                int matchCount = matches.Count;
                for (int j = 0; j < matchCount; j++)
                {
                    Match match = matches[j];
                    string measName = match.Groups[1].Value;
                    A2LRECORD_LAYOUT_REF recordLayout;
                    // A name that is not in CharDict is only used when it is an axis statement for
                    // a known name.
                    if (!recordLayouts.TryGetValue(measName, out recordLayout))
                    {
                        // Seven characters are cut, the length of '_X_AXIS', so 'KL_X_AXIS' maps
                        // back to 'KL'. Axis arrays are stored under their full name and attached
                        // only after every statement is read, so an axis may appear before or
                        // after its characteristic.
                        if (measName.EndsWith("_AXIS") && measName.Length >= 7)
                        {
                            var charName = measName.Substring(0, measName.Length - 7);
                            if (recordLayouts.TryGetValue(charName, out recordLayout))
                            {
                                // Trim strips brackets only at either end of the list; a bare
                                // number has none to strip.
                                var axesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                var axesDigits = axesText.Split(Constants.WS_DELIMITER);
                                var values = new double[axesDigits.Length];
                                for (int k = 0; k < axesDigits.Length; k++)
                                {
                                    values[k] = getDouble(axesDigits[k]);
                                }
                                axes[measName] = values;
                            }
                        }
                    }
                    else
                    {
                        // The axis descriptions and the exchangeable flag of the record layout
                        // decide how many numbers the file must supply for the multi-dimensional
                        // types below.
                        getAxisInfoFromRecordLayout(recordLayout, out var a2l_axisDescrs, out var exchangeable);
                        var a2l_char = recordLayout as A2LCHARACTERISTIC;
                        ICharValue charValue; 
                        // a2l_char is null when the record layout is not an A2LCHARACTERISTIC; the
                        // resulting null CharType falls through to the default case.
                        switch (a2l_char?.CharType)
                        {
                            case CHAR_TYPE.VALUE:
                                charValue = new SingleValue(a2l_char);
                                // A scalar is parsed straight from group 2, without trimming
                                // brackets.
                                charValue.Value = getDouble(match.Groups[2].Value);
                                break;

                            case CHAR_TYPE.ASCII:
                                charValue = new ASCIIValue(a2l_char);
                                var valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                var digits = valuesText.Split(Constants.WS_DELIMITER);
                                var chars = new StringBuilder();
                                for (int k = 0; k < digits.Length; k++)
                                {
                                    // Each token is parsed as a byte and cast to a char, undoing
                                    // save's character-code output.
                                    chars.Append((char)byte.Parse(digits[k]));
                                }
                                charValue.Value = chars.ToString();
                                break;

                            case CHAR_TYPE.VAL_BLK:
                                charValue = new ValBlkValue(a2l_char);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                var doubles1 = new double[digits.Length];
                                for (int k = 0; k < digits.Length; k++)
                                {
                                    doubles1[k] = getDouble(digits[k]);
                                }
                                charValue.Value = doubles1;
                                break;

                            case CHAR_TYPE.CURVE:
                                charValue = new CurveValue(a2l_char);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                // getNoOfValuesToCopy works out the curve length from axis 0, the
                                // exchangeable flag and the number of values found.
                                int valueCount = getNoOfValuesToCopy(a2l_axisDescrs, exchangeable, 0, digits.Length);
                                if (valueCount == 0)
                                {
                                    // A result of 0 is recorded in SkippedValues as XAxisInvalid,
                                    // and the curve is not added.
                                    conservation.SkippedValues.Add(new Tuple<string, ErrorType>(measName, ErrorType.XAxisInvalid));
                                    continue;
                                }
                                if (digits.Length > valueCount)
                                {
                                    // A curve with more numbers than fit is dropped without an
                                    // entry in SkippedValues.
                                    continue;
                                }
                                // With fewer numbers the array keeps its full length: valueCount 8
                                // with 5 numbers leaves curve[5] to curve[7] at 0.
                                var curve = new double[valueCount];
                                for (int k = 0; k < digits.Length; k++)
                                {
                                    curve[k] = getDouble(digits[k]);
                                }
                                charValue.Value = curve;
                                break;

                            case CHAR_TYPE.MAP:
                                charValue = new MapValue(a2l_char);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                // The sizes come from MaxAxisPoints in the description, not from
                                // the file. For example, X=8 and Y=6 accept exactly 48 numbers.
                                var x2 = a2l_axisDescrs[0].MaxAxisPoints;
                                var y2 = a2l_axisDescrs[1].MaxAxisPoints;
                                if (digits.Length != x2 * y2)
                                {
                                    continue; // not match
                                }
                                // digits[i3] fills map[k, j3] with k fastest, matching save's
                                // layout. For X = 3 and Y = 2, digits 0 to 2 go to column j3 = 0
                                // and digits 3 to 5 to j3 = 1.
                                var map = new double[x2, y2];
                                int i3 = 0, j3;
                                for (j3 = 0; j3 < y2; j3++)
                                {
                                    for (int k = 0; k < x2; k++)
                                    {
                                        map[k, j3] = getDouble(digits[i3++]);
                                    }
                                }
                                charValue.Value = map;
                                break;

                            case CHAR_TYPE.CUBOID:
                                charValue = new CuboidValue(a2l_char);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                x2 = a2l_axisDescrs[0].MaxAxisPoints;
                                y2 = a2l_axisDescrs[1].MaxAxisPoints;
                                var z = a2l_axisDescrs[2].MaxAxisPoints;
                                // The count must match the product of all three axis sizes
                                // exactly; a mismatch drops the value without a SkippedValues
                                // entry.
                                if (digits.Length != x2 * y2 * z)
                                {
                                    continue; // not match
                                }
                                var doubles2 = new double[x2, y2, z];
                                i3 = 0;
                                for (int k2 = 0; k2 < z; k2++)
                                {
                                    for (j3 = 0; j3 < y2; j3++)
                                    {
                                        for (int k = 0; k < x2; k++)
                                        {
                                            // i3 walks the flat list once, first index fastest,
                                            // third index outermost.
                                            doubles2[k, j3, k2] = getDouble(digits[i3++]);
                                        }
                                    }
                                }
                                charValue.Value = doubles2;
                                break;

                            case CHAR_TYPE.CUBE_4:
                                charValue = new Cube4Value(a2l_char);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                x2 = a2l_axisDescrs[0].MaxAxisPoints;
                                y2 = a2l_axisDescrs[1].MaxAxisPoints;
                                z = a2l_axisDescrs[2].MaxAxisPoints;
                                var p = a2l_axisDescrs[3].MaxAxisPoints;
                                // As with the cuboid, only an exact count of x2 * y2 * z * p
                                // numbers is accepted.
                                if (digits.Length != x2 * y2 * z * p)
                                {
                                    continue; // not match
                                }
                                var doubles3 = new double[x2, y2, z, p];
                                i3 = 0;
                                for (int k2 = 0; k2 < p; k2++)
                                {
                                    for (int l = 0; l < z; l++)
                                    {
                                        for (j3 = 0; j3 < y2; j3++)
                                        {
                                            for (int k = 0; k < x2; k++)
                                            {
                                                doubles3[k, j3, l, k2] = getDouble(digits[i3++]);
                                            }
                                        }
                                    }
                                }
                                charValue.Value = doubles3;
                                break;

                            case CHAR_TYPE.CUBE_5:
                                charValue = new Cube5Value(a2l_char);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                x2 = a2l_axisDescrs[0].MaxAxisPoints;
                                y2 = a2l_axisDescrs[1].MaxAxisPoints;
                                z = a2l_axisDescrs[2].MaxAxisPoints;
                                p = a2l_axisDescrs[3].MaxAxisPoints;
                                var q = a2l_axisDescrs[4].MaxAxisPoints;
                                // Five axis sizes multiply, so 4 points per axis already require
                                // 1024 numbers.
                                if (digits.Length != x2 * y2 * z * p * q)
                                {
                                    continue; // not match
                                }
                                var doubles4 = new double[x2, y2, z, p, q];
                                i3 = 0;
                                for (int k2 = 0; k2 < q; k2++)
                                {
                                    for (j3 = 0; j3 < p; j3++)
                                    {
                                        for (int l = 0; l < z; l++)
                                        {
                                            for (int m = 0; m < y2; m++)
                                            {
                                                for (int k = 0; k < x2; k++)
                                                {
                                                    // k2 walks the fifth axis, j3 the fourth, l the
                                                    // third, m the second and k the first, so the fill
                                                    // order matches save's fifth-index-outermost output.
                                                    doubles4[k, m, l, j3, k2] = getDouble(digits[i3++]);
                                                }
                                            }
                                        }
                                    }
                                }
                                charValue.Value = doubles4;
                                break;

                            default: // data as valblk
                                // Also reached for record layouts that are not an
                                // A2LCHARACTERISTIC; the numbers are kept as a flat block built on
                                // recordLayout itself.
                                charValue = new ValBlkValue(recordLayout);
                                valuesText = match.Groups[2].Value.Trim(ARRAY_CHAR);
                                digits = valuesText.Split(Constants.WS_DELIMITER);
                                var doubles = new double[digits.Length];
                                for (int k = 0; k < digits.Length; k++)
                                {
                                    doubles[k] = getDouble(digits[k]);
                                }
                                charValue.Value = doubles;
                                break;
                        }
                        // Assigning by indexer means a later statement for the same name replaces
                        // the earlier one.
                        data[measName] = charValue;
                    }
                }
            }

            // update axes of values
            foreach (var kvp in data)
            {
                // The axis count comes from the characteristic's A2LAXIS_DESCR nodes, not from the
                // number of axis statements in the file.
                var numAxes = kvp.Value.Characteristic.getNodeList<A2LAXIS_DESCR>(false).Count;
                if (numAxes >= 1)
                {
                    var axisValues = new double[numAxes][];
                    for (int i = 0; i < numAxes; i++)
                    {
                        var axName = string.Format("{0}_{1}_AXIS", kvp.Key, axesNames[i]);
                        // A missing axis statement leaves a null entry, because TryGetValue sets
                        // its out slot to null when the key is absent.
                        axes.TryGetValue(axName, out axisValues[i]);
                    }
                    kvp.Value.AxisValue = axisValues; // set axis value
                }
            }

            // return changed values
            foreach (var value in data.Values)
            {
                // Only names that appeared in the file and passed their checks end up in Values;
                // characteristics absent from the file are not touched.
                conservation.Values.Add(value);
            }
            return conservation;
        }

        /// <summary>
        /// Builds comment lines from the description, with 'Unit: &lt;unit&gt;' appended after a
        /// '\n' when a unit is set; the unit is left out when the description is empty. The text is
        /// split on Constants.CRLF_DELIMITER with empty pieces removed, and each piece becomes a '%
        /// ' line. The builder starts with Environment.NewLine, so an empty description still
        /// returns a single line break.
        /// </summary>
        static string createParameterDescription(A2LCONVERSION_REF a2lOrigin)
        {
            var splittedDescription = (string.IsNullOrEmpty(a2lOrigin.Description) ? string.Empty : (a2lOrigin.Description + (string.IsNullOrEmpty(a2lOrigin.Unit) ? string.Empty : ("\nUnit: " + a2lOrigin.Unit)))).Split(Constants.CRLF_DELIMITER, StringSplitOptions.RemoveEmptyEntries);
            var sb = new StringBuilder(Environment.NewLine);
            foreach (var str in splittedDescription)
            {
                sb.AppendLine("% " + str);
            }
            return sb.ToString();
        }

        #endregion

        #region Fields

        /// <summary>
        /// open treats '%' as a comment only at the very start of a trimmed line.
        /// </summary>
        static readonly char[] COMMENT_CHAR = new char[] { '%' };
        /// <summary>
        /// Used with Trim, so only the brackets at either end of a value list are removed.
        /// </summary>
        static readonly char[] ARRAY_CHAR = new char[] { '[', ']' };
        /// <summary>
        /// Group 1 is the name. Group 2 is either a bare number made of digits, signs, '.', 'e' or
        /// 'E', or a bracketed list of those characters plus whitespace. Comma decimals and text
        /// such as NaN or Inf cannot match, so such statements are skipped.
        /// </summary>
        static readonly Regex rgxValue = new Regex(@"(\w+)\s+=\s+([-+\d\.eE]+|\[[-+\d\.eE\s]+\])", RegexOptions.None);

        /// <summary>
        /// Axis suffixes by axis position. writeAxisValues and open both index into this array, so
        /// written and looked-up names agree; its five entries cover up to CUBE_5.
        /// </summary>
        static readonly char[] axesNames = new char[] { 'X', 'Y', 'Z', '4', '5' };

        #endregion

    }
}
