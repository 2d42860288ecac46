/*
 * Keeps timestamped DAQ records in arrival order and answers range, index and latest-value queries
 * by binary search over their times. One static lock object guards every store instance, so all
 * stores serialize on it. Methods calling each other take it again, which C#'s reentrant lock
 * permits. Values are decoded at the entry's DAQPosition and, for the Physical format, converted
 * through the measurement's compu method.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace bravelia.Comm.DAQStorage
{
    internal sealed class DAQDataStore : List<DAQDataStore.Sample>
    {
        private static readonly object SyncRoot = new object();

        /// <summary>
        /// Returns the index of the last sample whose time is not later
        /// than the given time (0 if there is none, -1 if the store is empty).
        /// </summary>
        int findIndex(double time)
        {
            if (Count == 0)
                return -1;

            int low = 0, high = this.Count;
            while (low < high)
            {
                int mid = low + (high - low) / 2;
                if (this[mid].Time <= time)
                    low = mid + 1;
                else
                    high = mid;
            }
            return low <= 0 ? 0 : low - 1;
        }

        /// <summary>
        /// Gives the index range covering start to end, including the last sample at or before
        /// start. Times 1, 2, 3, 4 with start 2.5 and end 3.5 give first 1 and last 2; an empty
        /// store gives -1 for both.
        /// </summary>
        void getRange(double end, double start, out int last, out int first)
        {
            lock (SyncRoot)
            {
                if ((last = findIndex(end)) < 0)
                {
                    first = -1;
                    return;
                }

                int low = 0, high = last + 1;
                while (low < high)
                {
                    int mid = low + (high - low) / 2;
                    if (this[mid].Time <= start)
                        low = mid + 1;
                    else
                        high = mid;
                }
                first = low > 0 ? low - 1 : 0;
            }
        }

        public void getValues(bravelia.Comm.ODTEntry entry, bravelia.Helpers.ValueObjectFormat format, IList<double> times, IList<double> values,
            double start = double.MinValue, double end = double.MaxValue, bool append = false)
        {
            if (entry.DAQPosition < 0)
                throw new NotSupportedException("this is only a data part of requested argument");

            // In append mode the last time already in times becomes the start, and samples at or
            // before it are skipped, so repeated calls add only newer points.
            double appendedUpTo = double.NaN;
            if (!append)
            {
                times.Clear();
                values.Clear();
            }
            else if (times.Count > 0)
                start = appendedUpTo = times[times.Count - 1];

            if (end < start)
                return;

            IEnumerable<Sample> samples;
            lock (SyncRoot)
            {
                getRange(end, start, out int last, out int first);
                if (first < 0 || last < 0)
                    return;

                // The range is copied under the lock so decoding can run after it is released.
                samples = this.Skip(first).Take(last - first + 1).ToList();
            }

            var measurement = entry.Measurement;
            var compuMethod = format == bravelia.Helpers.ValueObjectFormat.Physical ? measurement.RefCompuMethod : null;
            var dataType = measurement.DataType;
            var byteOrder = measurement.ByteOrder;
            var bitMask = measurement.BitMask;
            foreach (var sample in samples)
            {
                if (sample.Time <= appendedUpTo)
                    continue;
                times.Add((double)sample.Time);
                var value = sample.Data.getSingleRawValue(entry.DAQPosition, dataType, byteOrder, bitMask, 1);
                if (compuMethod != null)
                    value = compuMethod.toPhysical(value);
                values.Add(value);
            }
        }

        internal bool tryGetDataPoint(bravelia.Comm.ODTEntry entry, int index, bravelia.Helpers.ValueObjectFormat format, out bravelia.Helpers.DataPoint point)
        {
            lock (SyncRoot)
            {
                // An index outside the store yields false and a default point.
                if (index < 0 || index >= Count)
                {
                    point = new bravelia.Helpers.DataPoint();
                    return false;
                }
                var sample = this[index];
                var measurement = entry.Measurement;
                var dataType = measurement.DataType;
                var byteOrder = measurement.ByteOrder;
                var bitMask = measurement.BitMask;
                var value = sample.Data.getSingleRawValue(entry.DAQPosition, dataType, byteOrder, bitMask, 1);
                if (format == bravelia.Helpers.ValueObjectFormat.Physical)
                    value = measurement.RefCompuMethod.toPhysical(value);

                point = new bravelia.Helpers.DataPoint((double)sample.Time, value);
                return true;
            }
        }

        internal double getValue(bravelia.Comm.ODTEntry entry, bravelia.Helpers.ValueObjectFormat format, double time = double.NaN)
        {
            lock (SyncRoot)
            {
                // NaN asks for the newest sample. A time before the first sample still maps to
                // index 0, while an empty store gives -1, which tryGetDataPoint rejects, so NaN is
                // returned.
                int index = double.IsNaN(time) ? Count - 1 : findIndex(time);
                return !tryGetDataPoint(entry, index, format, out bravelia.Helpers.DataPoint point) ? double.NaN : point.Y;
            }
        }

        internal void addData(double time, byte[] data)
        {
            lock (SyncRoot)
            {
                Add(new Sample(time, data));
                // On reaching 100001 samples the oldest 10000 are dropped, leaving 90001.
                if (Count > 100000)
                    RemoveRange(0, Count / 10);
            }
        }

        internal void clearData()
        {
            lock (SyncRoot)
                Clear();
        }


        internal struct Sample
        {
            public readonly double Time;
            public readonly byte[] Data;

            internal Sample(double time, byte[] data)
            {
                Time = time;
                Data = data;
            }
        }
    }
}
