/*
 * Holds an inclusive address interval whose end is start + size - 1, or start itself when size is
 * 0. It reports whether a block of length bytes starting at an address lies wholly inside it.
 */
namespace AddressRanges
{
    internal class AddressRange
    {
        private uint start;
        private uint size;
        private uint end;

        internal AddressRange(uint start, uint size)
        {
            this.start = start;
            this.size = size;
            if (this.size > 0)
            {
                end = this.start + this.size - 1;
            }
            else
            {
                end = this.start;
            }
        }

        internal bool Contains(uint address, uint length)
        {
            return address >= start && !(address + length - 1 > end);
        }
    }
}
