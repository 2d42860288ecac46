/*
 * Set of LIN byte IDs, each value held at most once.
 */
using System.Collections.Generic;

namespace bravelia.Comm.LIN
{
	public sealed class LINFilterIDs : HashSet<byte>
	{
		public LINFilterIDs() : base() 
		{
		}
		public LINFilterIDs(IEnumerable<byte> collection) : base(collection) 
		{
		}
	}
}
