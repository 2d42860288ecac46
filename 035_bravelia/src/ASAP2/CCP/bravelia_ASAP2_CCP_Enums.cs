/*
 * Enumerations for CCP settings. Most start with a NotSet member that takes 0, so a freshly
 * initialized field reads as unset; the page type combines bits and the scaling unit is a ushort
 * code.
 */
namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// CCP_ADDRESS_MODE
    /// </summary>
    public enum CCP_ADDRESS_MODE
    {
        NotSet,
        DAQ,
        ODT
    }
    /// <summary>
    /// CCP_CHECKSUM_CALC_TYPE
    /// </summary>
    public enum CCP_CHECKSUM_CALC_TYPE
    {
        NotSet,
        ACTIVE_PAGE,
        BIT_OR_WITH_OPT_PAGE
    }
    /// <summary>
    /// CCP_DAQ_MODE
    /// </summary>
    public enum CCP_DAQ_MODE
    {
        NotSet,
        ALTERNATING,
        BURST
    }
    /// <summary>
    /// Page type bits combine with OR, e.g. RAM | RAM_INIT_BY_TOOL gives 0x21. NotSet takes 0, the
    /// empty combination, and DEFAULT at 0x100 does not fit in a byte.
    /// </summary>
    [System.Flags]
    public enum CCP_MEMORY_PAGE_TYPE
    {
        NotSet,
        RAM = 0x01,
        ROM = 0x02,
        FLASH = 0x04,
        EEPROM = 0x08,
        RAM_INIT_BY_ECU = 0x10,
        RAM_INIT_BY_TOOL = 0x20,
        AUTO_FLASH_BACK = 0x40,
        FLASH_BACK = 0x80,
        DEFAULT = 0x100
    }
    /// <summary>
    /// CCP_SCALING_UNIT
    /// </summary>
    public enum CCP_SCALING_UNIT : ushort
    {
        _1US = 0x0000,
        _10US = 0x0001,
        _100US = 0x0002,
        _1MS = 0x0003,
        _10MS = 0x0004,
        _100MS = 0x0005,
        _1S = 0x0006,
        _10S = 0x0007,
        _1MIN = 0x0008,
        _1HOUR = 0x0009,
        _1DAY = 0x000A,
        /// <summary>
        /// Time codes run from 0 to 10; the angle-based codes start at 0x64 (100), so a cast value
        /// from 11 to 99 has no name.
        /// </summary>
        AngularDegrees  = 0x0064,
        Revolutions360Degrees = 0x0065,
        Cycle720Degrees = 0x0066,
        CylinderSegment = 0x0067,
        Event = 0x03E6,                 // 998
        OnValueChanged = 0x03E7,        // 999
        NonDeterministic = 0x03E8,
    }
}
