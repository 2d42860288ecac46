/*
 * Bit flags: EmbeddedData | CompressedEmbbeddedData is 3, and zero has no name.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum AttachmentFlags
	{
		EmbeddedData = 1,
		CompressedEmbbeddedData = 2,
		MD5ChecksumValid = 4
	}
}
