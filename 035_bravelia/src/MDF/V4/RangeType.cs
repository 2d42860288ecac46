/*
 * Point is 0, so an unset RangeType reads as Point.
 */
namespace bravelia.MDF.V4
{
	public enum RangeType
	{
		Point = 0,
		BeginRange = 1,
		EndRange = 2
	}
}
