/*
 * Group is 0 and the default. The values 0–8 run in declaration order.
 */
namespace bravelia.MDF.V4
{
	public enum HierarchyType
	{
		Group = 0,
		Function = 1,
		Structure = 2,
		MapList = 3,
		InMeasurement = 4,
		OutMeasurement = 5,
		LocMeasurement = 6,
		DefCharacteristic = 7,
		RefCharacteristic = 8
	}
}
