/*
 * Sorted map from bus-and-ID keys to LIN frames.
 */
using System.Collections.Generic;

namespace bravelia.Comm.LIN
{
	public sealed class LINFrameDict : SortedDictionary<ulong, LINFrame>
	{
		public LINFrameDict() : base()
		{
		}
	}
}
