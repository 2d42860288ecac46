/*
 * Handles a scalar characteristic, with mValue holding one double. Stepping reads the conversion
 * method and the record layout of the referenced characteristic to choose the next value, then
 * writes through CharacteristicValue. Paste keeps only the first parsed cell.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace bravelia.ASAP2.Values
{
    public sealed class SingleValue : BaseValue
    {
        public SingleValue() : base() { }

        public SingleValue(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic) { }

        /// <summary>
        /// Table conversions (TAB_INTP, TAB_NOINTP) move once through getNextValue, and count is
        /// not used in that branch. Other conversions add or subtract the smallest step count
        /// times. For example, value 10, step 0.5, count 3 and increment give 11.5.
        /// </summary>
        protected internal override bool incrementOrDecrement(IDataFile dataFile, bool increment, int count,
            IList<string> criterionValues)
        {
            A2LCOMPU_METHOD compuMethod = mCharacteristic.RefCompuMethod;
            A2LRECORD_LAYOUT recordLayout = mCharacteristic.RefRecordLayout;
            double value = (double)mValue;
            switch (compuMethod.ConversionType)
            {
                case CONVERSION_TYPE.TAB_INTP:
                case CONVERSION_TYPE.TAB_NOINTP:
                    value = getNextValue(increment, value, recordLayout.FncValues.DataType, compuMethod);
                    break;
                default:
                    double minIncrement = compuMethod.getMinIncrement(
                        mCharacteristic.LowerLimit, mCharacteristic.UpperLimit, mDecimalCount, recordLayout.FncValues.DataType);
                    for (int i = 0; i < count; i++) value = increment ? value + minIncrement : value - minIncrement;
                    break;
            }
            // Only physical values are clamped to the characteristic limits, so at a limit the
            // value stops moving. Raw values are stored as stepped.
            if (mValueFormat == bravelia.Helpers.ValueObjectFormat.Physical)
            {
                value = Math.Min(mCharacteristic.UpperLimit, Math.Max(mCharacteristic.LowerLimit, value));
            }
            // Returns false without writing anything when the step left the value unchanged, for
            // example when the value already sat at a limit and clamping pulled it back.
            if (value == (double)mValue) return false;
            mValue = value;
            // Requires the reference to be an A2LCHARACTERISTIC for this cast. The result of the
            // write is what the method returns.
            return CharacteristicValue.setCharacteristicValue(dataFile, (A2LCHARACTERISTIC)mCharacteristic, this, criterionValues);
        }

        public override PasteResult pasteClipboardString(string cbString, IDataFile dataFile,
            DataGridViewSelectedCellCollection targetCells)
        {
            PasteResult result;
            if ((result = canPasteFromClipboard(cbString, targetCells, out double[,] values)) != PasteResult.Ok) return result;
            // Only the top-left pasted cell is used, and any further pasted cells are ignored.
            mValue = values[0, 0];
            CharacteristicValue.setValue(dataFile, this, null);
            return PasteResult.Ok;
        }
    }

}
