/*
 * Plain int enum. IDENTICAL is 0, so an unset CMCategory reads as IDENTICAL.
 */
namespace bravelia.Diagnose.ODX
{
	public enum CMCategory
	{
		IDENTICAL,
		TEXTTABLE,
		LINEAR,
		SCALE_LINEAR,
		RAT_FUNC,
		SCALE_RAT_FUNC,
		TAB_INTP,
		COMPUCODE
	}
}
