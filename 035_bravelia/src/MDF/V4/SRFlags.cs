/*
 * A single flag, InvalidationBytes, with value 1. Zero means no flag is set.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum SRFlags
	{
		InvalidationBytes = 1
	}
}
