/*
 * Exposes a read-only Description string, so implementers supply only a getter.
 */
namespace bravelia.Diagnose.ODX
{
	public interface IDescription
	{
		string Description { get; }
	}
}
