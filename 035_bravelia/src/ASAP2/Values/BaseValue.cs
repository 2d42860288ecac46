/*
 * Holds the working value of one A2L characteristic and implements ICharValue over it. The value
 * is a double, a string, or a 1- to 5-dimensional double array, with per-axis point arrays, units
 * and decimal counts kept beside it. Almost every operation first reads CharType and then casts
 * mValue to the array shape that type uses, so the characteristic type and the stored object's
 * shape must agree. Increment and decrement change the stored numbers in place, clamp them to the
 * limits in physical format, and then write the whole value back through
 * CharacteristicValue.setCharacteristicValue. Clipboard export, the paste check and the
 * single-cell text formatting share one grid convention: index -1 on x or y stands for an
 * axis-point row or column or a unit header.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using bravelia.Helpers;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// <i>Base class for all <see cref="A2LCHARACTERISTIC"/> values</i>
    /// </summary>
    public abstract class BaseValue : ICharValue, IComparable<ICharValue>
    {
        #region Fields

        /// <summary>
        /// The characteristic or record-layout reference this value belongs to. Most members
        /// downcast it to A2LCHARACTERISTIC or read its compu method, record layout and limits, so
        /// it must be set before nearly any call.
        /// </summary>
        protected A2LRECORD_LAYOUT_REF mCharacteristic;
        /// <summary>
        /// Tells whether the numbers in mValue and mAxisValue are raw or physical. Clamping to the
        /// characteristic limits happens only for physical, and getNextValue converts between the
        /// two domains based on it.
        /// </summary>
        protected ValueObjectFormat mValueFormat;
        /// <summary>
        /// A double for VALUE, a string for ASCII, double[] for VAL_BLK and CURVE, and double[,] up
        /// to double[,,,,] for MAP through CUBE_5, going by the casts below. Multidimensional
        /// arrays are indexed [x, y, ...].
        /// </summary>
        protected object mValue = null;
        /// <summary>
        /// Axis point arrays, one inner array per axis: index 0 is X, 1 is Y and 2 is Z. The code
        /// reads mAxisValue[0].Length as the column count of curves and maps.
        /// </summary>
        protected double[][] mAxisValue;
        /// <summary>
        /// Per-axis decimal counts and units, indexed like mAxisValue. The formatter uses them for
        /// axis cells, and the map header joins the first two units.
        /// </summary>
        protected int[] mDecimalCountAxis;
        protected string[] mUnitAxis;
        /// <summary>
        /// Number of decimals used when formatting function values, both in ToString and when
        /// forceFmt is set.
        /// </summary>
        protected int mDecimalCount;
        protected string mUnit;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Leaves mCharacteristic null, so it has to be assigned through ICharValue.Characteristic
        /// before any member that dereferences it is called.
        /// </summary>
        public BaseValue()
        {
        }

        /// <summary>
        /// Stores only the reference. The value, the axes, the units and the format are assigned
        /// later through the ICharValue properties.
        /// </summary>
        public BaseValue(A2LRECORD_LAYOUT_REF characteristic)
        {
            mCharacteristic = characteristic;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// A double is printed with exactly mDecimalCount decimals using the invariant culture, and
        /// the unit goes in brackets when one is set. Any other stored object falls back to its
        /// default string form.
        /// </summary>
        public override string ToString()
        {
            if (mValue is double)
            {
                // Example: mValue 1.5, mDecimalCount 2 and mUnit "V" give "Value[V]=1.50". With an
                // empty unit the result is "Value=1.50".
                return !String.IsNullOrEmpty(mUnit) ? String.Format("Value[{0}]={1}", mUnit, ((double)mValue).ToString(String.Format("f{0}", mDecimalCount), CultureInfo.InvariantCulture)) :
                                          String.Format("Value={0}", ((double)mValue).ToString(String.Format("f{0}", mDecimalCount), CultureInfo.InvariantCulture));
            }
            else
            {
                return String.Format("Value={0}", mValue);
            }
        }

        /// <summary>
        /// Whole-value increment or decrement that the ICharValue increment and decrement overloads
        /// without indexes call. Here it only throws, naming the characteristic type, unless a
        /// subclass overrides it.
        /// </summary>
        protected internal virtual bool incrementOrDecrement(IDataFile dataFile, bool increment, int count, IList<string> criterionValues)
        {
            throw new NotImplementedException(((ICharValue)this).CharType.ToString());
        }

        /// <summary>
        /// Index-based counterpart that the cell-selection overloads call. It also throws unless
        /// overridden, so the generic array helpers below are the building blocks an override can
        /// use.
        /// </summary>
        protected internal virtual bool incrementOrDecrement(IDataFile dataFile, bool increment, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
        {
            throw new NotImplementedException(((ICharValue)this).CharType.ToString());
        }

        /// <summary>
        /// Returns the neighbouring valid value for table-based conversions, one step up or down,
        /// in the same raw or physical format as the input. Only TAB_NOINTP and TAB_VERB are
        /// handled, and any other conversion type throws ArgumentException. The count argument of
        /// the callers is not applied here, so each call moves exactly one entry.
        /// </summary>
        protected internal double getNextValue(bool increment, double value, DATA_TYPE dt, A2LCOMPU_METHOD compuMethod)
        {
            // Table lookup without interpolation: the search runs over raw keys, so a physical
            // input is first converted to raw.
            if (compuMethod.ConversionType == CONVERSION_TYPE.TAB_NOINTP)
            {
                if (mValueFormat == ValueObjectFormat.Physical)
                    value = compuMethod.toRaw(dt, value);
                // Keys are read by position, and the first and last are taken as min and max, so
                // the table keys are expected in ascending order.
                var values = ((A2LCOMPU_TAB)compuMethod.RefCompuTab).Values;
                var x = Convert.ToSingle(value);
                var min = values.Keys[0];
                var max = values.Keys[values.Count - 1];

                float val;
                // An input outside the table jumps into it: increment goes to the lowest key and
                // decrement to the highest.
                if (x < min)
                    val = increment ? min : max;
                else if (x > max)
                    val = increment ? min : max;
                else
                {
                    // Walks in raw steps of 1 until it hits an existing key or reaches a bound.
                    // Example with keys {0, 2, 5}: incrementing from 2 tries 3 and 4, then 5 is at
                    // least max, so it returns 5. Decrementing from 2 tries 1, then 0 is at most
                    // min, so it returns 0.
                    while (true)
                    {
                        x += increment ? 1 : -1;
                        if (x >= max) { val = max; break; }
                        if (x <= min) { val = min; break; }
                        if (values.ContainsKey(x)) { val = x; break; }
                    }
                }
                // In physical format the chosen raw key is mapped back to its table value, so the
                // caller gets a value in the same domain it passed in.
                return mValueFormat == ValueObjectFormat.Physical ? values[val] : val;
            }
            else if (compuMethod.ConversionType == CONVERSION_TYPE.TAB_VERB)
            {
                // Verbal table: the value is used directly as an integer key, with no raw or
                // physical conversion.
                if (compuMethod.RefCompuTab is A2LCOMPU_VTAB compuVTab)
                {
                    // Convert.ToInt64 rounds a fractional input to the nearest integer before
                    // stepping.
                    long x = Convert.ToInt64(value);
                    var min = compuVTab.Verbs.Keys[0];
                    var max = compuVTab.Verbs.Keys[compuVTab.Verbs.Count - 1];

                    // Out-of-range inputs wrap into the table the same way as in the TAB_NOINTP
                    // branch.
                    if (x < min)
                        return increment ? min : max;
                    if (x > max)
                        return increment ? min : max;

                    // Steps by 1 until a defined verb key is reached, and stops at the first or
                    // last key. Example with keys {0, 1, 4}: incrementing 1 tries 2 and 3, then
                    // returns 4 as max.
                    do
                    {
                        x += increment ? 1 : -1;
                        if (x >= max) return max;
                        if (x <= min) return min;
                    }
                    while (!compuVTab.Verbs.ContainsKey(x));
                    return x;
                }
                else if (compuMethod.RefCompuTab is A2LCOMPU_VTAB_RANGE compuVTabRange)
                {
                    // Range verbal table: the lookup is done in the physical domain, so raw input
                    // is converted first.
                    if (mValueFormat == ValueObjectFormat.Raw)
                        value = compuMethod.toPhysical(value);
                    double val = 0;

                    // Fallback result is the lower bound of the first verb's first range. It is
                    // used when the current value matches no verb, and with no verbs the result
                    // stays 0.
                    if (compuVTabRange.Verbs.Count > 0)
                        val = compuVTabRange.Verbs.First().Value[0].Min;

                    var verbs = compuVTabRange.Verbs.Keys.ToList();
                    // Finds the position of the verb that the current physical value maps to, by
                    // comparing each key with the table's own toPhysical result.
                    int index = verbs.FindIndex(x => x == compuVTabRange.toPhysical(value));
                    if (index >= 0)
                    {
                        // Moves one verb in the requested direction and clamps the index to the
                        // list, so stepping past either end stays on the first or last verb.
                        index += increment ? 1 : -1;
                        index = Math.Max(0, Math.Min(compuVTabRange.Verbs.Count - 1, index));
                        val = compuVTabRange.Verbs[verbs[index]][0].Min;
                    }
                    // The lower bound of the chosen verb's range is converted back to raw when the
                    // value is stored raw.
                    return mValueFormat == ValueObjectFormat.Physical ? val : compuMethod.toRaw(dt, val);
                }
            }
            // Reached for any other conversion type, and also for TAB_VERB when the referenced
            // table is neither a plain nor a range verbal table.
            throw new ArgumentException("Wrong method called for this conversion type", "compuMethod");
        }

        /// <summary>
        /// Checks whether clipboard text fits this value and parses it into values[column, row],
        /// reading the text from cbString. values stays null on the returns made before
        /// the array is created.
        /// </summary>
        protected internal PasteResult canPasteFromClipboard(string cbString, DataGridViewSelectedCellCollection targetCells, out double[,] values)
        {
            // Only VALUE, VAL_BLK, CURVE and MAP accept text. Table-based conversions are refused
            // because the parsed numbers would not map onto table entries.
            values = null;
            //whitespace-/linebreak-separated values
            switch (((A2LCHARACTERISTIC)mCharacteristic).CharType)
            {
                case CHAR_TYPE.VALUE:
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                case CHAR_TYPE.MAP: break;
                default: return PasteResult.ErrNotSupportedByTargetValue;
            }
            switch (mCharacteristic.RefCompuMethod.ConversionType)
            {
                case CONVERSION_TYPE.TAB_NOINTP:
                case CONVERSION_TYPE.TAB_VERB:
                    return PasteResult.ErrNotSupportedByTargetValue;
                default: break;
            }

            string s = cbString;
            if (String.IsNullOrEmpty(s))
                return PasteResult.ErrSrcFormatNotAvailable;

            // Lines are split on the delimiters in Constants.CRLF_DELIMITER with empty entries
            // dropped, so blank lines and a trailing line break add no rows.
            string[] lines = s.Split(Constants.CRLF_DELIMITER, StringSplitOptions.RemoveEmptyEntries);
            if (lines.Length == 0)
                return PasteResult.ErrSrcFormatNotAvailable;

            // The first line's tab-separated cells fix the column count, and every later line must
            // match it.
            string[] lvals = lines[0].Split('\t');
            int xcnt = lvals.Length;
            // srcData is indexed [column, row], matching the [x, y] layout of map values.
            var srcData = new string[xcnt, lines.Length];

            for (int y = 0; y < lines.Length; y++)
            {
                if (y > 0)
                {
                    lvals = lines[y].Split('\t');
                    // A row with a different number of cells ends the check with
                    // ErrSrcNonQuadratic before any values array exists.
                    if (lvals.Length != xcnt)
                        return PasteResult.ErrSrcNonQuadratic;
                }
                for (int x = 0; x < xcnt; x++)
                    srcData[x, y] = lvals[x];
            }

            //maybe src axis values
            int xaxis = mAxisValue != null && mAxisValue[0].Length + 1 == srcData.GetLength(0) ? 1 : 0;
            // Axis columns and rows are detected by size alone. The first column counts as axis
            // values when the column count is one more than the X axis length. The first row
            // counts as axis values when the row count is one more than the Y axis length, or, for
            // one-axis values, when there are exactly two rows. Example: a curve with 3 axis
            // points and two lines of 4 cells gives xaxis 1 and yaxis 1, leaving a 3 by 1 values
            // array.
            int yaxis = mAxisValue != null && ((mAxisValue.Length == 1 && mAxisValue.Length + 1 == srcData.GetLength(1)) ||
                      (mAxisValue.Length > 1 && mAxisValue[1].Length + 1 == srcData.GetLength(1))) ? 1 : 0;
            // From here on the out parameter is non-null even on a warning or error return.
            values = new double[srcData.GetLength(0) - xaxis, srcData.GetLength(1) - yaxis];

            // With no target cells the rectangle stays empty at (0, 0), so the fit check measures
            // from the first element.
            getBoundingRect(targetCells, out Rectangle rect);

            //check size only
            switch (((A2LCHARACTERISTIC)mCharacteristic).CharType)
            {
                case CHAR_TYPE.VAL_BLK:
                    // VAL_BLK fits when the pasted width does not exceed the block length minus
                    // the selected start column. Example: length 8 with the selection starting at
                    // column 5 allows 3 values.
                    int xsize = targetCells == null || targetCells.Count == 0 ? ((double[])mValue).Length : ((double[])mValue).Length - rect.X;
                    if (values.GetLength(0) > xsize)
                        return PasteResult.WarnDoesNotFit;
                    break;
                case CHAR_TYPE.CURVE:
                case CHAR_TYPE.MAP:
                    // CURVE and MAP measure width against the X axis length rather than the value
                    // array, and MAP also measures height against the Y axis length minus the
                    // start row.
                    xsize = targetCells == null || targetCells.Count == 0 ? mAxisValue[0].Length : mAxisValue[0].Length - rect.X;
                    if (values.GetLength(0) > xsize)
                        return PasteResult.WarnDoesNotFit;
                    if (((A2LCHARACTERISTIC)mCharacteristic).CharType == CHAR_TYPE.MAP)
                    {
                        int ysize = targetCells == null || targetCells.Count == 0 ? mAxisValue[1].Length : mAxisValue[1].Length - rect.Y;
                        if (values.GetLength(1) > ysize)
                            return PasteResult.WarnDoesNotFit;
                    }
                    break;
            }

            //parse source data
            for (int y = yaxis; y < srcData.GetLength(1); y++)
            {
                // Values are written without the detected axis column and row. Any exception from
                // parse2DoubleVal ends the check with ErrSrcWrongValueFormat, leaving the array
                // partly filled.
                try
                {
                    for (int x = xaxis; x < srcData.GetLength(0); x++)
                        values[x - xaxis, y - yaxis] = srcData[x, y].parse2DoubleVal();
                }
                catch
                {
                    return PasteResult.ErrSrcWrongValueFormat;
                }
            }

            // Ok means the text has the right shape and parses. Nothing is written to mValue here.
            return PasteResult.Ok;
        }

        /// <summary>
        /// Builds tab-separated, line-based text for the selected cells or, with no selection, for
        /// the whole value. Only values backed by an A2LCHARACTERISTIC are supported. Cell text
        /// comes from toSingleValue with forceFmt set, so decimals follow the configured counts.
        /// </summary>
        string ICharValue.toClipboardFormat(DataGridViewSelectedCellCollection srcCells)
        {
            var characteristic = mCharacteristic as A2LCHARACTERISTIC;
            if (characteristic == null)
                throw new NotImplementedException(String.Format("Copy to clipboard not supported by {0} type!", mCharacteristic.Type));
            // An empty selection yields a rectangle of width 0. The branches below use that to
            // mean the whole value.
            getBoundingRect(srcCells, out Rectangle selRect);
            var sb = new StringBuilder();
            switch (characteristic.CharType)
            {
                case CHAR_TYPE.VALUE:
                    sb.Append(((ICharValue)this).toSingleValue(true));
                    break;
                case CHAR_TYPE.ASCII:
                    sb.Append((string)mValue);
                    break;
                case CHAR_TYPE.VAL_BLK:
                    var data1 = (double[])mValue;
                    // No selection: the whole block becomes one tab-separated row.
                    if (selRect.Width == 0)
                    {
                        selRect.Location = Point.Empty;
                        selRect.Width = data1.Length;
                    }

                    for (int x = selRect.Left; x < selRect.Right; x++)
                        sb.Append(((ICharValue)this).toSingleValue(x, 0, 0, true) + '\t');
                    sb.Remove(sb.Length - 1, 1);
                    break;
                case CHAR_TYPE.CURVE:
                    var data = (double[])mValue;
                    // For a whole-curve copy, the X axis points go out as an extra first row, one
                    // line above the values.
                    if (selRect.Width == 0)
                    {
                        selRect.Location = Point.Empty;
                        selRect.Width = data.Length;
                        //x axis values as 1st row
                        for (int x = 0; x < data.Length; x++)
                            sb.Append(((ICharValue)this).toSingleValue(x, -1, 0, true) + '\t');
                        sb.Remove(sb.Length - 1, 1);
                        sb.Append(Environment.NewLine);
                    }

                    for (int x = selRect.X; x < selRect.Right; x++)
                        sb.Append(((ICharValue)this).toSingleValue(x, 0, 0, true) + '\t');
                    sb.Remove(sb.Length - 1, 1);
                    break;
                case CHAR_TYPE.MAP:
                    //incl. axis values
                    var data2 = (double[,])mValue;
                    // For a whole-map copy, the first row starts with the unit header cell at (-1,
                    // -1) and is followed by the X axis points.
                    if (selRect.Width == 0)
                    {
                        selRect.Location = Point.Empty;
                        selRect.Width = data2.GetLength(0);
                        selRect.Height = data2.GetLength(1);
                        //x axis values as 1st row
                        sb.Append(((ICharValue)this).toSingleValue(-1, -1, 0, true) + '\t');
                        for (int x = 0; x < data2.GetLength(0); x++)
                            sb.Append(((ICharValue)this).toSingleValue(x, -1, 0, true) + '\t');
                        sb.Remove(sb.Length - 1, 1);
                        sb.Append(Environment.NewLine);
                    }

                    //y axis values in first column
                    for (int y = selRect.Y; y < selRect.Bottom; y++)
                    {
                        // The Y axis column is written only when the selection spans the whole
                        // map, so a partial selection copies bare values.
                        if (selRect.Width == data2.GetLength(0) && selRect.Height == data2.GetLength(1))
                            sb.Append(((ICharValue)this).toSingleValue(-1, y, 0, true) + '\t');

                        //map values
                        for (int x = selRect.X; x < selRect.Right; x++)
                            sb.Append(((ICharValue)this).toSingleValue(x, y, 0, true) + '\t');

                        sb.Remove(sb.Length - 1, 1);
                        sb.Append(Environment.NewLine);
                    }
                    sb.Remove(sb.Length - 1, 1);
                    break;
                case CHAR_TYPE.CUBOID:
                case CHAR_TYPE.CUBE_4:
                case CHAR_TYPE.CUBE_5:
                    // Cuboids and higher cubes have no text layout here, and any other type, such
                    // as an unknown one, is rejected.
                    throw new NotImplementedException(String.Format("Copy to clipboard not supported\nby {0} type!", mCharacteristic.Type));
                default: throw new NotSupportedException(characteristic.CharType.ToString());
            }

            return sb.ToString();
        }

        /// <summary>
        /// Computes the smallest rectangle in column and row indexes that covers all selected
        /// cells. It returns false and Rectangle.Empty for a null or empty selection. Example:
        /// cells at column 2 row 1 and column 4 row 3 give location (2, 1) and size 3 by 3.
        /// </summary>
        public static bool getBoundingRect(DataGridViewSelectedCellCollection cells, out Rectangle contentRect)
        {

            contentRect = Rectangle.Empty;
            if (cells == null || cells.Count == 0)
                return false;

            // Starting at the int extremes makes the first cell set both corners.
            Point start = new Point(int.MaxValue, int.MaxValue);
            Point end = new Point(int.MinValue, int.MinValue);

            for (int i = cells.Count - 1; i >= 0; i--)
            {
                DataGridViewCell cell = cells[i];
                start.X = Math.Min(start.X, cell.ColumnIndex);
                start.Y = Math.Min(start.Y, cell.RowIndex);
                end.X = Math.Max(end.X, cell.ColumnIndex);
                end.Y = Math.Max(end.Y, cell.RowIndex);
            }

            contentRect.Location = start;
            // Width and height are inclusive counts, hence the +1.
            contentRect.Size = new Size(end.X - start.X + 1, end.Y - start.Y + 1);
            return true;
        }


        /// <summary>
        /// Scans the axis from last to first and returns true as soon as a point is greater than
        /// the point after it. Equal neighbours count as ascending.
        /// </summary>
        private bool isAxisNotAscending(int dim)
        {
            double d = double.MaxValue;
            for (int i = mAxisValue[dim].Length - 1; i >= 0; i--)
            {
                double val = mAxisValue[dim][i];
                if (val > d) return true;
                d = val;
            }
            return false;
        }


        internal void checkAxis(int dim)
        {

        }

        /// <summary>
        /// Steps each indexed element of a one-dimensional value and then stores the whole
        /// characteristic. Continuous conversions add the compu method's minimum increment count
        /// times. Table conversions take one getNextValue step whatever count is. Each idx
        /// contributes only idx[0].
        /// </summary>
        protected internal bool incrementOrDecrement<T>(T[] value, IDataFile dataFile, bool increment, int count,
                                                        IEnumerable<int[]> indexes, IList<string> criterionValues = null) where T : struct
        {
            var compuMethod = mCharacteristic.RefCompuMethod;
            var recordLayout = mCharacteristic.RefRecordLayout;
            var increment2 = Double.NaN;

            // increment2 stays NaN for table conversions. The NaN then selects the table step path
            // inside the loop.
            if (compuMethod.ConversionType != CONVERSION_TYPE.TAB_NOINTP && compuMethod.ConversionType != CONVERSION_TYPE.TAB_VERB)
                increment2 = compuMethod.getMinIncrement(mCharacteristic.LowerLimit, mCharacteristic.UpperLimit, mDecimalCount, recordLayout.FncValues.DataType);

            var data = value as double[];
            foreach (var idx in indexes)
            {
                var val = data[idx[0]];

                // Example: increment2 0.1, count 3 and a start of 1.0 give 1.3. With an UpperLimit
                // of 1.2 and physical format, the clamp below turns it into 1.2.
                if (!Double.IsNaN(increment2))
                {//increment by calculated min increment
                    for (int i = 0; i < count; i++)
                        val = increment ? val + increment2 : val - increment2;
                }
                else
                {//use compu method specific increment
                    val = getNextValue(increment, val, recordLayout.FncValues.DataType, compuMethod);
                }

                // Raw values are not clamped, because the limits are physical.
                if (mValueFormat == ValueObjectFormat.Physical)
                    val = Math.Min(mCharacteristic.UpperLimit, Math.Max(mCharacteristic.LowerLimit, val));
                data[idx[0]] = val;
            }

            // The modified array becomes the current value before the write, so the writer sees
            // the new numbers.
            mValue = data;
            // The result of this write is the method's result.
            return CharacteristicValue.setCharacteristicValue(dataFile, (A2LCHARACTERISTIC)mCharacteristic, this, criterionValues);
        }

        /// <summary>
        /// Two-dimensional form of the helper above. It uses idx[0] as x and idx[1] as y and
        /// follows the same step, clamp and write sequence.
        /// </summary>
        protected internal bool incrementOrDecrement<T>(T[,] value, IDataFile dataFile, bool increment, int count,
                                                        IEnumerable<int[]> indexes, IList<string> criterionValues = null) where T : struct
        {
            var compuMethod = mCharacteristic.RefCompuMethod;
            var recordLayout = mCharacteristic.RefRecordLayout;
            var increment2 = Double.NaN;

            if (compuMethod.ConversionType != CONVERSION_TYPE.TAB_NOINTP && compuMethod.ConversionType != CONVERSION_TYPE.TAB_VERB)
                increment2 = compuMethod.getMinIncrement(mCharacteristic.LowerLimit, mCharacteristic.UpperLimit, mDecimalCount, recordLayout.FncValues.DataType);

            var data = value as double[,];
            foreach (var idx in indexes)
            {
                var val = data[idx[0], idx[1]];

                if (!Double.IsNaN(increment2))
                {//increment by calculated min increment
                    for (int i = 0; i < count; i++)
                        val = increment ? val + increment2 : val - increment2;
                }
                else
                {//use compu method specific increment
                    val = getNextValue(increment, val, recordLayout.FncValues.DataType, compuMethod);
                }

                if (mValueFormat == ValueObjectFormat.Physical)
                    val = Math.Min(mCharacteristic.UpperLimit, Math.Max(mCharacteristic.LowerLimit, val));
                data[idx[0], idx[1]] = val;
            }

            mValue = data;
            return CharacteristicValue.setCharacteristicValue(dataFile, (A2LCHARACTERISTIC)mCharacteristic, this, criterionValues);
        }

        /// <summary>
        /// Three-dimensional form, reading idx[0] to idx[2] as x, y and z. It otherwise matches the
        /// one-dimensional helper.
        /// </summary>
        protected internal bool incrementOrDecrement<T>(T[,,] value, IDataFile dataFile, bool increment, int count,
                                                        IEnumerable<int[]> indexes, IList<string> criterionValues = null) where T : struct
        {
            var compuMethod = mCharacteristic.RefCompuMethod;
            var recordLayout = mCharacteristic.RefRecordLayout;
            var increment2 = Double.NaN;

            if (compuMethod.ConversionType != CONVERSION_TYPE.TAB_NOINTP && compuMethod.ConversionType != CONVERSION_TYPE.TAB_VERB)
                increment2 = compuMethod.getMinIncrement(mCharacteristic.LowerLimit, mCharacteristic.UpperLimit, mDecimalCount, recordLayout.FncValues.DataType);

            var data = value as double[,,];
            foreach (var idx in indexes)
            {
                var val = data[idx[0], idx[1], idx[2]];

                if (!Double.IsNaN(increment2))
                {//increment by calculated min increment
                    for (int i = 0; i < count; i++)
                        val = increment ? val + increment2 : val - increment2;
                }
                else
                {//use compu method specific increment
                    val = getNextValue(increment, val, recordLayout.FncValues.DataType, compuMethod);
                }

                if (mValueFormat == ValueObjectFormat.Physical)
                    val = Math.Min(mCharacteristic.UpperLimit, Math.Max(mCharacteristic.LowerLimit, val));
                data[idx[0], idx[1], idx[2]] = val;
            }

            mValue = data;
            return CharacteristicValue.setCharacteristicValue(dataFile, (A2LCHARACTERISTIC)mCharacteristic, this, criterionValues);
        }

        /// <summary>
        /// Steps selected points of one axis and writes the value only if the axis keeps its order.
        /// Limits, compu method, decimals and data type all come from that axis's descriptor and
        /// record layout entry.
        /// </summary>
        private bool incrementOrDecrementAxis(IDataFile file, bool increment, int count, AxisValueType axis,
                                 IEnumerable<int> indexes, IList<string> criterionValues = null)
        {
            var charType = ((ICharValue)this).CharType;
            // Rejects axes the type does not have, relying on the enum order: types before CURVE
            // have no axes, CURVE only X, MAP X and Y, CUBOID up to Z, CUBE_4 up to the fourth
            // axis.
            if ((int)charType < (int)CHAR_TYPE.CURVE || (axis > AxisValueType.XAxis && charType == CHAR_TYPE.CURVE) ||
                (axis > AxisValueType.YAxis && charType == CHAR_TYPE.MAP) || (axis > AxisValueType.ZAxis && charType == CHAR_TYPE.CUBOID) ||
                (axis > AxisValueType._4Axis && charType == CHAR_TYPE.CUBE_4))
                throw new InvalidOperationException(charType.ToString());

            var recLayout = mCharacteristic.RefRecordLayout;
            // Axis descriptors and record layout axis entries are both indexed by the axis enum
            // value, so 0 is X, 1 is Y and so on.
            var axisDescr = mCharacteristic.getNodeList<A2LAXIS_DESCR>(false)[(int)axis];
            var valueMin = axisDescr.LowerLimit;
            var valueMax = axisDescr.UpperLimit;
            var dataType = recLayout.AxisPts[(int)axis].DataType;
            var increment2 = Double.NaN;
            var conTyp = axisDescr.RefCompuMethod.ConversionType;

            if (conTyp != CONVERSION_TYPE.TAB_NOINTP && conTyp != CONVERSION_TYPE.TAB_VERB)
                increment2 = axisDescr.RefCompuMethod.getMinIncrement(valueMin, valueMax, mDecimalCountAxis[(int)axis], dataType);

            // Works on a copy so that a result that breaks the order leaves mAxisValue untouched.
            var axisValue = (double[])mAxisValue[(int)axis].Clone();
            // The direction is taken from the first and last points before editing. A single point
            // counts as increasing.
            var axisIncreasing = axisValue.Length > 1 ? axisValue[0] <= axisValue[axisValue.Length - 1] : true;

            foreach (int idx in indexes)
            {
                var value = axisValue[idx];

                if (!Double.IsNaN(increment2))
                {
                    for (int i = 0; i < count; i++)
                        value = increment ? value + increment2 : value - increment2;
                }
                else
                {//use compu method specific increment
                    value = getNextValue(increment, value, dataType, axisDescr.RefCompuMethod);
                }

                if (mValueFormat == ValueObjectFormat.Physical)
                    value = Math.Min(valueMax, Math.Max(valueMin, value));
                axisValue[idx] = value;
            }
            //check ascending/descending order
            for (int i = 0; i < axisValue.Length; i++)
            {
                // Every point must lie between its neighbours, inclusive. The axis limits stand in
                // for the missing neighbours at both ends, taken in the order of the axis
                // direction.
                var curValue = axisValue[i];
                var prevValue = i > 0 ? axisValue[i - 1] : axisIncreasing ? valueMin : valueMax;
                var nextValue = i < axisValue.Length - 1 ? axisValue[i + 1] : axisIncreasing ? valueMax : valueMin;
                if (axisIncreasing && curValue >= prevValue && curValue <= nextValue) continue;
                if (!axisIncreasing && curValue <= prevValue && curValue >= nextValue) continue;
                // Example: increasing axis [0, 10, 20] with limits 0 to 100. Raising index 1 to 25
                // puts it above its next neighbour 20, so the method returns false and nothing is
                // written.
                return false;
            }

            // The copy replaces the stored axis only after the whole order check passes.
            mAxisValue[(int)axis] = axisValue;
            return CharacteristicValue.setCharacteristicValue(file, (A2LCHARACTERISTIC)mCharacteristic, this, criterionValues);
        }

        #endregion Methods

        #region ICharValue

        A2LRECORD_LAYOUT_REF ICharValue.Characteristic
        {
            get { return mCharacteristic; }
            set { mCharacteristic = value; }
        }

        CHAR_TYPE ICharValue.CharType
        {
            // Any reference that is not an A2LCHARACTERISTIC is treated as VAL_BLK, which decides
            // every type switch in this class.
            get { return mCharacteristic is A2LCHARACTERISTIC ? ((A2LCHARACTERISTIC)mCharacteristic).CharType : CHAR_TYPE.VAL_BLK; }
        }

        ValueObjectFormat ICharValue.ValueFormat
        {
            get { return mValueFormat; }
            set { mValueFormat = value; }
        }

        object ICharValue.Value
        {
            get { return mValue; }
            set { mValue = value; }
        }

        double[][] ICharValue.AxisValue
        {
            get { return mAxisValue; }
            set { mAxisValue = value; }
        }

        int[] ICharValue.DecimalCountAxis
        {
            get { return mDecimalCountAxis; }
            set { mDecimalCountAxis = value; }
        }

        string[] ICharValue.UnitAxis
        {
            get { return mUnitAxis; }
            set { mUnitAxis = value; }
        }

        int ICharValue.DecimalCount
        {
            get { return mDecimalCount; }
            set { mDecimalCount = value; }
        }

        string ICharValue.Unit
        {
            get { return mUnit; }
            set { mUnit = value; }
        }

        /// <summary>
        /// Formats a scalar value as text. Array types return an empty string, and types outside
        /// the listed ones throw.
        /// </summary>
        string ICharValue.toSingleValue(bool forceFmt)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    // Formatting goes through the characteristic using the function values' data
                    // type and the current raw or physical format.
                    return mCharacteristic.toStringValue((double)mValue, mValueFormat, mCharacteristic.RefRecordLayout.FncValues.DataType, forceFmt);
                case CHAR_TYPE.ASCII:
                    return (string)mValue;
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                case CHAR_TYPE.MAP:
                case CHAR_TYPE.CUBOID:
                case CHAR_TYPE.CUBE_4:
                case CHAR_TYPE.CUBE_5:
                    return String.Empty;
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        /// <summary>
        /// Replaces compuMethod and dataType with those that govern axis idx, leaving them
        /// unchanged when nothing applies. Any exception is swallowed, so the caller's function
        /// value conversion stays in effect. A failure after compuMethod is set keeps the new compu
        /// method with the old data type.
        /// </summary>
        private static void getAxisConversion(A2LRECORD_LAYOUT rl, IList<A2LAXIS_DESCR> axisDescr, int idx, ref A2LCOMPU_METHOD compuMethod, ref DATA_TYPE dataType)
        {
            try
            {
                var axis = axisDescr[idx];
                // A shared axis takes its conversion from the referenced curve's axis descriptor
                // and its data type from that curve's first axis points or its X rescale entry.
                if (axis.RefCurveAxisRef != null)
                {//refers to curve or map
                    compuMethod = axis.RefCurveAxisRef.getNode<A2LAXIS_DESCR>(false).RefCompuMethod;
                    var axisPts = axis.RefCurveAxisRef.RefRecordLayout.AxisPts[0] ?? axis.RefCurveAxisRef.RefRecordLayout.AxisRescaleX;
                    dataType = axisPts.DataType;
                }
                else if (axis.RefAxisPtsRef != null)
                {//refers to AXIS_PTS (should never be)
                    compuMethod = axis.RefAxisPtsRef.RefCompuMethod;
                    var axisPts = axis.RefAxisPtsRef.RefRecordLayout.AxisPts[0] ?? axis.RefAxisPtsRef.RefRecordLayout.AxisRescaleX;
                    dataType = axisPts.DataType;
                }
                else
                {//axis_desc
                    compuMethod = axis.RefCompuMethod;
                    // Axis described locally: the data type comes from this record layout's axis
                    // entry or X rescale entry, and only when one exists.
                    var axisPts = rl.AxisPts[idx] ?? rl.AxisRescaleX;
                    if (axisPts != null)
                        dataType = axisPts.DataType;
                }
            }
            catch { }
        }

        /// <summary>
        /// Returns the text of one grid cell. By the convention used here, -1 in x marks the axis
        /// column, -1 in y marks the axis row, and (-1, -1) is the header corner. Axis cells switch
        /// to the axis conversion through getAxisConversion. forceFmt passes the configured decimal
        /// count, and -1 otherwise.
        /// </summary>
        string ICharValue.toSingleValue(int x, int y, int z, bool forceFmt)
        {
            var charType = ((ICharValue)this).CharType;
            var compuMethod = mCharacteristic.RefCompuMethod;
            var recordLayout = mCharacteristic.RefRecordLayout;
            // Function values take their data type from the function value entry, or else from the
            // first axis entry when the layout has none.
            var dt = recordLayout.FncValues != null ? recordLayout.FncValues.DataType : recordLayout.AxisPts[0].DataType;
            var axisDescr = mCharacteristic.getNodeList<A2LAXIS_DESCR>(false);
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    return ((ICharValue)this).toSingleValue(true);
                case CHAR_TYPE.CUBOID:
                    // For cuboids, (-1, -1) returns the Z axis point at index z, so each z layer
                    // shows its Z position in the corner.
                    if (y == -1 && x == -1)
                    {//Z axis values
                        getAxisConversion(recordLayout, axisDescr, 2, ref compuMethod, ref dt);
                        return A2LCONVERSION_REF.toStringValue(mAxisValue[2][z], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCountAxis[2] : -1);
                    }
                    else if (y == -1 && x >= 0)
                    {//X axis values
                        if (x >= mAxisValue[0].Length)
                            return String.Empty;
                        getAxisConversion(recordLayout, axisDescr, 0, ref compuMethod, ref dt);
                        return A2LCONVERSION_REF.toStringValue(mAxisValue[0][x], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCountAxis[0] : -1);
                    }
                    else if (x == -1)
                    {//Y axis values
                        // Corner cell text is both axis units, as "[x unit]/[y unit]".
                        if (y == -1)
                            return String.Concat("[", mUnitAxis[0], "]/[", mUnitAxis[1], "]");
                        if (y >= mAxisValue[1].Length)
                            return String.Empty;
                        getAxisConversion(recordLayout, axisDescr, 1, ref compuMethod, ref dt);
                        return A2LCONVERSION_REF.toStringValue(mAxisValue[1][y], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCountAxis[1] : -1);
                    }
                    else
                    {
                        return A2LCONVERSION_REF.toStringValue(((double[,,])mValue)[x, y, z], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCount : -1);
                    }
                case CHAR_TYPE.MAP:
                    // X axis indexes past the end return an empty string, so a grid wider than the
                    // axis shows blank cells.
                    if (y == -1 && x >= 0)
                    {//X axis values
                        if (x >= mAxisValue[0].Length)
                            return String.Empty;
                        getAxisConversion(recordLayout, axisDescr, 0, ref compuMethod, ref dt);
                        return A2LCONVERSION_REF.toStringValue(mAxisValue[0][x], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCountAxis[0] : -1);
                    }
                    else if (x == -1)
                    {//Y axis values
                        if (y == -1)
                            return String.Concat("[", mUnitAxis[0], "]/[", mUnitAxis[1], "]");
                        if (y >= mAxisValue[1].Length)
                            return String.Empty;
                        getAxisConversion(recordLayout, axisDescr, 1, ref compuMethod, ref dt);
                        return A2LCONVERSION_REF.toStringValue(mAxisValue[1][y], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCountAxis[1] : -1);
                    }
                    else
                    {
                        return A2LCONVERSION_REF.toStringValue(((double[,])mValue)[x, y], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCount : -1);
                    }
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    // For one-dimensional values the -1 column holds labels: the corner shows the
                    // axis unit, or a single space when there is none, and the data row shows the
                    // value unit.
                    if (x == -1)
                    {//Y axis value
                        if (y == -1)
                        {//Unit of axis
                            return mAxisValue != null && !String.IsNullOrEmpty(mUnitAxis[0]) ? mUnitAxis[0] : " ";
                        }
                        else
                        {//physical value
                            return mUnit;
                        }
                    }
                    else
                    {//X axis value
                        if (y == -1)
                        {
                            // A block without axis points labels its columns with the plain index,
                            // for example "0", "1", "2".
                            if (mAxisValue != null)
                            {
                                if (x >= mAxisValue[0].Length)
                                    return String.Empty;
                                getAxisConversion(recordLayout, axisDescr, 0, ref compuMethod, ref dt);
                                return A2LCONVERSION_REF.toStringValue(mAxisValue[0][x], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCountAxis[0] : -1);
                            }
                            return x.ToString();
                        }
                        else
                        {//physical value
                            // Data cells read the one-dimensional array by x only. y and z are
                            // ignored here.
                            return A2LCONVERSION_REF.toStringValue(((double[])mValue)[x], mValueFormat, dt, compuMethod, forceFmt ? mDecimalCount : -1);
                        }
                    }
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        /// <summary>
        /// The increment and decrement overloads come in three families: the whole value, selected
        /// cells given as index arrays, and points of one axis. Each family sets the direction flag
        /// and delegates.
        /// </summary>
        bool ICharValue.increment(IDataFile dataFile, int count, IList<string> criterionValues)
        {
            return incrementOrDecrement(dataFile, true, count, criterionValues);
        }

        bool ICharValue.increment(IDataFile dataFile, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
        {
            return incrementOrDecrement(dataFile, true, count, indexes, criterionValues);
        }

        bool ICharValue.increment(IDataFile dataFile, AxisValueType axis, int count, IEnumerable<int> indexes, IList<string> criterionValues)
        {
            return incrementOrDecrementAxis(dataFile, true, count, axis, indexes, criterionValues);
        }

        bool ICharValue.decrement(IDataFile dataFile, int count, IList<string> criterionValues)
        {
            return incrementOrDecrement(dataFile, false, count, criterionValues);
        }

        bool ICharValue.decrement(IDataFile dataFile, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
        {
            return incrementOrDecrement(dataFile, false, count, indexes, criterionValues);
        }

        bool ICharValue.decrement(IDataFile dataFile, AxisValueType axis, int count, IEnumerable<int> indexes, IList<string> criterionValues)
        {
            return incrementOrDecrementAxis(dataFile, false, count, axis, indexes, criterionValues);
        }

        /// <summary>
        /// Applying pasted text is left to subclasses, and this base form throws.
        /// </summary>
        public virtual PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection cells)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Runs the paste check only and discards the parsed numbers, so the caller gets just the
        /// PasteResult.
        /// </summary>
        PasteResult ICharValue.pasteClipboardStringTest(string cbString, DataGridViewSelectedCellCollection targetCells)
        {
            return canPasteFromClipboard(cbString, targetCells, out double[,] _);
        }

        /// <summary>
        /// Applies the delegate to every element, passing the value argument and the percent flag
        /// through unchanged. Scalars are replaced and arrays are changed in place.
        /// </summary>
        void ICharValue.modifyValue(double newValue, bool treatValueAsPercent, ModifyFuncByValue modifyFunc)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    mValue = modifyFunc((double)mValue, newValue, treatValueAsPercent);
                    break;
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    var data = (double[])mValue;
                    for (int i = 0; i < data.Length; i++)
                        data[i] = modifyFunc(data[i], newValue, treatValueAsPercent);
                    break;
                case CHAR_TYPE.MAP:
                    // Loops follow the array's own dimensions, so the first index runs over
                    // GetLength(0) whatever its loop variable is called.
                    var data2 = (double[,])mValue;
                    for (int y = 0; y < data2.GetLength(0); y++)
                        for (int x = 0; x < data2.GetLength(1); x++)
                            data2[y, x] = modifyFunc(data2[y, x], newValue, treatValueAsPercent);
                    break;
                case CHAR_TYPE.CUBOID:
                    var data3 = (double[,,])mValue;
                    for (int y = 0; y < data3.GetLength(0); y++)
                        for (int x = 0; x < data3.GetLength(1); x++)
                            for (int z = 0; z < data3.GetLength(2); z++)
                                data3[y, x, z] = modifyFunc(data3[y, x, z], newValue, treatValueAsPercent);
                    break;
                case CHAR_TYPE.CUBE_4:
                    var data4 = (double[,,,])mValue;
                    for (int y = 0; y < data4.GetLength(0); y++)
                        for (int x = 0; x < data4.GetLength(1); x++)
                            for (int z = 0; z < data4.GetLength(2); z++)
                                for (int a = 0; a < data4.GetLength(3); a++)
                                    data4[y, x, z, a] = modifyFunc(data4[y, x, z, a], newValue, treatValueAsPercent);
                    break;
                case CHAR_TYPE.CUBE_5:
                    var data5 = (double[,,,,])mValue;
                    for (int y = 0; y < data5.GetLength(0); y++)
                        for (int x = 0; x < data5.GetLength(1); x++)
                            for (int z = 0; z < data5.GetLength(2); z++)
                                for (int a = 0; a < data5.GetLength(3); a++)
                                    for (int b = 0; b < data5.GetLength(4); b++)
                                        data5[y, x, z, a, b] = modifyFunc(data5[y, x, z, a, b], newValue, treatValueAsPercent);
                    break;
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        /// <summary>
        /// Applies the delegate only at the given index tuples, using as many entries of each tuple
        /// as the array has dimensions. Scalars and other types throw NotImplementedException.
        /// </summary>
        void ICharValue.modifyValue(double newValue, bool treatValueAsPercent, ModifyFuncByValue modifyFunc, IEnumerable<int[]> indexes)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    var data = (double[])mValue;
                    foreach (var idx in indexes)
                        data[idx[0]] = modifyFunc(data[idx[0]], newValue, treatValueAsPercent);
                    break;
                case CHAR_TYPE.MAP:
                    var data2 = (double[,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data2[idx[0], idx[1]];
                        data2[idx[0], idx[1]] = modifyFunc(val, newValue, treatValueAsPercent);
                    }
                    break;
                case CHAR_TYPE.CUBOID:
                    var data3 = (double[,,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data3[idx[0], idx[1], idx[2]];
                        data3[idx[0], idx[1], idx[2]] = modifyFunc(val, newValue, treatValueAsPercent);
                    }
                    break;
                case CHAR_TYPE.CUBE_4:
                    var data4 = (double[,,,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data4[idx[0], idx[1], idx[2], idx[3]];
                        data4[idx[0], idx[1], idx[2], idx[3]] = modifyFunc(val, newValue, treatValueAsPercent);
                    }
                    break;
                case CHAR_TYPE.CUBE_5:
                    var data5 = (double[,,,,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data5[idx[0], idx[1], idx[2], idx[3], idx[4]];
                        data5[idx[0], idx[1], idx[2], idx[3], idx[4]] = modifyFunc(val, newValue, treatValueAsPercent);
                    }
                    break;
                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Like the value-based form, but the delegate receives the characteristic instead of a
        /// value and percent flag, so it can read limits or conversions itself.
        /// </summary>
        void ICharValue.modifyValue(ModifyFunc modifyFunc)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    mValue = modifyFunc((double)mValue, mCharacteristic);
                    break;
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    var data = (double[])mValue;
                    for (int i = 0; i < data.Length; i++)
                        data[i] = modifyFunc(data[i], mCharacteristic);
                    break;
                case CHAR_TYPE.MAP:
                    var data2 = (double[,])mValue;
                    for (int y = 0; y < data2.GetLength(0); y++)
                        for (int x = 0; x < data2.GetLength(1); x++)
                            data2[y, x] = modifyFunc(data2[y, x], mCharacteristic);
                    break;
                case CHAR_TYPE.CUBOID:
                    var data3 = (double[,,])mValue;
                    for (int y = 0; y < data3.GetLength(0); y++)
                        for (int x = 0; x < data3.GetLength(1); x++)
                            for (int z = 0; z < data3.GetLength(2); z++)
                                data3[y, x, z] = modifyFunc(data3[y, x, z], mCharacteristic);
                    break;
                case CHAR_TYPE.CUBE_4:
                    var data4 = (double[,,,])mValue;
                    for (int y = 0; y < data4.GetLength(0); y++)
                        for (int x = 0; x < data4.GetLength(1); x++)
                            for (int z = 0; z < data4.GetLength(2); z++)
                                for (int a = 0; a < data4.GetLength(3); a++)
                                    data4[y, x, z, a] = modifyFunc(data4[y, x, z, a], mCharacteristic);
                    break;
                case CHAR_TYPE.CUBE_5:
                    var data5 = (double[,,,,])mValue;
                    for (int y = 0; y < data5.GetLength(0); y++)
                        for (int x = 0; x < data5.GetLength(1); x++)
                            for (int z = 0; z < data5.GetLength(2); z++)
                                for (int a = 0; a < data5.GetLength(3); a++)
                                    for (int b = 0; b < data5.GetLength(4); b++)
                                        data5[y, x, z, a, b] = modifyFunc(data5[y, x, z, a, b], mCharacteristic);
                    break;
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        /// <summary>
        /// Index-based form of the characteristic-aware modify, with the same per-type tuple use
        /// and the same refusal of scalars.
        /// </summary>
        void ICharValue.modifyValue(ModifyFunc modifyFunc, IEnumerable<int[]> indexes)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    var data = (double[])mValue;
                    foreach (var idx in indexes)
                        data[idx[0]] = modifyFunc(data[idx[0]], mCharacteristic);
                    break;
                case CHAR_TYPE.MAP:
                    var data2 = (double[,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data2[idx[0], idx[1]];
                        data2[idx[0], idx[1]] = modifyFunc(val, mCharacteristic);
                    }
                    break;
                case CHAR_TYPE.CUBOID:
                    var data3 = (double[,,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data3[idx[0], idx[1], idx[2]];
                        data3[idx[0], idx[1], idx[2]] = modifyFunc(val, mCharacteristic);
                    }
                    break;
                case CHAR_TYPE.CUBE_4:
                    var data4 = (double[,,,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data4[idx[0], idx[1], idx[2], idx[3]];
                        data4[idx[0], idx[1], idx[2], idx[3]] = modifyFunc(val, mCharacteristic);
                    }
                    break;
                case CHAR_TYPE.CUBE_5:
                    var data5 = (double[,,,,])mValue;
                    foreach (var idx in indexes)
                    {
                        var val = data5[idx[0], idx[1], idx[2], idx[3], idx[4]];
                        data5[idx[0], idx[1], idx[2], idx[3], idx[4]] = modifyFunc(val, mCharacteristic);
                    }
                    break;
                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Sets a scalar. For array types the same call writes the element at index 0.
        /// </summary>
        void ICharValue.setFncValue(double value)
        {
            ((ICharValue)this).setFncValue(value, 0, 0, 0);
        }

        /// <summary>
        /// Writes one function value. CUBE_4, CUBE_5 and ASCII are not handled and throw
        /// NotSupportedException.
        /// </summary>
        void ICharValue.setFncValue(double value, int x, int y, int z)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    mValue = value;
                    break;
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    ((double[])mValue)[x] = value;
                    break;
                case CHAR_TYPE.MAP:
                    ((double[,])mValue)[x, y] = value;
                    break;
                case CHAR_TYPE.CUBOID:
                    ((double[,,])mValue)[x, y, z] = value;
                    break;
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        /// <summary>
        /// Casts the stored object directly to T, so T must match its exact runtime type, such as
        /// double[,] for a map, or the cast fails.
        /// </summary>
        T ICharValue.getFncValue<T>()
        {
            return (T)mValue;
        }

        /// <summary>
        /// Valid only when the stored object is a double, which in practice means VALUE.
        /// </summary>
        double ICharValue.getFncValue()
        {
            return (double)mValue;
        }

        /// <summary>
        /// Reads one function value by type. Coordinates beyond the array's rank are ignored.
        /// </summary>
        double ICharValue.getFncValue(int x, int y, int z)
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    return (double)mValue;
                case CHAR_TYPE.ASCII:
                    // ASCII returns the character at position x as its numeric code.
                    return ((string)mValue)[x];
                case CHAR_TYPE.VAL_BLK:
                case CHAR_TYPE.CURVE:
                    return ((double[])mValue)[x];
                case CHAR_TYPE.MAP:
                    return ((double[,])mValue)[x, y];
                case CHAR_TYPE.CUBOID:
                    return ((double[,,])mValue)[x, y, z];
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        /// <summary>
        /// This is an iterator, so the type check and any NotSupportedException happen on the first
        /// MoveNext, not when the method is called.
        /// </summary>
        public IEnumerable<double> GetFncValuesEnumerator()
        {
            var charType = ((ICharValue)this).CharType;
            switch (charType)
            {
                case CHAR_TYPE.VALUE:
                    yield return (double)mValue;
                    break;
                case CHAR_TYPE.VAL_BLK:
                    var axis1Len = ((double[])mValue).Length;
                    for (int x = 0; x < axis1Len; x++)
                        yield return ((double[])mValue)[x];
                    break;
                case CHAR_TYPE.CURVE:
                    axis1Len = ((double[])mValue).Length;
                    for (int x = 0; x < axis1Len; x++)
                        yield return ((double[])mValue)[x];
                    break;
                case CHAR_TYPE.MAP:
                    // Map values are yielded row by row, with x varying fastest. The loop bounds
                    // come from the axis lengths rather than from the array.
                    axis1Len = mAxisValue[1].Length;
                    var axis2Len = mAxisValue[0].Length;
                    for (int y = 0; y < axis1Len; y++)
                        for (int x = 0; x < axis2Len; x++)
                            yield return ((double[,])mValue)[x, y];
                    break;
                case CHAR_TYPE.CUBOID:
                    // Cuboid order is z outermost, then y, then x innermost.
                    axis1Len = mAxisValue[2].Length;
                    axis2Len = mAxisValue[1].Length;
                    var axis3Len = mAxisValue[0].Length;
                    for (int z = 0; z < axis1Len; z++)
                        for (int y = 0; y < axis2Len; y++)
                            for (int x = 0; x < axis3Len; x++)
                                yield return ((double[,,])mValue)[x, y, z];
                    break;
                default:
                    throw new NotSupportedException(charType.ToString());
            }
        }

        #endregion ICharValue

        #region iComparable<ICharValue>

        /// <summary>
        /// Orders scalar values by their number. Every non-scalar value sorts before every scalar,
        /// and two non-scalars compare equal.
        /// </summary>
        public int CompareTo(ICharValue other)
        {
            if (this == other)
                return 0;
            var charType1 = ((ICharValue)this).CharType;
            var charType2 = other.CharType;
            // Example: a CURVE against a VALUE gives -1, and VALUE 3 against VALUE 5 gives -1 from
            // double.CompareTo.
            if (charType1 != CHAR_TYPE.VALUE && charType2 != CHAR_TYPE.VALUE)
                return 0;
            if (charType1 != CHAR_TYPE.VALUE)
                return -1;
            if (charType2 != CHAR_TYPE.VALUE)
                return 1;

            // Both sides are scalars at this point, so both stored objects are expected to be
            // doubles.
            var val1 = (double)mValue;
            var val2 = (double)other.Value;
            return val1.CompareTo(val2);
        }

        #endregion iComparable<ICharValue>
    }
}
