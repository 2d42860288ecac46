/*
 * Bit flags: VLSD | BusEvent is 3, and zero has no name.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum ChannelGroupFlags
	{
		VLSD = 1,
		BusEvent = 2,
		PlainBusEvent = 4
	}
}
