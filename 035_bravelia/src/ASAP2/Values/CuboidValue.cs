/*
 * CUBOID value object with three-dimensional values. Stepping goes to the BaseValue helper for
 * double[,,], and ToString returns an empty string.
 */
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// Implements ASAP2 CUBOID value object.
    /// </summary>
    public sealed class CuboidValue : BaseValue
    {
        public CuboidValue() : base() { }

        public CuboidValue(A2LRECORD_LAYOUT_REF characteristic) :
            base(characteristic)
        { }

        /// <summary>
        /// Casts mValue to double[,,] before it forwards the step. Any other shape of mValue throws
        /// InvalidCastException at this point.
        /// </summary>
        protected internal override bool incrementOrDecrement(IDataFile dataFile, bool increment, int count, IEnumerable<int[]> indexes, IList<string> criterionValues)
            => incrementOrDecrement((double[,,])mValue, dataFile, increment, count, indexes, criterionValues);

        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();
            return builder.ToString();
        }
    }

}
