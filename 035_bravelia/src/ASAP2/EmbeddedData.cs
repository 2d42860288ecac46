/*
 * Models memory images and collections of them. A MemorySegment holds a byte array starting at a
 * base address, together with a program type, an initialized flag and an optional link to an
 * IDataFile. Reads through getDataBytes are bounds-checked and throw, while writes through
 * setDataBytes are clipped to the segment. MemorySegmentList sorts DATA segments to the front and
 * then by address when it is built from a sequence, and findMemSeg searches from the end of that
 * order. Cloning copies each segment's fields, but the clone shares the same data array.
 */
using System;
using System.Linq;
using System.Text;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Reflects a memory data storage instance
    /// </summary>
    public sealed class MemorySegment : ICloneable
    {
        private long _address;
        private int _size;
        private bool _isInitialized;
        private byte[] _data;
        private MEMORYPRG_TYPE _prgType;
        private IDataFile _dataFile;
        private long _binFileOffset;

        /// <summary>
        /// Memory address
        /// </summary>
        public long Address
        {
            get { return _address; }
            set { _address = value; }
        }

        /// <summary>
        /// Size of block in bytes
        /// </summary>
        public int Size
        {
            get { return _size; }
            private set { _size = value; }
        }

        /// <summary>
        /// Is it containing valid data
        /// </summary>
        public bool IsInitialized
        {
            get { return _isInitialized; }
            internal set { _isInitialized = value; }
        }

        /// <summary>
        /// Memory data content
        /// </summary>
        public byte[] Data
        {
            get { return _data; }
            private set { _data = value; }
        }

        public MEMORYPRG_TYPE PrgType
        {
            get { return _prgType; }
            private set { _prgType = value; }
        }

        public IDataFile DataFile
        {
            get { return _dataFile; }
            set { _dataFile = value; }
        }

        /// <summary>
        /// UNKNOWN counts as data. Any enum value without a case here throws NotSupportedException,
        /// so adding a MEMORYPRG_TYPE member requires a case in this switch.
        /// </summary>
        public bool IsDataSegment
        {
            get
            {
                switch (PrgType)
                {
                    case MEMORYPRG_TYPE.UNKNOWN:
                    case MEMORYPRG_TYPE.DATA:
                    case MEMORYPRG_TYPE.OFFLINE_DATA:
                    case MEMORYPRG_TYPE.VARIABLES:
                    case MEMORYPRG_TYPE.SERAM:
                    case MEMORYPRG_TYPE.CALIBRATION_VARIABLES:
                        return true;
                    case MEMORYPRG_TYPE.EXCLUDE_FROM_FLASH:
                    case MEMORYPRG_TYPE.CODE:
                    case MEMORYPRG_TYPE.RESERVED:
                        return false;
                    default:
                        throw new NotSupportedException(PrgType.ToString());
                }
            }
        }

        public long BinFileOffset
        {
            get { return _binFileOffset; }
            set { _binFileOffset = value; }
        }

        /// <summary>
        /// Stores the given array itself rather than a copy, and PrgType keeps its default value
        /// unless the caller sets it; Clone sets it through an object initializer.
        /// </summary>
        internal MemorySegment(long address, int size, byte[] data, bool isInitialized)
        {
            Address = address;
            Size = size;
            Data = data;
            IsInitialized = isInitialized;
        }

        /// <summary>
        /// Copies the byte list into a new array and then clears the caller's list, so the list is
        /// empty after construction.
        /// </summary>
        internal MemorySegment(IDataFile dataFile, long address, List<byte> data)
        {
            PrgType = MEMORYPRG_TYPE.DATA;
            IsInitialized = true;
            DataFile = dataFile; // link to file
            Address = address;
            Size = data.Count;
            Data = data.ToArray();
            IsInitialized = true;
            data.Clear();
        }

        /// <summary>
        /// Allocates the full size filled with 0xff. IsInitialized stays false until a setDataBytes
        /// overload that sets it is called.
        /// </summary>
        public MemorySegment(long address, uint size, MEMORYPRG_TYPE prgType)
        {
            Address = address;
            PrgType = prgType;
            Size = (int)size;
            Data = new byte[size];
            setDataBytes(0xff);
        }

        /// <summary>
        /// Get a block of memory
        /// </summary>
        /// <param name="address">address</param>
        /// <param name="len">length</param>
        /// <returns>data as byte[]</returns>
        public byte[] getDataBytes(long address, uint len)
        {
            // The end address is inclusive. For a segment at 0x1000 of size 0x100, address 0x10F0
            // with len 0x10 (last byte 0x10FF) passes, while len 0x11 throws. A len of 0 at an
            // address inside the segment returns an empty array.
            var lastAddress = address + len - 1;
            if (address < Address || lastAddress >= (Address + Size))
                throw new ArgumentOutOfRangeException("address", "address not within memory segment");

            var resData = new byte[len];
            var index = (int)(address - Address);
            Buffer.BlockCopy(Data, index, resData, 0, (int)len);
            return resData;
        }

        public void setDataBytes(byte value)
        {
            Data.fillMemory(value);
        }

        /// <summary>
        /// An address of 0 means offset 0; any other value is an absolute address converted to an
        /// offset. For example, with Address 0x1000, address 0x1010 gives offset 0x10. An address
        /// below Address gives a negative offset, which makes Buffer.BlockCopy throw.
        /// </summary>
        public void setDataBytes(byte[] data, uint address = 0)
        {
            var offset = address > 0 ? address - Address : address;
            setDataBytes((int)offset, data);
        }

        /// <summary>
        /// Copies at most Size - offset bytes and drops the rest silently. For example, with Size
        /// 0x100, offset 0xF0 and 0x20 bytes, only 0x10 bytes are written. The segment is marked
        /// initialized before the copy, and the linked file is marked dirty after it.
        /// </summary>
        public void setDataBytes(int offset, byte[] data)
        {
            if (data == null)
                throw new ArgumentException("may not be null", "data");
            IsInitialized = true;

            int len = Math.Min(data.Length, Size - offset);
            Buffer.BlockCopy(data, 0, Data, offset, len);
            if (DataFile != null)
                DataFile.IsDirty = true;
        }

        /// <summary>
        /// Copies min(size, Size) bytes to the segment start. Unlike the offset overload, it leaves
        /// any linked DataFile's IsDirty flag untouched.
        /// </summary>
        public void setDataBytes(byte[] data, int size)
        {
            if (data == null)
                throw new ArgumentException("may not be null", "data");
            IsInitialized = true;

            int len = Math.Min(size, Size);
            Buffer.BlockCopy(data, 0, Data, 0, len);
        }

        /// <summary>
        /// An empty or null value always matches, and an uninitialized segment never does.
        /// Addresses that pass the end check but lie below the segment start make getDataBytes
        /// throw, and that exception is turned into false.
        /// </summary>
        internal bool matchesString(uint address, string value)
        {
            if (string.IsNullOrEmpty(value))
                return true;
            if (!IsInitialized)
                return false;
            if (address + value.Length > Address + Size)
                return false;

            try
            {
                var bytes = getDataBytes(address, (uint)value.Length);
                return value == Encoding.ASCII.GetString(bytes, 0, bytes.Length);
            }
            catch (ArgumentOutOfRangeException)
            {
                return false;
            }
        }

        /// <summary>
        /// Check whether the segment covers memory area
        /// </summary>
        /// <param name="address"></param>
        /// <param name="len"></param>
        /// <returns>true, if covered</returns>
        public bool isMemoryIn(long address, int len)
        {
            // Checks overlap rather than full coverage. It is true if the start lies in [Address,
            // Address+Size) or the exclusive end lies in (Address, Address+Size]. For a segment at
            // 0x1000 of size 0x100, address 0xFF0 with len 0x20 ends at 0x1010 and returns true. A
            // range that starts before the segment and ends after it returns false.
            long lastAddress = Address + Size;
            if (address >= Address && address < lastAddress)
                return true;

            var endAddress = address == 0xffffffff ? uint.MaxValue : (address + len);
            return endAddress > Address && endAddress <= lastAddress;
        }

        /// <summary>
        /// A zero size returns 0 instead of dividing by zero. For example, 0x40 used bytes out of
        /// 0x100 gives 25.
        /// </summary>
        public double getUsageInPercent(MemoryRangeList ranges)
        {
            if (Size == 0)
                return 0;
            return (getUsedBytes(ranges) * 100d) / Size;
        }
        /// <summary>
        /// Gets amount of bytes within this memory segment
        /// </summary>
        /// <param name="ranges">ranges</param>
        /// <returns>usage in bytes</returns>
        public long getUsedBytes(MemoryRangeList ranges)
        {
            long usage = 0;
            long startAddr = Address;
            long endAddrIncl = Address + Size;
            for (int i = 0; i < ranges.Count; i++)
            {
                var r = ranges[i];
                if (r.Start <= endAddrIncl && r.Next >= startAddr)
                {
                    if (r.Start < startAddr)
                        usage += (Math.Min(r.Next, endAddrIncl) - startAddr);
                    else if (r.Next > endAddrIncl)
                        usage += (endAddrIncl - r.Start);
                    else
                        usage += (r.Next - r.Start);
                }
            }
            return usage;
        }

        /// <summary>
        /// The CRC is computed only for initialized segments, and the file state reads "changed"
        /// only when a DataFile is linked and dirty.
        /// </summary>
        public override string ToString()
        {
            return string.Format(Properties.Resources.strMemorySegmentDesc,
                PrgType,
                Address,
                Size,
                this.IsInitialized ? Checksum.CRC32(Data, 0, Size) : 0,
                this.IsInitialized ? "initialized" : "not initialized",
                this.DataFile != null ? (this.DataFile.IsDirty ? "changed" : "unchanged") : "unchanged");
        }

        /// <summary>
        /// Copies the DataFile link, PrgType and BinFileOffset, but the clone and the original
        /// share one Data array, so a write through either is visible in both.
        /// </summary>
        public object Clone()
        {
            return new MemorySegment(Address, Size, Data, IsInitialized)
            {
                DataFile = this.DataFile,
                PrgType = this.PrgType,
                BinFileOffset = this.BinFileOffset
            };
        }
    }

    public sealed class MemorySegmentList : List<MemorySegment>, ICloneable
    {
        public MemorySegmentList() : base()
        { }

        /// <summary>
        /// Sorts once at construction; later Add calls and the parameterless constructor leave the
        /// order as it is.
        /// </summary>
        public MemorySegmentList(IEnumerable<MemorySegment> list) : base()
        {
            AddRange(list);
            Sort(sortDataSegsToFront);
        }

        /// <summary>
        /// Returns a memory segment that covers the specified memory area
        /// </summary>
        /// <param name="address">address</param>
        /// <param name="len">length</param>
        /// <returns>the covering segment, or null if none exists</returns>
        public MemorySegment findMemSeg(uint address, int len)
        {
            // Scans from the end, so when several segments match, the last one in list order wins.
            // In a list sorted by this class, that is a non-DATA segment with the highest address,
            // ahead of any DATA segment.
            for (int i = Count - 1; i >= 0; --i)
            {
                MemorySegment seg = this[i];
                if (seg.isMemoryIn(address, len))
                    return seg;
            }
            return null;
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat(Properties.Resources.strMemorySegmentCount, Count);
            for (var i = 0; i < Count; i++)
                sb.Append(string.Format("{0}\n", this[i]));
            // Drops the newline appended after the last segment.
            sb.Remove(sb.Length - 1, 1);
            return sb.ToString();
        }

        /// <summary>
        /// DATA segments come before every other type. Any other pair, including two different
        /// non-DATA types, is ordered by address alone.
        /// </summary>
        public static int sortDataSegsToFront(MemorySegment seg1, MemorySegment seg2)
        {
            if (seg1 == seg2)
                return 0;

            if (seg1.PrgType != seg2.PrgType)
            {
                if (seg1.PrgType == MEMORYPRG_TYPE.DATA)
                    return -1;
                if (seg2.PrgType == MEMORYPRG_TYPE.DATA)
                    return 1;
            }
            return sortByAddr(seg1, seg2);
        }

        internal static int sortByAddr(MemorySegment seg1, MemorySegment seg2)
        {
            return seg1.Address.CompareTo(seg2.Address);
        }

        /// <summary>
        /// Each segment is cloned, and the new list is sorted again by the MemorySegmentList
        /// constructor.
        /// </summary>
        public object Clone()
        {
            var list = new List<MemorySegment>();
            for (int i = 0; i < Count; i++)
                list.Add((MemorySegment)this[i].Clone());
            return new MemorySegmentList(list);
        }
    }
}
