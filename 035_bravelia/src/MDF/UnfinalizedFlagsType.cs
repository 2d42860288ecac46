using System;
namespace bravelia.MDF
{
	[Flags]
	public enum UnfinalizedFlagsType
	{
		/// <summary>
		/// Bits combine: 3 means both the CG and the SR blocks need updating. The value 32 is bit
		/// 5.
		/// </summary>
		None = 0,
		UpdateCGBlockRequired = 1,
		UpdateSRBlockRequired = 2,
		InvalLengthLastDT = 4,
		InvalVLSDCGBlockSDLength = 32
	}

	/// <summary>
	/// The writer-specific unfinalized flags of the ID block (bits defined by the tool that
	/// wrote the file); kept as read.
	/// </summary>
	[Flags]
	public enum CustomFlagsType : ushort
	{
		None = 0
	}
}
