/*
 * KEY is 0 and the default. KEY_AND_STRUCT names the combined case.
 */
namespace bravelia.Diagnose.ODX
{
	public enum RowFragment
	{
		KEY,
		STRUCT,
		KEY_AND_STRUCT
	}
}
