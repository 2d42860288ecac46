/*
 * A single flag, PostProcessing, with value 1. Zero means no flag is set.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum EventFlags
	{
		PostProcessing = 1
	}
}
