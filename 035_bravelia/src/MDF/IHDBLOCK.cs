using System;
using System.Collections.Generic;

namespace bravelia.MDF
{
	/// <summary>
	/// Header Block
	/// </summary>
	public interface IHDBLOCK : IMDFComment, IMDFProgramSpecificData, IDisposable
	{
		/// <summary>
		/// List of Data Blocks
		/// </summary>
		List<IDGBLOCK> DGBlocks { get; }

		/// <summary>
		/// Measurement Time
		/// </summary>
		DateTime RecordingTime { get; }

	}
}
