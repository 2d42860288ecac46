/*
 * Identification block: the file ID, version, flags and MDFType are read-only, and only ProgramId
 * can be set.
 */
namespace bravelia.MDF
{
	/// <summary>
	/// Identification Block
	/// </summary>
	public interface IIDBLOCK : IMDFBlock
	{

		string FileID { get; }

		ushort Version { get; }

		UnfinalizedFlagsType UnfinalizedFlags { get; }

		CustomFlagsType CustomFlags { get; }

		MDFType Type { get; }

		string ProgramId { get; set; }

	}
}
