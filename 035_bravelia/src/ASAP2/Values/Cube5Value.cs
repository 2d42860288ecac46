/*
 * CUBE_5 value object that takes all of its behaviour from BaseValue except ToString, which
 * returns an empty string.
 */
using System.Text;
using System.Windows.Forms;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// Implements ASAP2 CUBE_5 value object.
    /// </summary>
    public sealed class Cube5Value : BaseValue
    {
        public Cube5Value() : base() { }

        public Cube5Value(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic)
        { }

        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();
            return builder.ToString();
        }
    }
}
