/*
 * The values are explicit and sparse, 2 and 19. The default 0 has no member name.
 */
namespace bravelia.MDF.V3
{
	public enum ExtensionType
	{
		DIM = 2,
		VectorCAN = 19
	}
}
