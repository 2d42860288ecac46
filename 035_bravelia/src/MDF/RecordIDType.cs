namespace bravelia.MDF
{
	/// <summary>
	/// Data Block - Record ID Type
	/// </summary>
	public enum RecordIDType
	{
		/// <summary>
		/// Each value is the byte count of the record ID. BeforeAndAfter8Bit (0xFF) is not a count:
		/// it means one 1-byte ID before and one after, 2 bytes in all.
		/// </summary>
		None = 0,
		Before8Bit = 1,
		Before16Bit = 2,
		Before32Bit = 4,
		Before64Bit = 8,
		BeforeAndAfter8Bit = 0xFF
	}
}
