/*
 * None is 0, so a SyncType left at its default reads as None.
 */
namespace bravelia.MDF
{
	public enum SyncType
	{
		None = 0,
		Time = 1,
		Angle = 2,
		Distance = 3,
		Index = 4
	}
}
