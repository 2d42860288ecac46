using System.Collections.Generic;

namespace bravelia.MDF
{
	/// <summary>
	/// Channel Block. Defines the format and type of the recorded data.
	/// </summary>
	public interface ICNBLOCK : IMDFComment
	{
		#region Methods
		/// <summary>
		/// The position depends on the record index and the channel's place in the record.
		/// AddOffset 2 with BitOffset 3 puts the value at bit 19 of the record, and NoOfBits then
		/// says how many bits it spans. The index is long, so records past the int range are
		/// reachable.
		/// </summary>
		long getReadPosition(long recordIndex);
		#endregion

		#region Properties

		string Description { get; }

		/// <summary>
		/// Sample rate of Data Acquisition hardware (times/second)
		/// </summary>
		double Rate { get; }

		/// <summary>
		/// Rate above is in samples per second, so 100 means one sample every 10 ms.
		/// </summary>
		ChannelType ChannelType { get; }

		SignalType SignalType { get; }

		SyncType SyncType { get; }

		/// <summary>
		/// Number of bits in each record
		/// </summary>
		uint NoOfBits { get; set; }

		/// <summary>
		/// Offset in record in bytes
		/// </summary>
		uint AddOffset { get; }

		/// <summary>
		/// Bit offset from Byte-Aligned-Value
		/// </summary>
		ushort BitOffset { get; }

		/// <summary>
		/// Unit of this channel
		/// </summary>
		string Unit { get; }

		/// <summary>
		/// Minimum raw value observed for this particular data channel.
		/// </summary>
		double MinRaw { get; set; }

		/// <summary>
		/// Maximum raw value observed for this particular data channel.
		/// </summary>
		double MaxRaw { get; set; }

		/// <summary>
		/// Min and Max are read-only here, while MinRaw and MaxRaw above are settable.
		/// </summary>
		double Min { get; }

		double Max { get; }

		double MinEx { get; }

		double MaxEx { get; }

		/// <summary>
		/// A ulong holds masks for at most 64 bits. With NoOfBits = 12, the mask is 0xFFF.
		/// </summary>
		ulong BitmaskCache { get; set; }

		/// <summary>
		/// Parent CGBLOCK reference
		/// </summary>
		ICGBLOCK CGBlock { get; }
		/// <summary>
		/// Conversion rule
		/// </summary>
		ICCBLOCK CCBlock { get; }
		/// <summary>
		/// Signal Data: signal or bus message
		/// </summary>
		IMDFBlock CDBlock { get; }
		/// <summary>
		/// Extended CN-block
		/// </summary>
		IMDFBlock CEBlock { get; }
		/// <summary>
		/// List of Composition Channels:
		/// - Contains all child components of a data channel like a three-dimensional physical value or a structure (maybe also nested).
		/// - Components can only be chosen if the dependencies are met. Additionally, the reference to the conversion can be omitted or overwritten by individual conversions.
		/// - This block type is used if the cn_data_type is CANOPEN_DATA or if the cn_type is CHANNEL_TYPE_MLSD.
		/// With other words: In C there is also no data type that can hold a complex number. The only possibility to exchange complex physical values is to exchange the real part and imaginary part as independent channels.
		/// </summary>
		IList<ICNBLOCK> CNBlocks { get; }

		#endregion
	}
}
