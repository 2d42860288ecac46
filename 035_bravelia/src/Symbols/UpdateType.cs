/*
 * Descriptions give the display text, and Matched has none. NotMatched is 0, so it is the default.
 */
using System.ComponentModel;

namespace bravelia.Symbols
{
	public enum UpdateType
	{
		[Description("not matched")]
		NotMatched,
		Matched,
		[Description("Updated")]
		AdjustAddress,
		[Description("Updated; size differs!")]
		AdjustAddressAndSize,
	}
}
