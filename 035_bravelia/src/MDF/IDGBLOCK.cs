using System;
using System.Collections.Generic;
namespace bravelia.MDF
{
	public interface IDGBLOCK : IMDFComment, IDataContainer
	{
		/// <summary>
		/// RecordIDType gives the byte count of the ID in front of each record, for example
		/// Before16Bit means 2 bytes.
		/// </summary>
		event EventHandler<WriteRawDataEventArgs> OnWriteRawData;
		RecordIDType RecordIDType { get; }
		/// <summary>
		/// List of Channel Groups which belong to this DataGroup (each CGBLOCK specifies sample rate)
		/// </summary>
		List<ICGBLOCK> CGBlocks { get; }
	}
}
