/*
 * The values are explicit and sparse: 0, 10 and 16. The default 0 is LocalPC.
 */
namespace bravelia.MDF
{
	public enum TimeQualityType
	{
		LocalPC = 0,
		ExternalSource = 10,
		ExternalAbsolute = 16
	}
}
