/*
 * Adds a read-only ProgramSpecificData string to an MDF block.
 */
namespace bravelia.MDF
{
	public interface IMDFProgramSpecificData : IMDFBlock
	{
		string ProgramSpecificData { get; }
	}
}
