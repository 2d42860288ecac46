/*
 * Byte-backed. Array is 0 and therefore the default value.
 */
namespace bravelia.MDF.V4
{
	public enum CAType : byte
	{
		Array = 0,
		Axis = 1,
		LookUp = 2
	}
}
