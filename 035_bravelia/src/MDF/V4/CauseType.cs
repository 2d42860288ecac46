/*
 * Other is 0, so an unset CauseType reads as Other.
 */
namespace bravelia.MDF.V4
{
	public enum CauseType
	{
		Other = 0,
		Error = 1,
		Tool = 2,
		Script = 3,
		User = 4
	}
}
