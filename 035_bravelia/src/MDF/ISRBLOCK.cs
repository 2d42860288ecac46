/*
 * Exposes NrOfRedSamples as a ulong and LenOfTimeInt as a double, both read-only.
 */
namespace bravelia.MDF
{
	public interface ISRBLOCK : IMDFBlock
	{
		ulong NrOfRedSamples { get; }

		double LenOfTimeInt { get; }
	}
}
