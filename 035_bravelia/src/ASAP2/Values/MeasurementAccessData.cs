/*
 * Gives read and write access to the memory behind a list of measurements. The constructor turns
 * each measurement into an address range and reduces the list with `reduce(0, 0)`. It then gives
 * each resulting range its own zeroed byte buffer, so a buffer's index always matches its range's
 * index in `MemoryRanges`. Every accessor first finds the range holding the requested bytes and
 * works on that buffer with an offset from the range start. The raw and physical value helpers
 * build on this by working out a measurement's element address, then converting through its data
 * type and computation method.
 */
using System;
using System.Collections.Generic;

using bravelia.Helpers;

namespace bravelia.ASAP2.Values
{
    public sealed class MeasurementAccessData
    {
        #region Fields

        /// <summary>
        /// Holds one entry per reduced address range. The entry at index i describes the buffer at
        /// the same index in memValues.
        /// </summary>
        MemoryRangeList memRange; // does the work for offsets
        List<byte[]> memValues;

        #endregion

        #region Constructors

        public MeasurementAccessData(List<A2LMEASUREMENT> measurements)
        {
            this.memRange = new MemoryRangeList(); // does the work for offsets
            foreach (var m in measurements)
            {
                var start = m.Address;
                // Next is exclusive. For example, Address 0x100 with a memory size of 8 gives the
                // range 0x100 to 0x108.
                var next = (uint)(start + m.getMemorySize());
                this.memRange.Add(new MemoryRange(start, next));
            }
            this.memRange.reduce(0, 0);

            this.memValues = new List<byte[]>();
            foreach (var mr in this.memRange)
            {
                // Each buffer is exactly as long as its range and starts zero-filled until setData
                // writes into it.
                this.memValues.Add(new byte[mr.Next - mr.Start]);
            }            
        }

        #endregion

        #region Properties

        public MemoryRangeList MemoryRanges
        {
            get { return memRange; }
        }

        public List<byte[]> DataChunks
        {
            get { return memValues; }
        }

        #endregion

        #region Methods

        public byte[] getData(uint address, int size)
        {
            // get index, is overall a match?
            int rangeIdx = this.memRange.findRangeIndex(address, size);
            if (rangeIdx < 0)
                return null;

            // check offsets
            MemoryRange mr = this.memRange[rangeIdx];
            // findRangeIndex may match on the start address alone, so this also checks the end.
            // For example, a range 0x1000 to 0x1010 accepts address 0x1008 with size 4, but
            // rejects size 12, because 0x1014 is past 0x1010. The long casts keep the sum from
            // wrapping.
            if ((long)mr.Next < ((long)address + size))
                return null;

            // copy values
            byte[] values = new byte[size];
            // The offset is relative to the range start. Address 0x1008 in a range starting at
            // 0x1000 copies from index 8 of that range's buffer.
            Buffer.BlockCopy(this.memValues[rangeIdx], (int)(address - mr.Start), values, 0, size);
            return values;
        }

        /// <summary>
        /// Like the method above, but copies nothing. It hands back the range's whole buffer
        /// together with the start offset of the requested bytes, so callers read the stored bytes
        /// in place.
        /// </summary>
        public bool getData(uint address, int size, out byte[] data, out int offset)
        {
            data = null;
            offset = 0;

            // get index, is overall a match?
            int rangeIdx = this.memRange.findRangeIndex(address, size);
            if (rangeIdx < 0)
                return false;

            // check offsets
            MemoryRange mr = this.memRange[rangeIdx];
            if ((long)mr.Next < ((long)address + size))
                return false;

            // The returned array is the stored buffer itself, so writing into it changes the held
            // data.
            data = this.memValues[rangeIdx];
            offset = (int)(address - mr.Start);
            return true;
        }

        /// <summary>
        /// Writes the bytes into the buffer of the range holding them. It returns false when no
        /// single range covers the whole write.
        /// </summary>
        public bool setData(uint address, byte[] data)
        {
            // get index, is overall a match?
            int rangeIdx = this.memRange.findRangeIndex(address, data.Length);
            if (rangeIdx < 0)
                return false;

            // check offsets
            MemoryRange mr = this.memRange[rangeIdx];
            if ((ulong)mr.Next < (ulong)(address + data.Length))
                return false;

            // copy values
            Buffer.BlockCopy(data, 0, memValues[rangeIdx], (int)(address - mr.Start), data.Length);
            return true;
        }

        public bool getRawValue(A2LMEASUREMENT measurement, out double rawValue)
        {
            return getRawValue(measurement, 0, 0, out rawValue);
        }

        public bool getRawValue(A2LMEASUREMENT measurement, int x, int y, out double rawValue)
        {
            // Only curves or maps, which have a MatrixDim, may be indexed. Asking for a nonzero x
            // or y on a scalar measurement throws an ApplicationException.
            if (x > 0 || y > 0)
            {
                if (measurement.MatrixDim == null) // not a curve or map measurement
                    throw new ApplicationException();
            }

            var size = measurement.DataType.getSizeInByte();
            // The element's address is the base address plus the offset that getAddressOffset
            // works out for (x, y).
            uint offset = measurement.Address + measurement.getAddressOffset(x, y);

            // NaN is returned alongside false when the bytes aren't held.
            rawValue = double.NaN;

            byte[] source;
            int sourceOffset;
            if (!getData(offset, size, out source, out sourceOffset))
                return false;

            rawValue = Extensions.getSingleRawValue(source, sourceOffset, measurement.DataType, measurement.ByteOrder, measurement.BitMask, 1);
            return true;
        }

        public bool getPhysValue(A2LMEASUREMENT measurement, out double value)
        {
            return getPhysValue(measurement, 0, 0, out value);
        }

        public bool getPhysValue(A2LMEASUREMENT measurement, int x, int y, out double value)
        {
            if (!getRawValue(measurement, x, y, out value))
                return false;
            // The raw value is turned into a physical one through the measurement's computation
            // method.
            value = measurement.RefCompuMethod.toPhysical(value);
            return true;
        }

        public bool setPhysValue(A2LMEASUREMENT measurement, int x, int y, double value)
        {
            value = measurement.RefCompuMethod.toRaw(measurement.DataType, value);
            // The physical value is converted back to raw, then packed into bytes for the
            // measurement's data type and byte order. An all-ones mask is used when packing.
            byte[] rawValue = Extensions.getSingleRawValueBuffer(value, measurement.DataType, measurement.ByteOrder, UInt64.MaxValue, 1);
            return setData(measurement.Address + measurement.getAddressOffset(x, y), rawValue);
        }

        #endregion
    }
}
