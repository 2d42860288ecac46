/*
 * One bit per flag, from 0x01 to 0x40. For example, Axis | FixedAxis is 0x30.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum CAFlags
	{
		None = 0,
		DynamicSize = 1,
		InputQuantity = 2,
		OutputQuantity = 4,
		ComparisonQuantity = 8,
		Axis = 0x10,
		FixedAxis = 0x20,
		InverseLayout = 0x40,
	}
}
