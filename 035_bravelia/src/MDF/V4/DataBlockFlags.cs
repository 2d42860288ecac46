/*
 * A single flag, EqualLength, with value 1. Zero means no flag is set.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum DataBlockFlags
	{
		EqualLength = 1
	}
}
