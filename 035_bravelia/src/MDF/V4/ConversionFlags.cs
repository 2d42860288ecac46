/*
 * Bit flags: PrecisionValid | LimitRangeValid is 3, and zero is unnamed.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum ConversionFlags
	{
		PrecisionValid = 1,
		LimitRangeValid = 2,
		StatusString = 4,
	}
}
