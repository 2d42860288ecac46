using System.Collections.Generic;

namespace bravelia.ASAP2
{
    /// <summary>
    /// An address range [Start, Next); Next is exclusive.
    /// </summary>
    public sealed class MemoryRange
    {
        public uint Start;
        public uint Next;

        public MemoryRange(uint start, uint next)
        {
            Start = start;
            Next = next;
        }

        public override string ToString() => string.Format("0x{0:X}-0x{1:X}", Start, Next);
    }

    /// <summary>
    /// A list of address ranges.
    /// </summary>
    public sealed class MemoryRangeList : List<MemoryRange>
    {
        /// <summary>
        /// Sorts the ranges by start and merges each range into the one before it when the gap
        /// between them is at most maxGap bytes and, with maxLength above 0, the merged range
        /// stays within maxLength bytes.
        /// </summary>
        public void reduce(uint maxGap, uint maxLength)
        {
            Sort((x, y) => x.Start.CompareTo(y.Start));
            for (int i = Count - 1; i > 0; i--)
            {
                MemoryRange prev = this[i - 1], cur = this[i];
                uint next = cur.Next > prev.Next ? cur.Next : prev.Next;
                if ((long)cur.Start <= (long)prev.Next + maxGap && (maxLength == 0 || next - prev.Start <= maxLength))
                {
                    prev.Next = next;
                    RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Index of the range holding the address, -1 if none; size is not checked here.
        /// </summary>
        public int findRangeIndex(uint address, int size)
        {
            int lo = 0, hi = Count - 1;
            while (lo <= hi)
            {
                int mid = (lo + hi) / 2;
                if (address < this[mid].Start)
                    hi = mid - 1;
                else if (address >= this[mid].Next)
                    lo = mid + 1;
                else
                    return mid;
            }
            return -1;
        }
    }
}
