/*
 * Enumerations for KWP2000 settings; members without initializers count up from 0, so each type's
 * first member is its default value.
 */
namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// ADDRESS_INFO / LOCATION
    /// </summary>
    public enum AddressLocation
    {
        INTERN,
        EXTERN
    }
    /// <summary>
    /// PAGE / COPY_MODE
    /// </summary>
    public enum KWP_COPY_MODE
    {
        RAM_InitByECU,
        RAM_InitByTool
    }
    /// <summary>
    /// DATA_ACCESS
    /// </summary>
	[System.Flags]
    public enum KWP_DATA_ACCESS_FLAGS
    {
        /// <summary>
        /// Access rights combine as bits, e.g. ReadData | ReadCode is 5. No member is 0, so an
        /// empty set has no name.
        /// </summary>
        ReadData = 1,
        VerifyCode = 2,
        ReadCode = 4,
        RWOnlyOnActivePage = 8,
    }
    public enum KWP_FLASH_MODE
    {
        NOFLASHBACK,
        AUTOFLASHBACK,
        TOOLFLASHBACK
    }
    public enum KWP_FLASH_RESULT
    {
        RequestRoutineResults,
        StartRoutine,
        CodedResult
    }
    /// <summary>
    /// MEASUREMENT_INFO / MEASUREMENT_MODE
    /// </summary>
    public enum KWP_MEASUREMENT_MODE
    {
        ADDRESSMODE,
        BLOCKMODE
    }
    public enum KWP_PAGE_SWITCH_MODE
    {
        ESCAPE_CODE,
        LOCAL_ROUTINE
    }
    /// <summary>
    /// PHYSICAL_LAYER / LAYER
    /// </summary>
    public enum KWP_PHYSICAL_LAYER
    {
        /// <summary>
        /// KLINE_CAN (3) and KLINE_AND_CAN (4) are separate values, not a bit combination, since
        /// this enum is not marked as flags.
        /// </summary>
        NotSet,
        KLINE,
        CAN,
        KLINE_CAN,
        KLINE_AND_CAN
    }
    public enum KWP_STIMULATION_MODE
    {
        NotSet,
        /// <summary>
        /// The leading underscore lets a name that starts with a digit compile, as in _5Baud;
        /// NotSet is the default 0.
        /// </summary>
        _WuP,
        _5Baud
    }
    /// <summary>
    /// A2ML / KWP2000_VERSION / VERSION
    /// </summary>
    public enum KWP_VERSION
    {
        NotSet,
        VDA_1996
    }
}
