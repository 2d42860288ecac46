/*
 * NONE is 0 and the default. The values 0–8 follow declaration order.
 */
namespace bravelia.MDF.V4
{
	public enum BusType
	{
		NONE = 0,
		OTHER = 1,
		CAN = 2,
		LIN = 3,
		MOST = 4,
		FLEXRAY = 5,
		K_LINE = 6,
		ETHERNET = 7,
		USB = 8
	}
}
