/*
 * Conversion block contract: ConversionType, Params, KeyValuePairs, Formula and DefaultText
 * describe the rule, and toPhysical maps a raw double, with useInversed false unless it is passed.
 */
namespace bravelia.MDF
{
	/// <summary>
	/// Conversion Block
	/// </summary>
	public interface ICCBLOCK : IMDFComment
	{
		ConversionType ConversionType { get; }
		ushort TabSize { get; }
		double Min { get; set; }
		double Max { get; set; }
		string Unit { get; }
		double[] Params { get; set; }
		System.Collections.Generic.SortedList<object, object> KeyValuePairs { get; set; }
		string Formula { get; set; }
		string DefaultText { get; set; }
		ICCBLOCK InvCCBlock { get; }
		double toPhysical(double rawValue, bool useInversed = false);
		void recalcCoeffs();
	}
}
