namespace bravelia.MDF
{
	/// <summary>
	/// Channel type. The standard allows for several virtual types of data:
	/// - Channels are split between Master (reference for other channels of the same group, ex: time), Data, VariableData (CAN-data) and VirtualData.
	/// </summary>
	public enum ChannelType
	{
		/// <summary>
		/// Values are the channel type codes stored in the file. Gaps or reordering would misread
		/// existing files.
		/// </summary>
		Data = 0,
		VariableData = 1,
		Master = 2,
		VirtualMaster = 3,
		Sync = 4,
		MaxLenData = 5,
		VirtualData = 6,
	}
}
