/*
 * One bit per flag, from 0x001 to 0x1000, with None as 0. For example, Invalid | ValueRangeValid
 * is 0x009.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum ChannelFlags
	{
		None = 0,
		Invalid = 1,
		InvalBytesValid = 2,
		PrecisionValid = 4,
		ValueRangeValid = 8,
		LimitRangeValid = 0x10,
		ExtendedLimitRangeValid = 0x20,
		DiscreteValue = 0x40,
		Calibration = 0x80,
		Calculated = 0x100,
		Virtual = 0x200,
		BusEvent = 0x400,
		Montonous = 0x800,
		DefaultXAxis = 0x1000,
	}
}
