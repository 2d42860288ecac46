using System.Collections.Generic;
using System.Linq;
using System;
using System.Windows.Forms;
using bravelia.Helpers;
using bravelia.ASAP2.Properties;

namespace bravelia.ASAP2.Helpers {
	/// <summary>
	/// Contains rational coefficients
	/// </summary>
	public sealed class RationalCoeffs {
		#region Fields

		/// <summary>
		/// The identity coefficients a..f = 0,1,0,0,0,1 give y = x / 1.
		/// </summary>
		internal static readonly double[] IdentityCoeffs = { 0.0, 1.0, 0.0, 0.0, 0.0, 1.0 };
		readonly bool isIdentity;
		/// <summary>
		/// When false, the denominator is exactly 1, so toRaw skips the division and toPhysical
		/// uses the linear rearrangement.
		/// </summary>
		readonly bool hasDenominator;

		#endregion

		#region Public fields

		/// <summary>
		/// Rational coefficients a, b, c, d, e, f.
		/// 
		/// Converts physical values x into internal values y(x) = (a * x^2 + b * x + c) /
		/// (d * x^2 + e * x + f).
		/// </summary>
		public readonly double[] Coeffs;

		#endregion

		#region Constructors

		public RationalCoeffs() : base() {
			isIdentity = true;
			Coeffs = (double[])IdentityCoeffs.Clone();
		}

		/// <summary>
		/// With copy false the caller's array is shared. The flags are computed once here, so later
		/// changes to that array are not reflected in them.
		/// </summary>
		public RationalCoeffs(double[] coeffs, bool copy = true) : base() {
			isIdentity = true;
			Coeffs = copy ? (double[])coeffs.Clone() : coeffs;
			isIdentity = Coeffs.SequenceEqual(IdentityCoeffs);
			hasDenominator = Coeffs[3] != 0.0 || Coeffs[4] != 0.0 || Coeffs[5] != 1.0;
		}

		/// <summary>
		/// Inverts phys = factor * raw + offset into raw = (phys - offset) / factor, so b =
		/// 1/factor and c = -offset/factor. Example: factor 0.5 and offset 10 give b = 2, c = -20,
		/// and phys 15 maps to raw 10.
		/// </summary>
		public RationalCoeffs(double factor, double offset) : base() {
			isIdentity = true;
			Coeffs = (double[])IdentityCoeffs.Clone();
			Coeffs[1] = 1.0 / factor;
			Coeffs[2] = -offset / factor;
			isIdentity = Coeffs.SequenceEqual(IdentityCoeffs);
		}

		/// <summary>
		/// Constructor for rational coefficients
		/// </summary>
		/// <param name="parser">A2L parser object</param>
		/// <param name="method">Compu method</param>
		/// <param name="parameterList">parameter data list</param>
		/// <param name="offset">data offset</param>
		/// <param name="parmCount">number of parameters</param>
		internal RationalCoeffs(A2LParser parser, A2LCOMPU_METHOD method, List<string> parameterList, int offset, int parmCount) : base() {
			isIdentity = true;
			Coeffs = (double[])IdentityCoeffs.Clone();
			switch (parmCount) {
				case 2:
					// Two parameters are factor then offset. A zero factor reports an error and
					// leaves the identity coefficients in place.
					double f1 = parameterList[offset++].parse2DoubleVal(false);
					if (f1 == 0.0) {
						parser.onParserMessage(new ParserEventArgs(method, MessageType.Error, Resources.strCompuMethodError));
					} else {
						Coeffs[1] = 1.0 / f1;
						Coeffs[2] = -parameterList[offset++].parse2DoubleVal(false) / f1;
					}
					break;
				case 6:
					int idx = 0;
					Coeffs[idx++] = parameterList[offset++].parse2DoubleVal(false);
					Coeffs[idx++] = parameterList[offset++].parse2DoubleVal(false);
					Coeffs[idx++] = parameterList[offset++].parse2DoubleVal(false);
					Coeffs[idx++] = parameterList[offset++].parse2DoubleVal(false);
					Coeffs[idx++] = parameterList[offset++].parse2DoubleVal(false);
					Coeffs[idx++] = parameterList[offset++].parse2DoubleVal(false);
					// Only the six-parameter form can produce a denominator.
					hasDenominator = Coeffs[3] != 0.0 || Coeffs[4] != 0.0 || Coeffs[5] != 1.0;
					break;
				default:
					throw new NotSupportedException(parmCount.ToString());
			}
			isIdentity = Coeffs.SequenceEqual(IdentityCoeffs);
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="src">source object</param>
		public RationalCoeffs(RationalCoeffs src) : base() {
			isIdentity = true;
			Coeffs = (double[])src.Coeffs.Clone();
			isIdentity = src.isIdentity;
			hasDenominator = src.hasDenominator;
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Factor and Offset are derived from b and c only.
		/// </summary>
		public double Factor => 1.0 / Coeffs[1];

		public double Offset => -Factor * Coeffs[2];

		#endregion

		#region Public methods

		public override string ToString() {
			return Coeffs.Select(x => x.ToString()).Aggregate((s1, s2) => s1 + " " + s2);
		}

		#endregion

		#region Conversion methods

		/// <summary>
		/// Converts internal(raw) value to a physical value
		/// </summary>
		/// <param name="rawValue">internal(raw) value</param>
		/// <returns>physical value</returns>
		public double toPhysical(double rawValue) {

			// identity conversion
			if (isIdentity || Double.IsNaN(rawValue))
				return rawValue;

			try {
				// y = (a(x^2) + bx + c) / (d(x^2) + ex + f)
				// 0 = (a - dy)(x^2) + (b - ey)x + (c - fy)

				double a, b, c;
				// Multiplies out y(dx²+ex+f) = ax²+bx+c. The signs are the negation of the formula
				// above, which gives the same roots.
				if (hasDenominator) {
					a = Coeffs[3] * rawValue - Coeffs[0];
					b = Coeffs[4] * rawValue - Coeffs[1];
					c = Coeffs[5] * rawValue - Coeffs[2];
				} else {
					a = -Coeffs[0];
					b = -Coeffs[1];
					c = rawValue - Coeffs[2];
				}
				// solve for x
				if (a == 0)
					return -c / b;
				// A negative discriminant yields NaN rather than an exception. NaN != NaN then
				// triggers the throw, so the raw value is returned.
				double root = Math.Sqrt(b * b - 4 * a * c);
				double a2 = 2 * a;
				double x1 = (-b + root) / a2;
				double x2 = (-b - root) / a2;
				// A real quadratic only converts when both roots coincide. Two distinct roots end
				// in the catch below.
				if (x1 != x2)
					throw new InvalidOperationException($"ambigous solution using rational coefficients: {ToString()}");
				return x1;
			} catch {
				return rawValue;
			}
		}

		/// <summary>
		/// Converts physical value to an internal(raw) value
		/// </summary>
		/// <param name="x">physical value</param>
		/// <param name="dataType">targeted data type</param>
		/// <returns>internal(raw) value</returns>
		public double toRaw(double x, DATA_TYPE dataType = DATA_TYPE.FLOAT64_IEEE) {
			if (isIdentity || Double.IsNaN(x))
				return x;

			double f = Coeffs[0] != 0 ? Coeffs[0] * x * x + Coeffs[1] * x + Coeffs[2] : Coeffs[1] * x + Coeffs[2];
			if (hasDenominator)
				f /= Coeffs[3] != 0 ? Coeffs[3] * x * x + Coeffs[4] * x + Coeffs[5] : Coeffs[4] * x + Coeffs[5];
			// Integer targets are rounded with Math.Round's default midpoint-to-even rule, so 2.5
			// becomes 2.
			if (dataType != DATA_TYPE.FLOAT16_IEEE && dataType != DATA_TYPE.FLOAT64_IEEE && dataType != DATA_TYPE.FLOAT32_IEEE)
				f = Math.Round(f, 0);

			return f;
		}

		#endregion
	}

	/// <summary>
	/// Handling tabular Values
	/// </summary>
	public static class TabCoeffs {
		/// <summary>
		/// Converts internal(raw) value to a physical value
		/// </summary>
		/// <param name="convType">used conversion type</param>
		/// <param name="compuTab">tabular values</param>
		/// <param name="rawValue">internal(raw) value</param>
		/// <returns>physical value</returns>
		public static double toPhysical(CONVERSION_TYPE convType, A2LCOMPU_TAB compuTab, double rawValue) {
			SortedList<float, double> tab = compuTab.Values;
			switch (convType) {
				// Keys are raw values sorted ascending, and values are physical. Inputs outside
				// the table clamp to the first or last value; inputs in between are interpolated.
				// Example: entries 0→0 and 10→100 give 40 for raw 4. The table needs at least one
				// entry, and a single entry returns its value for every input.
				case CONVERSION_TYPE.TAB_INTP:
					double x1 = compuTab.Values.Keys[0];
					double y1 = compuTab.Values.Values[0];
					for (int n = 1; n < compuTab.Values.Count; n++) {
						if (rawValue < x1)
							return y1;
						double x2 = compuTab.Values.Keys[n];
						double y2 = compuTab.Values.Values[n];
						if (rawValue <= x2)
							return (rawValue - x1) / (x2 - x1) * (y2 - y1) + y1;
						x1 = x2;
						y1 = y2;
					}
					return y1;
				case CONVERSION_TYPE.TAB_NOINTP:
					// Convert.ToInt64 rounds half to even (2.5 becomes 2). An unmatched key falls
					// back to the table default.
					long nInt = Convert.ToInt64(rawValue);
					if (!tab.TryGetValue(nInt, out double value))
						return compuTab.DefaultValueNumeric;
					return value;
				default:
					return 0.0;
			}
		}

		/// <summary>
		/// Converts physical value to an internal(raw) value
		/// </summary>
		/// <param name="convType">used conversion type</param>
		/// <param name="compuTab">tabular values</param>
		/// <param name="dataType">targeted data type</param>
		/// <param name="physicalValue">physical value</param>
		/// <returns>internal(raw) value</returns>
		public static double toRaw(CONVERSION_TYPE convType, A2LCOMPU_TAB compuTab, DATA_TYPE dataType, double physicalValue) {
			// Walks the physical values in key order. The result is only meaningful when physical
			// values rise with the raw keys.
			switch (convType) {
				case CONVERSION_TYPE.TAB_INTP:
					double x1 = compuTab.Values.Keys[0];
					double y1 = compuTab.Values.Values[0];
					for (int n = 1; n < compuTab.Values.Count; n++) {
						if (physicalValue < y1)
							return x1;
						double x2 = compuTab.Values.Keys[n];
						double y2 = compuTab.Values.Values[n];
						if (physicalValue <= y2)
							return (physicalValue - y1) / (y2 - y1) * (x2 - x1) + x1;
						x1 = x2;
						y1 = y2;
					}
					return x1;
				case CONVERSION_TYPE.TAB_NOINTP:
					try {
						// Needs an exact physical match, and duplicates yield the first key. When
						// nothing matches, IndexOfValue returns -1, the indexer throws, and 0.0 is
						// returned.
						return compuTab.Values.Keys[compuTab.Values.IndexOfValue(physicalValue)];
					} catch {
					}
					break;
			}
			return 0.0;
		}
	}
}
