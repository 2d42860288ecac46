/*
 * Adds a read-only Comment string to an MDF block.
 */
namespace bravelia.MDF
{
	public interface IMDFComment : IMDFBlock
	{
		string Comment { get; }
	}
}
