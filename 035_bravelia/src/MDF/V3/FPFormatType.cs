/*
 * IEEE_754 is 0, so an unset FPFormatType reads as IEEE_754.
 */
namespace bravelia.MDF.V3
{
	public enum FPFormatType
	{
		IEEE_754 = 0,
		G_FLOAT = 1,
		D_FLOAT = 2
	}
}
