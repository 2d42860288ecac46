/*
 * Enumerations for XCP settings. Several types are flags whose bits combine with OR, while others
 * carry protocol codes or byte counts that are used directly as numbers. Where a NotSet member
 * exists it is usually 0, the default of a fresh field, but ChecksumSxI and XCP_PACKET_ALIGMENT
 * place it elsewhere, and some types have no zero member at all.
 */
namespace bravelia.ASAP2.XCP
{
    public enum ChecksumSxI
    {
        /// <summary>
        /// NotSet is -1, so a default-initialized field reads as NO_CHECKSUM, not NotSet.
        /// </summary>
        NotSet = -1,
        NO_CHECKSUM = 0,
        CHECKSUM_BYTE = 1,
        CHECKSUM_WORD = 2
    }
    /// <summary>
    /// COMM_MODE_BASIC
    /// </summary>
    [System.Flags]
    public enum CommModeBasic : byte
    {
        NotSet = 0,
        BigEndian = 0x01,
        /// <summary>
        /// AddressGranularityBYTE is 0, the same as NotSet, so HasFlag on it is always true; byte
        /// granularity means neither 0x02 nor 0x04 is set. Example: 0x41 is BigEndian plus
        /// SlaveBlockMode with byte granularity.
        /// </summary>
        AddressGranularityBYTE = 0x00,
        AddressGranularityWORD = 0x02,
        AddressGranularityDWORD = 0x04,
        SlaveBlockMode = 0x40,
        Optional = 0x80
    }
    public enum DTO_CTR_DAQ_MODE
    {
        NotSet = 0,
        INSERT_COUNTER = 1,
        INSERT_STIM_COUNTER_COPY = 2
    }
    public enum DTO_CTR_STIM_MODE
    {
        NotSet = 0,
        DO_NOT_CHECK_COUNTER = 1,
        CHECK_COUNTER = 2
    }
    /// <summary>
    /// PAG / PAGE_PROPERTY
    /// </summary>
    [System.Flags]
    public enum PAGProperties : byte
    {
        NotSet = 0,
        FreezeSupported = 0x01
    }
    /// <summary>
    /// SxI / PARITY
    /// </summary>
    public enum ParityType
    {
        NONE = 0,
        ODD = 1,
        EVEN = 2
    }
    /// <summary>
    /// SxI / STOP_BITS
    /// </summary>
    public enum StopBitsType
    {
        /// <summary>
        /// No member is 0, so default(StopBitsType) is an unnamed value.
        /// </summary>
        ONE_STOP_BIT = 1,
        TWO_STOP_BITS = 2
    }
    public enum SyncModeSize
    {
        NotSet = 0,
        /// <summary>
        /// Each value is a size in bytes, e.g. DWORD is 4.
        /// </summary>
        BYTE = 1,
        WORD = 2,
        DWORD = 4
    }
    /// <summary>
    /// XCP_ADDRESS_EXT
    /// </summary>
    public enum XCP_ADDRESS_EXT : byte
    {
        FREE = 0x00,
        ODT = 0x01,
        DAQ = 0x02
    }
    /// <summary>
    /// AVAILABLE_EVENT / ADDRESS_MODE
    /// </summary>
    public enum XCP_ADDRESS_MODE
    {
        NotSet,
        DAQ,
        EVENT,
        ODT,
        NONE

    }
    public enum XCP_ALIGNMENT
    {
        /// <summary>
        /// Values are byte counts, e.g. _32_BIT is 4. There is no 0 member, so
        /// default(XCP_ALIGNMENT) has no name.
        /// </summary>
        _8_BIT = 1,
        _16_BIT = 2,
        _32_BIT = 4,
        _64_BIT = 8
    }
    /// <summary>
    /// COMM_MODE_INFO / BLOCK_MODE
    /// </summary>
	[System.Flags]
    public enum XCP_BLOCK_MODE
    {
        /// <summary>
        /// STANDARD is 0, meaning no bits are set; SLAVE | MASTER is 0x03.
        /// </summary>
        STANDARD = 0x00,
        SLAVE = 0x01,
        MASTER = 0x02,
        INTERLEAVED = 0x04
    }
    /// <summary>
    /// TIMESTAMP_CORRELATION / GET_DAQ_CLOCK_MULTICAST / CLOCK_EPOCH
    /// </summary>
    public enum XCP_CLOCK_EPOCH
    {
        ATOMIC_TIME = 0x00,
        UNIVERSAL_COORDINATED_TIME = 0x01,
        ARBITRARY = 0x02
    }
    /// <summary>
    /// TIMESTAMP_CORRELATION / GET_DAQ_CLOCK_MULTICAST / CLOCK_MODE
    /// </summary>
    public enum XCP_CLOCK_MODE
    {
        XCP_SLAVE_CLOCK = 0x00,
        ECU_CLOCK = 0x01,
        XCP_SLAVE_GRANDMASTER_CLOCK = 0x02,
        ECU_GRANDMASTER_CLOCK = 0x03
    }
    /// <summary>
    /// TIMESTAMP_CORRELATION / GET_DAQ_CLOCK_MULTICAST / CLOCK_READABILITY
    /// </summary>
    public enum XCP_CLOCK_READABILITY
    {
        RANDOMLY_READABLE = 0x00,
        LIMITED_READABLE = 0x01,
        NOT_READABLE = 0x02
    }
    /// <summary>
    /// TIMESTAMP_CORRELATION / GET_DAQ_CLOCK_MULTICAST / CLOCK_SYNCH_FEATURE
    /// </summary>
    public enum XCP_CLOCK_SYNC_FEATURE
    {
        SYN_UNSUPPORTED = 0x00,
        SYNCHRONIZATION_ONLY = 0x01,
        SYNTONIZATION_ONLY = 0x02,
        /// <summary>
        /// SYN_ALL (3) equals the two single features ORed together, although this enum is not
        /// marked as flags.
        /// </summary>
        SYN_ALL = 0x03
    }
    public enum XCP_DAQ_LIST_CAN_SAMPLE_RATE
    {
        NotSet = 0,
        SINGLE = 1,
        TRIPLE = 2
    }
    public enum XCP_DAQ_LIST_CAN_TYPE
    {
        NotSet = 0,
        VARIABLE = 1,
        FIXED = 2
    }
    /// <summary>
    /// DAQ_LIST_TYPE
    /// </summary>
    public enum XCP_DAQ_LIST_TYPE
    {
        NotSet,
        DAQ,
        STIM,
        DAQ_STIM
    }
    /// <summary>
    /// XCP / DAQ_MODE
    /// </summary>
    public enum XCP_DAQ_MODE
    {
        STATIC,
        DYNAMIC
    }
    /// <summary>
    /// XCP_ECU_ACCESS
    /// </summary>
	[System.Flags]
    public enum XCP_ECU_ACCESS : byte
    {
        /// <summary>
        /// Each member holds exactly one bit and none is 0. A combined value such as 0x06 holds
        /// both WITHOUT_XCP_ONLY and WITH_XCP_ONLY.
        /// </summary>
        NOT_ALLOWED = 0x01,
        WITHOUT_XCP_ONLY = 0x02,
        WITH_XCP_ONLY = 0x04,
        DONT_CARE = 0x08
    }
    public enum XCP_ENDPOINT
    {
        NotSet = 0,
        IN = 1,
        OUT = 2
    }
    public enum XCP_GROUP_MODE
    {
        ELEMENT_GROUPED = 0,
        EVENT_GROUPED = 1
    }
    public enum XCP_HEADER_LEN
    {
        NotSet = 0,
        BYTE = 1,
        CTR_BYTE = 2,
        FILL_BYTE = 3,
        WORD = 4,
        CTR_WORD = 5,
        FILL_WORD = 6
    }
    /// <summary>
    /// XCP_ID_FIELD / TYPE
    /// </summary>
    public enum XCP_ID_FIELD_TYPE
    {
        ABSOLUTE = 0,
        BYTE = 1,
        WORD = 2,
        ALIGNED = 3
    }
    /// <summary>
    /// XCP_MEMORY_ACCESS
    /// </summary>
    public enum XCP_MEMORY_ACCESS
    {
        NOT_ALLOWED = 0,
        ALLOWED = 1
    }
    /// <summary>
    /// XCP_MESSAGE_PACKING
    /// </summary>
    public enum XCP_MESSAGE_PACKING
    {
        SINGLE = 0,
        MULTIPLE = 1,
        STREAMING = 2
    }
    public enum XCP_NATIVE_TIMESTAMP_SIZE
    {
        /// <summary>
        /// These are codes, not sizes: FOUR_BYTE is 0 and EIGHT_BYTE is 1.
        /// </summary>
        FOUR_BYTE = 0,
        EIGHT_BYTE = 1
    }
    public enum XCP_ODT_ENTRY_SIZE : byte
    {
        /// <summary>
        /// Values are byte counts, with DLONG at 8.
        /// </summary>
        BYTE = 0x01,
        WORD = 0x02,
        DWORD = 0x04,
        DLONG = 0x08
    }
	[System.Flags]
    public enum XCP_OPTIMISATION_TYPE : byte
    {
        DEFAULT = 0,
        /// <summary>
        /// Values 0x03 and 0x05 share bits with other members, so HasFlag(ODT_TYPE_16) is also true
        /// for ODT_TYPE_64 and MAX_ENTRY_SIZE; compare these as whole codes.
        /// </summary>
        ODT_TYPE_16 = 0x01, ODT_TYPE_32 = 0x02, ODT_TYPE_64 = 0x03, ODT_TYPE_ALIGNMENT = 0x04,
            MAX_ENTRY_SIZE = 0x05
    };
    /// <summary>
    /// XCP_OVERLOAD_MSG / INDICATION
    /// </summary>
    public enum XCP_OVERLOAD_IND
    {
        NotSet = 0,
        INDICATION = 1,
        PID = 2,
        EVENT = 3
    }
    public enum XCP_PACKET_ALIGMENT
    {
        _8 = 0,
        _16 = 1,
        _32 = 2,
        /// <summary>
        /// NotSet is 3, so a default-initialized field reads as _8 rather than NotSet.
        /// </summary>
        NotSet = 3
    };
    /// <summary>
    /// XCP_PACK
    /// </summary>
    public enum XCP_PACK_MODE
    {
        OPTIONAL = 0,
        MANDATORY = 1
    }
    /// <summary>
    /// PAGE_PROCESSOR / PGM_MODE
    /// </summary>
	[System.Flags]
    public enum XCP_PGM_MODE
    {
        /// <summary>
        /// Setting both bits gives 0x03, which holds both modes.
        /// </summary>
        ABSOLUTE = 0x01,
        FUNCTIONAL = 0x02
    }
    /// <summary>
    /// XCP_READ_WRITE_ACCESS
    /// </summary>
	[System.Flags]
    public enum XCP_READ_WRITE_ACCESS : byte
    {
        /// <summary>
        /// Same bit layout as XCP_ECU_ACCESS: one bit per member and no 0 member.
        /// </summary>
        NOT_ALLOWED = 0x01,
        WITHOUT_ECU_ONLY = 0x02,
        WITH_ECU_ONLY = 0x04,
        DONT_CARE = 0x08
    }
    public enum XCP_RESOURCE_STATE
    {
        NOT_ACTIVE = 0,
        ACTIVE = 1
    }
    /// <summary>
    /// EVENT_STIM / STIM_STS_MODE
    /// </summary>
    public enum XCP_STS_MODE
    {
        LAST = 0,
        FIRST = 1
    }
    /// <summary>
    /// EVENT_STIM / ATIM_SYNC_EDGE
    /// </summary>
    public enum XCP_SYNCEDGE
    {
        NotSet = 0,
        SINGLE = 1,
        DUAL = 2
    }
    public enum XCP_TIMESTAMP_RESOLUTION : byte
    {
        /// <summary>
        /// Codes 0 to 9 step by factors of ten from 1 ns to 1 s. Picosecond codes follow at 10 to
        /// 12, so a code above 9 cannot be turned into 10^code ns.
        /// </summary>
        _1NS = 0,
        _10NS = 1,
        _100NS = 2,
        _1US = 3,
        _10US = 4,
        _100US = 5,
        _1MS = 6,
        _10MS = 7,
        _100MS = 8,
        _1S = 9,
        _1PS = 10,
        _10PS = 11,
        _100PS = 12
    }
    /// <summary>
    /// TIMESTAMP_SUPPORTED / SIZE
    /// </summary>
    public enum XCP_TIMESTAMP_SIZE
    {
        /// <summary>
        /// Values are the timestamp size in bytes, and 0 means no size is set.
        /// </summary>
        NotSet = 0,
        BYTE = 1,
        WORD = 2,
        DWORD = 4
    }
    public enum XCP_TRANSCEIVER_DELAY_COMPENSATION
    {
        NotSet = 0,
        ON = 1,
        OFF = 2
    }
    public enum XCP_TRANSFER
    {
        BULK_TRANSFER = 0,
        INTERRUPT_TRANSFER = 1
    }
    public enum XCP_TS_RELATION
    {
        /// <summary>
        /// Same numbering as the first two XCP_CLOCK_MODE members.
        /// </summary>
        XCP_SLAVE_CLOCK = 0,
        ECU_CLOCK = 1
    }
}
