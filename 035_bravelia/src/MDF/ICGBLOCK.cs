using System.Collections.Generic;

namespace bravelia.MDF
{
	public interface ICGBLOCK : IMDFComment
	{
		/// <summary>
		/// List of related CNBLOCKs
		/// </summary>
		List<ICNBLOCK> CNBlocks { get; }

		/// <summary>
		/// 64-bit, so the count is not limited by int or uint.
		/// </summary>
		ulong RecordCount { get; set; }

		/// <summary>
		/// getRecordSize below adds up the channel bit counts. For example, 16 + 32 + 16 bits = 64
		/// bits = 8 bytes.
		/// </summary>
		uint RecordSize { get; set; }

		/// <summary>
		/// ID to combine multiple CGBLOCKs to one DataTable e.g. for merging DataTables with same data type but different record sizes.
		/// Value is the sum of all RecordIDs which have been joined to DataTable = "lastRecordID + 1"
		/// </summary>
		ulong RecordID { get; }

		/// <summary>
		/// Parent DGBLOCK reference
		/// </summary>
		IDGBLOCK DGBlock { get; }

		/// <summary>
		/// List of Data Stream Information Blocks (optional)
		/// </summary>
		List<ISRBLOCK> SRBlocks { get; }

		/// <summary>
		/// Calculates Record-Size: sum of all CNBlock-sizes = BitCount / 8
		/// </summary>
		/// <returns>Record-Size in Bytes</returns>
		long getRecordSize();
	}
}
