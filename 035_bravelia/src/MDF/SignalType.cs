namespace bravelia.MDF
{
	/// <summary>
	/// Signal Data Type:
	/// 
	/// It is important that the master channel is defined within the same channel group since it is required to interpret the values found in the data record.
	/// Typically, the master channel is called "time" and defines the sampling points for all channels of the channel group.
	/// </summary>
	public enum SignalType
	{
		/// <summary>
		/// For 0 to 5 and for 8 and 9, an odd value is the big-endian form of the even value just
		/// below it. 6 and 7 do not follow this pattern.
		/// </summary>
		UINT_LE = 0,
		UINT_BE = 1,
		SINT_LE = 2,
		SINT_BE = 3,
		FLOAT_LE = 4,
		FLOAT_BE = 5,
		STRING = 6,
		STRING_UTF8 = 7,
		STRING_UTF16_LE = 8,
		STRING_UTF16_BE = 9,
		BYTE_ARRAY = 10,
		MIME_SAMPLE = 11,
		MIME_STREAM = 12,
		CANOPEN_DATA = 13,
		CANOPEN_TIME = 14,
	}
}
