/*
 * Holds an ASCII characteristic value, whose paste takes the clipboard text as a whole instead of
 * parsing it into numbers.
 */
using System.Windows.Forms;

namespace bravelia.ASAP2.Values
{
    public sealed class ASCIIValue : BaseValue
    {
        public ASCIIValue() : base() { }

        public ASCIIValue(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic) { }

        /// <summary>
        /// Stores the raw clipboard text as the value without splitting it and ignores the target
        /// cells. It then writes the value through setValue and always returns Ok.
        /// </summary>
        public override PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection targetCells)
        {
            mValue = cbString;
            CharacteristicValue.setValue(dataFile, this, null);
            return PasteResult.Ok;
        }

    }
}
