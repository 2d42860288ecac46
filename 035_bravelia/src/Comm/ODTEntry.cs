/*
 * Represents one placement of a measurement, or of one array element of it, inside a DAQ list. It
 * stores the array and data offsets and the byte size. Each value query goes to the owning list's
 * data buffer, with the entry itself passed as the key.
 */
using bravelia.ASAP2;
using bravelia.Helpers;
using System;
using System.Collections.Generic;

namespace bravelia.Comm
{
    public sealed class ODTEntry
    {
        public readonly DAQList DAQList;
        public readonly A2LMEASUREMENT Measurement;
        public readonly int ArrayOffset;
        public readonly int DataOffset;
        int daqPosition = -1;
        public readonly byte Size;
        private readonly byte bitOffset = byte.MaxValue;

        public ODTEntry(DAQList daqList, A2LMEASUREMENT measurement, int arrayOffset, int dataOffset, byte size)
        {
            this.DAQList = daqList; this.Measurement = measurement; this.ArrayOffset = arrayOffset; this.DataOffset = dataOffset;
            this.Size = size;
        }

        public int Count => DAQList.DataBuffer.Count;
        /// <summary>
        /// Element number within the array; ArrayOffset 8 with a 4-byte data type gives 2.
        /// </summary>
        public int Index => this.ArrayOffset / this.Measurement.DataType.getSizeInByte();
        /// <summary>
        /// Device address of this entry: the measurement address plus both offsets.
        /// </summary>
        public UInt32 Address => (UInt32)(Measurement.Address + this.ArrayOffset + this.DataOffset);
        public int DAQPosition { get => daqPosition; internal set => daqPosition = value; }
        /// <summary>
        /// Physical value at the current DAQ time.
        /// </summary>
        public double Value => DAQList.DataBuffer.GetValue(this, ValueObjectFormat.Physical, TimeBase.getDAQTime());
        public byte BitOffset => bitOffset;

        public void getData(ValueObjectFormat format, IList<double> xValues, IList<double> yValues, double start = Double.MinValue, double end = Double.MaxValue, bool append = false)
        {
            DAQList.DataBuffer.GetValues(this, format, xValues, yValues, start, end, append);
        }
        public double getCurrentValue(ValueObjectFormat format)
        {
            // Passes NaN instead of a timestamp, unlike Value, which passes the current DAQ time.
            return DAQList.DataBuffer.GetValue(this, format, double.NaN);
        }
        public bool getValue(int idx, ValueObjectFormat format, out DataPoint dataPoint)
        {
            return DAQList.DataBuffer.TryGetValue(this, idx, format, out dataPoint);
        }
    }
}
