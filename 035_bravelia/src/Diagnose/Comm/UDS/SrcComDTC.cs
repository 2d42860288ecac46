/*
 * Build the request-side records that describe a dynamically defined identifier's sources. One
 * kind names a source identifier with a position and size. The other names a memory area, and its
 * address and size are written with caller-given byte widths.
 */
using System.Collections.Generic;
using bravelia.Helpers;

namespace bravelia.Diagnose.Comm.UDS
{
    public struct SrcDataIdentifier
    {
        public ushort Identifier { get; }
        public byte PositionInSrcDataRecord { get; }
        public byte MemorySize { get; }

        public SrcDataIdentifier(ushort identifier, byte positionInSrcDataRecord, byte memorySize)
        {
            this.Identifier = identifier;
            this.PositionInSrcDataRecord = positionInSrcDataRecord;
            this.MemorySize = memorySize;
        }

        /// <summary>
        /// Produces four bytes: the two-byte identifier, then the position, then the size.
        /// </summary>
        public byte[] toArray()
        {
            var list = new List<byte>();
            list.AddRange(Extensions.numToArray(this.Identifier, 2));
            list.Add(this.PositionInSrcDataRecord);
            list.Add(this.MemorySize);
            return list.ToArray();
        }
    }

    public struct SrcDataMemory
    {
        public ulong Address { get; }
        public ulong Size { get; }

        public SrcDataMemory(ulong address, byte sizeLen, ulong size)
        {
            this.Address = address;
            this.Size = size;
        }

        /// <summary>
        /// Address bytes come first, then size bytes. With adrLen 4 and sizeLen 2, the result is
        /// six bytes.
        /// </summary>
        public byte[] toArray(byte adrLen, byte sizeLen)
        {
            var list = new List<byte>();
            list.AddRange(Extensions.numToArray((long)this.Address, adrLen));
            list.AddRange(Extensions.numToArray((long)this.Size, sizeLen));
            return list.ToArray();
        }
    }
}
