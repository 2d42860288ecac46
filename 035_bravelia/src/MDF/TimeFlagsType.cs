/*
 * The values are 1 and 2. OR-ed together they make 3, which has no named member.
 */
namespace bravelia.MDF
{
	public enum TimeFlagsType
	{
		LocalTime = 1,
		OffsetsValid = 2
	}
}
