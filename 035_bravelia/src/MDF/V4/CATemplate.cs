/*
 * Byte-backed. CN is 0, so the default reads as CN.
 */
namespace bravelia.MDF.V4
{
	public enum CATemplate : byte
	{
		CN = 0,
		CG = 1,
		DG = 2
	}
}
