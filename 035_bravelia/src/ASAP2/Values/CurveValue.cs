/*
 * Handles a CURVE value: one axis array plus a one-dimensional value array held in mValue as
 * double[]. Stepping is handed to the BaseValue helper for double[]. Paste parses the clipboard
 * with canPasteFromClipboard and writes the cells in a line starting at the selection's left
 * column. ToString renders an axis line and a values line, each formatted with its own decimal
 * count.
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
    /// Implements ASAP2 CURVE value object.
    /// </summary>
    public sealed class CurveValue : BaseValue
    {
        public CurveValue() : base() { }

        public CurveValue(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic)
        { }

        protected internal override bool incrementOrDecrement(IDataFile dataFile, bool increment, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
            => incrementOrDecrement((double[])mValue, dataFile, increment, count, indexes, criterionValues);

        /// <summary>
        /// Returns the check result unchanged when the clipboard text cannot be pasted onto the
        /// selected cells, and leaves the value untouched in that case.
        /// </summary>
        public override PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection targetCells)
        {
            PasteResult result;
            if ((result = canPasteFromClipboard(cbString, targetCells, out double[,] values)) != PasteResult.Ok) return result;
            getBoundingRect(targetCells, out Rectangle boundingRect);
            double[] vals = (double[])mValue;
            // Pasted values, read row by row, fill consecutive entries from the selection's left column.
            int cols = values.GetLength(0);
            // Rejects pastes that would run past the end. For example, with 8 entries, X 6 and 3
            // pasted values, 3 > 2 gives WarnDoesNotFit and nothing is written.
            if (values.Length > vals.Length - boundingRect.X) return PasteResult.WarnDoesNotFit;
            // Dimension 0 of values is the column. With 2 columns, i = 3 reads values[1,1] and
            // lands at entry X + 3.
            for (int i = 0; i < values.Length; i++) vals[i + boundingRect.X] = values[i % cols, i / cols];
            CharacteristicValue.setValue(dataFile, this, null);
            return PasteResult.Ok;
        }

        public override string ToString()
        {
            // The header shows the axis unit in brackets only when one is set.
            StringBuilder builder = new StringBuilder(string.IsNullOrEmpty(mUnitAxis[0]) ? "Axis\t" : $"Axis[{mUnitAxis[0]:20}]\t");
            double[] axis = mAxisValue[0];
            // Builds a fixed-point format from the axis decimal count. For example, 2 gives "f2",
            // so 1.5 prints as "1.50", always with a dot because of the invariant culture.
            string format = $"f{mDecimalCountAxis[0]}";
            for (int i = 0; i < axis.Length; i++) builder.Append(axis[i].ToString(format, CultureInfo.InvariantCulture) + ",");
            // Drops the trailing comma that the loop leaves after the last axis value.
            builder.Remove(builder.Length - 1, 1);
            if (string.IsNullOrEmpty(mUnit)) builder.Append("\nValues\t");
            else builder.Append($"\nValues[{mUnit:20}]\t");
            double[] vals = (double[])mValue;
            format = $"f{mDecimalCount}";
            for (int i = 0; i < vals.Length; i++) builder.Append(vals[i].ToString(format, CultureInfo.InvariantCulture) + ",");
            // Drops the trailing comma after the last value.
            builder.Remove(builder.Length - 1, 1);
            return builder.ToString();
        }
    }

}
