namespace bravelia.MDF
{
	/// <summary>
	/// Conversion Rule BLOCK which deals with the transformation between the raw values as they are stored in the data block and the engineering values which are actually measured.
	/// </summary>
	public enum ConversionType
	{
		/// <summary>
		/// The conversion to use is a linear formula.
		/// </summary>
		ParametricLinear = 0,
		/// <summary>
		/// The conversion is done using a look-up table (lowest raw/engineering). Interpolated between support points.
		/// </summary>
		TabInt = 1,
		/// <summary>
		/// The conversion is done using a look-up table (nearest raw/engineering). Only specified data values are valid. 
		/// </summary>
		Tab = 2,
		/// <summary>
		/// The conversion uses a polynomial formula.
		/// </summary>
		Polynomial = 6,
		/// <summary>
		/// The conversion uses an exponential formula.
		/// </summary>
		Exponential = 7,
		/// <summary>
		/// Values are the type codes stored in the file, so the gaps are intentional. A code with
		/// no member still casts in without error.
		/// </summary>
		Logarithmic = 8,
		Rational = 9,
		TextFormula = 10,
		TextTable = 11,
		TextRange = 12,
		Date = 132,
		Time = 133,
		TabRange = 134,
		TextToValue = 135,
		TextToText = 136,
		/// <summary>
		/// 0xFFFF is the largest 16-bit value, so None cannot clash with a stored code.
		/// </summary>
		None = 0xFFFF
	}
}
