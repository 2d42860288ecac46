/*
 * Handles a MAP value: two axes plus a two-dimensional value array held as double[,], where
 * dimension 0 follows the X axis and dimension 1 follows the Y axis. Stepping is handed to the
 * BaseValue helper for double[,]. Paste copies the parsed clipboard block onto the map at the
 * top-left corner of the selection. ToString prints the X axis line, a Y header line, and then one
 * line per Y axis point.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// Implements ASAP2 MAP value object.
    /// </summary>
    public sealed class MapValue : BaseValue
    {
        public MapValue() : base() { }

        public MapValue(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic)
        { }

        protected internal override bool incrementOrDecrement(IDataFile dataFile, bool increment, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
            => incrementOrDecrement((double[,])mValue, dataFile, increment, count, indexes, criterionValues);

        /// <summary>
        /// Places the parsed block with its corner at the selection's bounding rectangle. For
        /// example, with X 1 and Y 2, values[0,0] goes to vals[1,2] and values[1,0] goes to
        /// vals[2,2].
        /// </summary>
        public override PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection targetCells)
        {
            PasteResult result;
            if ((result = canPasteFromClipboard(cbString, targetCells, out double[,] values)) != PasteResult.Ok) return result;
            getBoundingRect(targetCells, out Rectangle boundingRect);
            double[,] vals = (double[,])mValue;
            for (int i = 0; i < values.GetLength(1); i++)
            {
                for (int j = 0; j < values.GetLength(0); j++) vals[j + boundingRect.X, i + boundingRect.Y] = values[j, i];
            }
            CharacteristicValue.setValue(dataFile, this, null);
            return PasteResult.Ok;
        }

        public override string ToString()
        {
            StringBuilder builder = new StringBuilder(string.IsNullOrEmpty(mUnitAxis[0]) ? "X\t\t" : ("X[" + mUnitAxis[0] + "]\t\t"));
            double[] axis = mAxisValue[0];
            string format = $"f{mDecimalCountAxis[0]}";
            for (int i = 0; i < axis.Length; i++) builder.Append(axis[i].ToString(format, CultureInfo.InvariantCulture) + ",");
            builder.Remove(builder.Length - 1, 1);
            // Picks one of four Y header forms, depending on whether the value unit and the Y axis
            // unit are set. The value unit, when set, appears after two tabs in brackets.
            if (string.IsNullOrEmpty(mUnit))
            {
                if (string.IsNullOrEmpty(mUnitAxis[1])) builder.Append("\nY");
                else builder.Append($"\nY[{mUnitAxis[1]:5}]");
            }
            else if (string.IsNullOrEmpty(mUnitAxis[1])) builder.Append("\nY\t\t[" + mUnit + "]");
            else builder.Append($"\nY[{mUnitAxis[1]:5}]\t\t[{mUnit}]");
            // The Y axis labels use their own decimal count, separate from that of the X axis and
            // of the values.
            string format1 = $"f{mDecimalCountAxis[1]}";
            double[,] vals = (double[,])mValue;
            format = $"f{mDecimalCount}";
            // Each output line j holds every X column of row j. The row starts with Y axis value
            // j, followed by two tabs.
            for (int j = 0; j < vals.GetLength(1); j++)
            {
                for (int i = 0; i < vals.GetLength(0); i++)
                {
                    if (i == 0) builder.Append("\n" + mAxisValue[1][j].ToString(format1, CultureInfo.InvariantCulture) + "\t\t");
                    builder.Append(vals[i, j].ToString(format, CultureInfo.InvariantCulture) + ",");
                }
                // Removes the comma after the last value of each row before the next row starts.
                builder.Remove(builder.Length - 1, 1);
            }
            return builder.ToString();
        }
    }

}
