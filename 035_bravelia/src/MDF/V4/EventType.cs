/*
 * Recording is 0 and the default. The values follow declaration order.
 */
namespace bravelia.MDF.V4
{
	public enum EventType
	{
		Recording = 0,
		RecordingInterrupt = 1,
		AcquisitionInterrupt = 2,
		StartRecordingTrigger = 3,
		StopRecordingTrigger = 4,
		Trigger = 5,
		Marker = 6
	}
}
