/*
 * VALID is 0, so an unset ValidType reads as VALID, not NOT_DEFINED.
 */
namespace bravelia.Diagnose.ODX
{
	public enum ValidType
	{
		VALID,
		NOT_VALID,
		NOT_DEFINED,
		NOT_AVAILABLE
	}
}
