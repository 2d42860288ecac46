/*
 * OTHER is 0, so an unset SourceType reads as OTHER.
 */
namespace bravelia.MDF.V4
{
	public enum SourceType
	{
		OTHER = 0,
		ECU = 1,
		BUS = 2,
		IO = 3,
		TOOL = 4,
		USER = 5
	}
}
