/*
 * None is 2, not 0, so a default ZipType reads as Deflate.
 */
namespace bravelia.MDF.V4
{
	public enum ZipType
	{
		Deflate = 0,
		TransposeAndDeflate = 1,
		None = 2
	}
}
