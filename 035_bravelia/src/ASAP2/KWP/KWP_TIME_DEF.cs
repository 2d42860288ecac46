using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// KWP2000 timing data
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class KWP_TIME_DEF
    {
        #region Properties
        /// <summary>
        /// Gets/Sets the P1 maximum timing value.
        /// </summary>
        public ushort p1Max { get; set; }

        /// <summary>
        /// Gets/Sets the P2 minimum timing value.
        /// </summary>
        public ushort p2Min { get; set; }

        /// <summary>
        /// Gets/Sets the P2 maximum timing value.
        /// </summary>
        public ushort p2Max { get; set; }

        /// <summary>
        /// Gets/Sets the P3 minimum timing value.
        /// </summary>
        public ushort p3Min { get; set; }

        /// <summary>
        /// Gets/Sets the P3 maximum timing value.
        /// </summary>
        public ushort p3Max { get; set; }

        /// <summary>
        /// Gets/Sets the P4 minimum timing value.
        /// </summary>
        public ushort p4Min { get; set; } 
        #endregion
    }
}
