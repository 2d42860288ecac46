/*
 * HI is 0, so a PinType left at its default reads as HI.
 */
namespace bravelia.Diagnose.ODX
{
	public enum PinType
	{
		HI,
		LOW,
		K,
		L,
		TX,
		RX,
		PLUS,
		MINUS,
		SINGLE
	}
}
