/*
 * Keeps the bookkeeping for a group of characteristics read adaptively: the characteristics
 * themselves, the memory ranges they cover, and a baseline tick count that isUpdateRequired
 * compares against a rate given in ScalingUnits.
 */
using System;
using System.Collections.Generic;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2.Helpers
{
    public sealed class AdaptiveState
    {
        public MemoryRangeList MemoryRanges;
        public long LastElapsedTicks;
        public readonly List<A2LCHARACTERISTIC> AdaptiveCharList;

        /// <summary>
        /// Records the characteristic and a range running from its address to its address plus its
        /// size.
        /// </summary>
        public void add(A2LCHARACTERISTIC characteristic)
        {
            AdaptiveCharList.Add(characteristic);
            var start = characteristic.Address;
            var end = (uint)(start + characteristic.getSize());
            MemoryRanges.Add(new MemoryRange(start, end));
        }

        /// <summary>
        /// The first call, recognised by the -1 set in the constructor, stores currentTicks and
        /// returns true. Later calls leave LastElapsedTicks unchanged and test whether the elapsed
        /// seconds, measured in 100 ns TimeSpan ticks, strictly exceed rate units. For example,
        /// Time_10mSec with rate 5 needs more than 0.05 s. Units not listed throw
        /// NotImplementedException.
        /// </summary>
        public bool isUpdateRequired(ScalingUnits unit, int rate, long currentTicks)
        {
            if (LastElapsedTicks < 0)
            {
                LastElapsedTicks = currentTicks;
                return true; // first time we have to read all
            }

            var elapsed = TimeSpan.FromTicks(currentTicks - LastElapsedTicks).TotalSeconds;

            switch (unit)
            {
                case ScalingUnits.Time_1uSec:
                    return elapsed > 1E-06 * rate;
                case ScalingUnits.Time_10uSec:
                    return elapsed > 1E-05 * rate;
                case ScalingUnits.Time_100uSec:
                    return elapsed > 1E-04 * rate;
                case ScalingUnits.Time_1mSec:
                    return elapsed > 1E-03 * rate;
                case ScalingUnits.Time_10mSec:
                    return elapsed > 1E-02 * rate;
                case ScalingUnits.Time_100mSec:
                    return elapsed > 1E-01 * rate;
                case ScalingUnits.Time_1Sec:
                    return elapsed > 1E0 * rate;
                case ScalingUnits.Time_10Sec:
                    return elapsed > 1E1 * rate;
                case ScalingUnits.Time_1Min:
                    return elapsed > 60 * rate;
                case ScalingUnits.Time_1Hour:
                    return elapsed > 3600 * rate;
                case ScalingUnits.Time_1Day:
                    return elapsed > 86400 * rate;
                default:
                    throw new NotImplementedException(unit.ToString());
            }
        }

        public AdaptiveState()
        {
            MemoryRanges = new MemoryRangeList();
            LastElapsedTicks = -1;
            AdaptiveCharList = new List<A2LCHARACTERISTIC>();
        }
    }
}
