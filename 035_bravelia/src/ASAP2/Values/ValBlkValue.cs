/*
 * Handles a VALUE_BLK value, a one-dimensional block held in mValue as double[] or, for text
 * blocks, string[]. Stepping and pasting work on double[], and paste follows the same
 * fill-from-left-column rule as a curve. ToString lists the entries eight per line under a header
 * that names the unit when one is set.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using System.Globalization;
using bravelia.Helpers;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// Implements ASAP2 VALUE_BLK value object.
    /// </summary>
    public sealed class ValBlkValue : BaseValue
    {
        public ValBlkValue() : base() { }

        public ValBlkValue(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic) { }

        protected internal override bool incrementOrDecrement(IDataFile dataFile, bool increment, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
            => incrementOrDecrement((double[])mValue, dataFile, increment, count, indexes, criterionValues);

        public override PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection targetCells)
        {
            PasteResult result;
            if ((result = canPasteFromClipboard(cbString, targetCells, out double[,] values)) != PasteResult.Ok) return result;
            getBoundingRect(targetCells, out Rectangle boundingRect);
            double[] vals = (double[])mValue;
            // Pasted values, read row by row, fill consecutive entries from the selection's left
            // column, e.g. X 2 and three values fill entries 2 to 4.
            int cols = values.GetLength(0);
            // Checks the room left from the start index. For example, 4 entries with X 2 leave
            // room for 2 values, so pasting 3 returns WarnDoesNotFit.
            if (values.Length > vals.Length - boundingRect.X) return PasteResult.WarnDoesNotFit;
            for (int i = 0; i < values.Length; i++) vals[i + boundingRect.X] = values[i % cols, i / cols];
            CharacteristicValue.setValue(dataFile, this, null);
            return PasteResult.Ok;
        }

        public override string ToString()
        {
            StringBuilder builder = new StringBuilder(((string.IsNullOrEmpty(mUnit)) ? ("Values=\n") : ("Values[" + mUnit + "]=\n")));
            // Text blocks are printed as they are, while numeric blocks use the fixed-point
            // decimal count.
            if (mValue is string[])
            {
                string[] vals = (string[])mValue;
                for (int i = 0; i < vals.Length; i++)
                {
                    builder.Append(vals[i] + ",");
                    // After every 8th entry, the comma just added is swapped for a line break, so
                    // 10 entries print as a line of 8 and a line of 2.
                    if ((i + 1) % 8 == 0)
                    {
                        builder.Remove(builder.Length - 1, 1);
                        builder.Append("\n");
                    }
                }
            }
            else
            {
                double[] vals = (double[])mValue;
                string format = $"f{mDecimalCount}";
                for (int i = 0; i < vals.Length; i++)
                {
                    builder.Append(vals[i].ToString(format, CultureInfo.InvariantCulture) + ",");
                    if ((i + 1) % 8 == 0)
                    {
                        builder.Remove(builder.Length - 1, 1);
                        builder.Append("\n");
                    }
                }
            }
            // Removes the last character, which is the final comma, or the final line break when
            // the count is a multiple of 8.
            builder.Remove(builder.Length - 1, 1);
            return builder.ToString();
        }
    }

}
