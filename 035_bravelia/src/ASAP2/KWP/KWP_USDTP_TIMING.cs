using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// KWP2000 timing data
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class KWP_USDTP_TIMING
    {
        /// <summary>
        /// Gets/Sets the AS timing value.
        /// </summary>
        public ushort AS { get; set; }

        /// <summary>
        /// Gets/Sets the BS timing value.
        /// </summary>
        public ushort BS { get; set; } 

        /// <summary>
        /// Gets/Sets the CD timing value.
        /// </summary>
        public ushort CD { get; set; }
    }
}
