/*
 * UNKNOWN is 0, so a DataBlockType left at its default reads as UNKNOWN.
 */
namespace bravelia.Diagnose.ODX
{
	public enum DataBlockType
	{
		UNKNOWN,
		BOOT,
		CODE,
		DATA
	}
}
