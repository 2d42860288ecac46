using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2.Values
{
    /// <summary>
    /// Base class for reading/writing parameter values from/into given data.
    /// </summary>
    public abstract class DataConservation
    {
        /// <summary>
        /// Types of errors occurring during reading/writing parameter values.
        /// </summary>
        public enum ErrorType
        {
            /// <summary>Not found</summary>
            [Description("Not found")]
            NotFound = 0,
            /// <summary>Not supported</summary>
            [Description("Not supported")]
            NotSupported = 1,
            /// <summary>Format error</summary>
            [Description("Format error")]
            Format = 2,
            /// <summary>Type incompatible</summary>
            [Description("Type incompatible")]
            TypeDiffers = 3,
            /// <summary>No of elements differ</summary>
            [Description("No of elements differ")]
            NoOfElementsDiffers = 4,
            /// <summary>X Axis invalid</summary>
            [Description("X Axis invalid")]
            XAxisInvalid = 5,
            /// <summary>Y Axis invalid</summary>
            [Description("Y Axis invalid")]
            YAxisInvalid = 6,
            /// <summary>Z Axis invalid</summary>
            [Description("Z Axis invalid")]
            ZAxisInvalid = 7,
        }

        /// <summary>
        /// Used to put a blank line between the EPK and the message.
        /// </summary>
        protected static readonly string mEOL = Environment.NewLine;

        readonly System.Collections.Generic.IList<ICharValue> mValues;

        /// <summary>
        /// Gets the A2L characteristics.
        /// </summary>
        public System.Collections.Generic.IList<ICharValue> Values { get => mValues; }

        /// <summary>
        /// Tupel contains parameter names and error type of values, that are not exported or imported successfully.
        /// </summary>
        public IList<Tuple<string, ErrorType>> SkippedValues;

        /// <summary>
        /// Returns Axis properties (<see cref="A2LAXIS_DESCR"/>)  and validity flags from given <see cref="A2LRECORD_LAYOUT_REF"/> 
        /// </summary>
        private protected static void getAxisInfoFromRecordLayout(A2LRECORD_LAYOUT_REF record, out A2LAXIS_DESCR[] axes, out bool[] isStdAxis)
        {
            axes = null;
            isStdAxis = null;
            // One-dimensional characteristics have no axes. Both outputs stay null, so callers
            // must check for null.
            if (record is A2LCHARACTERISTIC characteristic && characteristic.CharType.HasOneDim())
                return;

            // isStdAxis runs parallel to axes, and NoAxisPts is indexed by the axis position.
            axes = record.getNodeList<A2LAXIS_DESCR>(false).ToArray();
            isStdAxis = new bool[axes.Length];
            for (int a = 0; a < axes.Length; a++)
            {
                A2LAXIS_DESCR axe = axes[a];
                switch (axe.AxisType)
                {
                    // True when the record layout declares a point count for this axis. A missing
                    // reference in a ?. chain leaves it false.
                    case AXIS_TYPE.STD_AXIS: isStdAxis[a] = record.RefRecordLayout.NoAxisPts[a] != null; break;
                    case AXIS_TYPE.COM_AXIS: isStdAxis[a] = axe.RefAxisPtsRef?.RefRecordLayout?.NoAxisPts[0] != null; break;
                    case AXIS_TYPE.RES_AXIS: isStdAxis[a] = axe.RefAxisPtsRef?.RefRecordLayout?.NoRescaleX != null; break;
                    case AXIS_TYPE.CURVE_AXIS: isStdAxis[a] = axe.RefCurveAxisRef?.RefRecordLayout?.NoAxisPts[0] != null; break;
                }
            }
        }

        /// <summary>
        /// Returns the number of values to be copied dependent on the given axis
        /// </summary>
        private protected static int getNoOfValuesToCopy(A2LAXIS_DESCR[] axes, bool[] isStdAxis, int axisIndex, int noOfData)
        {
            // MaxAxisPoints 8: a flagged axis accepts up to 8 values, an unflagged one exactly 8,
            // and anything else returns 0. A return of 0 cannot be told apart from noOfData being
            // 0.
            int noOfValues = axes[axisIndex].MaxAxisPoints;
            // StdAxis
            if ((isStdAxis[axisIndex] && noOfData > noOfValues) || (!isStdAxis[axisIndex] && noOfData != noOfValues))
                return 0;

            return noOfData;
        }

        /// <summary>
        /// Returns the given string as double value
        /// </summary>
        private protected static double getDouble(string v)
        {
            // Invariant culture: '.' is the decimal separator and exponents are accepted. Invalid
            // text throws.
            return double.Parse(v, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Prefixes the given message with the module's EPK.
        /// </summary>
        /// <param name="module">Module providing the EPK.</param>
        /// <param name="retMsg">Given message that shall be enriched by EPK message.</param>
        /// <returns>Enriched message</returns>
        private protected static string addEPKMsg(A2LMODULE module, string retMsg)
        {
            // Without MOD_PAR the message is returned unchanged, even if null or empty.
            A2LMOD_PAR modPar = module.RefModPar;
            if (modPar != null)
            {
                if (!string.IsNullOrEmpty(retMsg))
                    return $"EPK: {modPar.EPK}{mEOL}{mEOL}{retMsg}";  // Copy EPK value
                else
                    return $"EPK: {modPar.EPK}";  // Copy EPK value
            }
            return retMsg;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        protected DataConservation()
        {
            mValues = new List<ICharValue>();
            SkippedValues = new List<Tuple<string, ErrorType>>();
        }
    }
}
