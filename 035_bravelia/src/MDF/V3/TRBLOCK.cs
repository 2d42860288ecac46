using System.Collections.Generic;
using System.IO;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// One trigger event of a data group: trigger time, pre- and post-trigger times in seconds.
    /// </summary>
    public sealed class TriggerEvent
    {
        public double Time { get; set; }
        public double PreTime { get; set; }
        public double PostTime { get; set; }
    }

    /// <summary>
    /// Trigger block of a version 3 data group: "TR", block size, comment link, event count, then
    /// three doubles per event.
    /// </summary>
    public sealed class TRBLOCK
    {
        public List<TriggerEvent> TriggerEvents { get; } = new List<TriggerEvent>();

        internal TRBLOCK(BinaryReader br, long position)
        {
            long back = br.BaseStream.Position;
            br.BaseStream.Position = position + 4;
            br.ReadUInt32(); // comment link
            ushort count = br.ReadUInt16();
            for (int i = 0; i < count; i++)
                TriggerEvents.Add(new TriggerEvent { Time = br.ReadDouble(), PreTime = br.ReadDouble(), PostTime = br.ReadDouble() });
            br.BaseStream.Position = back;
        }
    }
}
