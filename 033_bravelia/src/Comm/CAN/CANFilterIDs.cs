/*
 * Unordered set of CAN IDs in which each value appears at most once.
 */
using System.Collections.Generic;

namespace bravelia.Comm.CAN
{
	public sealed class CANFilterIDs : HashSet<uint>
	{
		public CANFilterIDs() : base() 
		{
		}
		public CANFilterIDs(IEnumerable<uint> collection) : base(collection) 
		{
		}
	}
}
