/*
 * Holds one ODT's entries with its PID, the bytes and entry slots still free and the bytes used.
 * canAdd checks both limits, and addEntry updates all three counters.
 */
using System.Collections.Generic;
using bravelia.ASAP2;
using bravelia.ASAP2.XCP;
using bravelia.Comm.Transport;

namespace bravelia.Comm
{
	public sealed class ODTList : List<ODTEntry>
	{
		internal readonly byte PID;
		// dynamic values
		internal int RemainingBytes, RemainingEntries;
		internal ushort TotalBytes;

		internal ODTList(byte pid, int maxBytes, int maxEntries)
		{
			PID = pid;
			RemainingBytes = maxBytes;
			RemainingEntries = maxEntries;
		}

		internal bool canAdd(ODTEntry entry)
		{
			return RemainingBytes >= entry.Size && RemainingEntries > 0;
		}
		internal void addEntry(ODTEntry entry)
		{
			RemainingBytes -= entry.Size;
			--RemainingEntries;
			TotalBytes += (ushort)entry.Size;
			Add(entry);
		}
	}
}
