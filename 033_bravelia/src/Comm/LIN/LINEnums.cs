/*
 * Enumerates LIN checksum variants and supported baud rates, with Description texts for display.
 */
using System.ComponentModel;

namespace bravelia.Comm.LIN
{
    public enum ChecksumType
    {
        /// <summary>
        /// Legacy checksum (LIN protocol <= 1.3)
        /// </summary>
        CALC_CHECKSUM,
        /// <summary>
        /// Enhanced checksum (LIN protocol >= 2.0)
        /// </summary>
        CALC_CHECKSUM_ENHANCED
    }

    /// <summary>
    /// Backed by ushort, which holds every value up to 19200; NotSet (0) is the default.
    /// </summary>
    public enum LINBaudrate : ushort
    {
        [Description("Not set")]
        NotSet = 0,
        [Description("1200 Baud")]
        _1200Baud = 1200,
        [Description("2400 Baud")]
        _2400Baud = 2400,
        [Description("4800 Baud")]
        _4800Baud = 4800,
        [Description("9600 Baud")]
        _9600Baud = 9600,
        [Description("19200 Baud")]
        _19200Baud = 19200
    }
}
