/*
 * Builds the CCP DAQ lists from the configured source and raster pairs, keyed by DAQ list number,
 * and then assigns the measurements through the base class. The dictionary is sorted, so lists are
 * added in ascending number order.
 */
namespace bravelia.Comm.CCP
{
    using System.Collections.Generic;

    using bravelia.ASAP2;
    using bravelia.ASAP2.CCP;

    public sealed class DAQDictCCP : DAQDict
    {
        internal int fillDAQDict(SortedDictionary<ushort /* DAQ list number: 0..63 */,
            SourceAndRaster /* SourceAndRaster item */> sourceAndRasters, IList<DAQMeasurement> measurableObjects)
        {
            foreach (var item in sourceAndRasters)
            {
                var number = item.Key;
                var cSource = item.Value.Source;

                // Only an active source with a QP_BLOB node gives a fully set up list with event
                // channel, CAN ID, first PID, size and cycle time. Every other number still gets
                // an empty list, so no number is skipped.
                if (cSource.Active)
                {
                    var QPBlob = cSource?.getNode<A2LCCP_QP_BLOB>(false);

                    if (QPBlob != null)
                    {
                        var time = A2LCCP_NODE.getCycleTime(cSource.ScalingUnit, cSource.Rate);
                        base.Add(new DAQListCCP(number, (ushort)item.Value.Raster.EvtChnNo, QPBlob.CANId, QPBlob.FirstPID, (byte)QPBlob.Length, time));
                        continue;
                    }
                }

                base.Add(new DAQListCCP(number));
            }

            return fillDAQLists(measurableObjects, true);
        }
    }
}
