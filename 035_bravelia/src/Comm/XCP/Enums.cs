/*
 * Named values for an XCP master: the command byte set, result codes, packet identifiers, event
 * and service codes, and the many bit fields and mode bytes carried in request and response
 * frames. Enums marked Flags mostly name single bits that callers OR together or test with
 * HasFlag, while plain enums hold one value per field. Several types reuse the same byte for
 * unrelated meanings, so a raw byte has meaning only together with the field it came from.
 * Description attributes attach message text that reflection can read.
 */
using System;
using System.ComponentModel;

namespace bravelia.Comm.XCP {
    /// <summary>
    /// Based on XCP v1.1
    /// </summary>
    public enum CommandCode : byte {
        /// <summary>
        /// Each of the 59 byte values from 0xC5 to 0xFF maps to exactly one member, though the
        /// listing is not in numeric order.
        /// </summary>
        Connect = 0xFF,
        Disconnect = 0xFE,
        GetStatus = 0xFD,
        Synch = 0xFC,
        GetCommModeInfo = 0xFB,
        GetId = 0xFA,
        SetRequest = 0xF9,
        GetSeed = 0xF8,
        Unlock = 0xF7,
        SetMTA = 0xF6,
        Upload = 0xF5,
        ShortUpload = 0xF4,
        BuildChecksum = 0xF3,
        TransportLayerCmd = 0xF2,
        UserCmd = 0xF1,
        Download = 0xF0,
        DownloadNext = 0xEF,
        DownloadMax = 0xEE,
        ShortDownload = 0xED,
        ModifyBits = 0xEC,
        SetCalPage = 0xEB,
        GetCalPage = 0xEA,
        GetPAGProcessorInfo = 0xE9,
        GetSegmentInfo = 0xE8,
        GetPageInfo = 0xE7,
        SetSegmentMode = 0xE6,
        GetSegmentMode = 0xE5,
        CopyCALPage = 0xE4,
        SetDAQPtr = 0xE2,
        WriteDAQ = 0xE1,
        SetDAQListMode = 0xE0,
        StartStopDAQList = 0xDE,
        StartStopSynch = 0xDD,
        WriteDAQMultiple = 0xC7,
        ReadDAQ = 0xDB,
        GetDAQClock = 0xDC,
        GetDAQProcessorInfo = 0xDA,
        GetDAQResolutionInfo = 0xD9,
        GetDAQListMode = 0xDF,
        GetDAQEventInfo = 0xD7,
        DtoCtrPproperties = 0xC5,
        ClearDaqList = 0xE3,
        GetDAQListInfo = 0xD8,
        FreeDAQ = 0xD6,
        AllocDAQ = 0xD5,
        AllocODT = 0xD4,
        AllocODTEntry = 0xD3,
        ProgramStart = 0xD2,
        ProgramClear = 0xD1,
        Program = 0xD0,
        ProgramReset = 0xCF,
        GetPGMProcessorInfo = 0xCE,
        GetSectorInfo = 0xCD,
        ProgramPrepare = 0xCC,
        ProgramFormat = 0xCB,
        ProgramNext = 0xCA,
        ProgramMax = 0xC9,
        ProgramVerify = 0xC8,
        TimeCorrelationProperties = 0xC6
    }

    /// <summary>
    /// Int-backed: slave error bytes run from 0x00 to 0x34, OK is 0xFF, and master-side failures
    /// start at 0x100. Implicit numbering continues after 0x100, so ERR_TIMEOUT is 0x101 and
    /// ERR_CANCELLED 0x102; ERR_INVALID_ARGUMENT is pinned to 0x103 and ERR_PROTOCOL_FAILURE
    /// follows as 0x104. ERR_CMD_SYNCH is 0x00, which makes it default(CmdResult).
    /// </summary>
    public enum CmdResult : int {
        /// <summary>
        /// Command processor synchronization
        /// </summary>
        [Description("Command processor synchronization")]
        ERR_CMD_SYNCH = 0x00,
        /// <summary>
        /// Command was not executed
        /// </summary>
        [Description("Command was not executed")]
        ERR_CMD_BUSY = 0x10,
        /// <summary>
        /// Command rejected because DAQ is running
        /// </summary>
        [Description("Command rejected because DAQ is running")]
        ERR_DAQ_ACTIVE = 0x11,
        /// <summary>
        /// Command rejected because PGM is running
        /// </summary>
        [Description("Command rejected because PGM is running")]
        ERR_PGM_ACTIVE = 0x12,
        /// <summary>
        /// Unknown command or not implemented optional command
        /// </summary>
        [Description("Unknown command or not implemented optional command")]
        ERR_CMD_UNKNOWN = 0x20,
        /// <summary>
        /// Command syntax invalid
        /// </summary>
        [Description("Command syntax invalid")]
        ERR_CMD_SYNTAX = 0x21,
        /// <summary>
        /// Command syntax valid but command parameter(s) out of range
        /// </summary>
        [Description("Command syntax valid but command parameter(s) out of range")]
        ERR_OUT_OF_RANGE = 0x22,
        /// <summary>
        /// The memory location is write protected
        /// </summary>
        [Description("The memory location is write protected")]
        ERR_WRITE_PROTECTED = 0x23,
        /// <summary>
        /// The memory location is not accessible
        /// </summary>
        [Description("The memory location is not accessible")]
        ERR_ACCESS_DENIED = 0x24,
        /// <summary>
        /// Access denied, Seed & Key is required
        /// </summary>
        [Description("Access denied, Seed & Key is required")]
        ERR_ACCESS_LOCKED = 0x25,
        /// <summary>
        /// Selected page not available
        /// </summary>
        [Description("Selected page not available")]
        ERR_PAGE_NOT_VALID = 0x26,
        /// <summary>
        /// Selected page mode not available
        /// </summary>
        [Description("Selected page mode not available")]
        ERR_MODE_NOT_VALID = 0x27,
        /// <summary>
        /// Selected segment not valid
        /// </summary>
        [Description("Selected segment not valid")]
        ERR_SEGMENT_NOT_VALID = 0x28,
        /// <summary>
        /// Sequence error
        /// </summary>
        [Description("Sequence error")]
        ERR_SEQUENCE = 0x29,
        /// <summary>
        /// DAQ configuration not valid
        /// </summary>
        [Description("DAQ configuration not valid")]
        ERR_DAQ_CONFIG = 0x2A,
        /// <summary>
        /// Memory overflow error
        /// </summary>
        [Description("Memory overflow error")]
        ERR_MEMORY_OVERFLOW = 0x30,
        /// <summary>
        /// Generic error
        /// </summary>
        [Description("Generic error")]
        ERR_GENERIC = 0x31,
        /// <summary>
        /// The slave internal program verify routine detects an error
        /// </summary>
        [Description("The slave internal program verify routine detects an error")]
        ERR_VERIFY = 0x32,
        /// <summary>
        /// Access to the requested resource is temporary not possible
        /// </summary>
        [Description("Access to the requested resource is temporary not possible")]
        ERR_RESOURCE_TEMPORARY_NOT_ACCESSIBLE = 0x33,
        /// <summary>
        /// Unknown sub command or not implemented optional sub command
        /// </summary>
        [Description("Unknown sub command or not implemented optional sub command")]
        ERR_SUBCMD_UNKNOWN = 0x34,

        /// <summary>
        /// Positive response
        /// </summary>
        [Description("Successful")] OK = 0xFF,

        /// <summary>
        /// Client error
        /// </summary>
        [Description("Send command failed")]
        ERR_SND_CMD_FAILED = 0x100,
        /// <summary>
        /// Client error
        /// </summary>
        [Description("Timeout")]
        ERR_TIMEOUT,
        /// <summary>
        /// Client error
        /// </summary>
        [Description("Command was canelled by user")]
        ERR_CANCELLED,
        /// <summary>
        /// Client error with return param in message
        /// </summary>
        [Description("Invalid argument failure")]
        ERR_INVALID_ARGUMENT = 0x103,
        /// <summary>
        /// Client error with return param in message
        /// </summary>
        [Description("Protocol failure (unexpected response length)")]
        ERR_PROTOCOL_FAILURE
    }

    public enum ConnectMode : byte {
        /// <summary>
        /// Normal takes the implicit value 0x00 and UserDefined is 0x01.
        /// </summary>
        Normal,
        UserDefined = 0x01
    }

    [Flags]
    public enum ResourceType : byte {
        /// <summary>
        /// The bits differ from the CCP enum of the same name: DAQ is 0x04 here and PGM 0x10, while
        /// 0x02 has no member.
        /// </summary>
        None = 0x00,
        CAL_PAG = 0x01,
        DAQ = 0x04,
        STIM = 0x08,
        PGM = 0x10
    }

    [Flags]
    public enum CommModeProgram : byte {
        /// <summary>
        /// Bits 0x01, 0x02 and 0x40 can be set together; the bits from 0x04 to 0x20 and 0x80 carry
        /// no name.
        /// </summary>
        None = 0x00,
        MasterBlockMode = 0x01,
        InterleavedMode = 0x02,
        SlaveBlockMode = 0x40
    }

    [Flags]
    public enum PayloadFmt : byte {
        /// <summary>
        /// Seven single-bit flags; XCP_SLV_DWORD with GRANDM_DWORD reads 0x05, and bit 0x80 has no
        /// member.
        /// </summary>
        None = 0x00,
        XCP_SLV_DWORD = 0x01,
        XCP_SLV_DLONG = 0x02,
        GRANDM_DWORD = 0x04,
        GRANDM_DLONG = 0x08,
        ECU_DWORD = 0x10,
        ECU_DLONG = 0x20,
        CLUSTER_IDENTIFIER = 0x40
    }

    [Flags]
    public enum ClockInfo : byte {
        /// <summary>
        /// Five single-bit flags from 0x01 to 0x10; a value of 0x03 reports both SLV_CLK_INFO and
        /// GRANDM_CLK_INFO.
        /// </summary>
        None = 0x00,
        SLV_CLK_INFO = 0x01,
        GRANDM_CLK_INFO = 0x02,
        CLK_RELATION = 0x04,
        ECU_CLK_INFO = 0x08,
        ECU_GRANDM_CLK_INFO = 0x10
    }

    [Flags]
    public enum ObservableClocks : byte {
        /// <summary>
        /// ECU_CLK_CANNOT_READ is 0x30, the OR of the two members before it, so
        /// HasFlag(ECU_CLK_CANNOT_READ) is true only when both 0x10 and 0x20 are set, while
        /// HasFlag(ECU_CLK_CAN_READ_RANDOM) is also true for 0x30.
        /// </summary>
        None = 0x00,
        XCP_SLV_CLK_AVAIL = 0x01,
        XCP_SLV_CLK_NOT_AVAIL = 0x02,
        GRANDM_CLK_AVAIL = 0x04,
        GRANDM_CLK_NOT_AVAIL = 0x08,
        ECU_CLK_CAN_READ_RANDOM = 0x10,
        ECU_CLK_CANNOT_READ_RANDOM = 0x20,
        ECU_CLK_CANNOT_READ = 0x30
    }

    [Flags]
    public enum SyncState : byte {
        /// <summary>
        /// SLV_CLK_IS_SYNTONIZED is 0x03 and contains the 0x01 bit, so a state of 0x03 also makes
        /// HasFlag(SLV_CLK_IS_SYNCRONIZED) true; telling the two apart takes an equality test on
        /// value &amp; 0x03.
        /// </summary>
        None = 0x00,
        SLV_CLK_IS_SYNCRONIZED = 0x01,
        SLV_CLK_IS_SYNTONIZED = 0x03,
        SLV_CLK_IS_NOT_SUPPORTED = 0x04,
        GRANDM_CLK = 0x08,
        ECU_CLK = 0x10,
        ECU_CLK_UNKNOWN = 0x20
    }

    [Flags]
    public enum TimeCorrGetPropsReq : byte {
        None = 0x00,
        /// <summary>
        /// A single request bit; 0x00 asks for nothing.
        /// </summary>
        GET_CLK_INFO = 0x01
    }

    [Flags]
    public enum TimeCorrSetProps : byte {
        /// <summary>
        /// Each option is its own bit. In SlaveConfig below the same bytes mean other things: 0x04
        /// there is DAQTsRelation and bridge enable is 0x10, not 0x04.
        /// </summary>
        None = 0x00,
        // either Response Format==SendOnInitTrigger or (Response Format==SendOnAllTrigger and  RESPONSE_FMT_ADV_EN=1)
        ResponseFmtSendOnInitTrigger = 0x01,
        ResponseFmtSendOnAllTrigger = 0x02,
        TimeSyncBridgeEnable = 0x04,
        TimeSyncBridgeDisable = 0x08,
        // SetProperties shall include the command
        SetClusterId = 0x10
    }

    public enum TimeOfTSSampling : byte {
        /// <summary>
        /// A plain sequence from implicit numbering: LowJitter is 1, PhysicalTransmission 2 and
        /// PhysicalReception 3.
        /// </summary>
        DuringCmdProcessing = 0,
        LowJitter,
        PhysicalTransmission,
        PhysicalReception
    }

    /// <summary>
    /// See DAQ.INFO
    /// </summary>
    [Flags]
    public enum DAQListProperties : byte {
        /// <summary>
        /// Four bits from 0x01 to 0x08 that combine: Predefined, EventFixed and DAQ together give
        /// 0x07; no member names 0x00.
        /// </summary>
        Predefined = 0x01,
        EventFixed = 0x02,
        DAQ = 0x04,
        STIM = 0x08
    }

    [Flags]
    public enum SetRequestMode : byte {
        /// <summary>
        /// No member names zero, so an empty request exists only as a cast of 0; bits combine, e.g.
        /// StoreCALRequest with ClearDAQRequest gives 0x09.
        /// </summary>
        StoreCALRequest = 0x01,
        StoreDAQRequestNoResume = 0x02,
        StoreDAQRequestResume = 0x04,
        ClearDAQRequest = 0x08
    }

    [Flags]
    public enum SessionState : byte {
        /// <summary>
        /// StoreDAQRequest is 0x04 here, unlike the two store-DAQ bits of SetRequestMode; bits
        /// 0x02, 0x10 and 0x20 have no member, and DAQRunning with Resume reads 0xC0.
        /// </summary>
        None = 0x00,
        StoreCALRequest = 0x01,
        StoreDAQRequest = 0x04,
        ClearDAQRequest = 0x08,
        DAQRunning = 0x40,
        Resume = 0x80
    }

    public enum PIDSlaveMaster : byte {
        /// <summary>
        /// Occupies the four highest byte values, 0xFC to 0xFF; any lower byte casts to a value
        /// with no name.
        /// </summary>
        SERV = 0xFC,
        EV = 0xFD,
        ERR = 0xFE,
        RES = 0xFF
    }

    /// <summary>
    /// CallBack is called with Event data
    /// </summary>
    public enum EventCodes : byte {
        /// <summary>
        /// Codes run from 0x00 to 0x0B except 0x04, plus 0xFD to 0xFF at the top of the byte; the
        /// Description text can serve as the message shown for an event.
        /// </summary>
        [Description("Slave starting in RESUME mode")] ResumeMode = 0x00,
        [Description("The DAQ configuration in non-volatile memory has been cleared. ")] ClearDAQ = 0x01,
        [Description("The DAQ configuration has been stored into non-volatile memory.")] StoreDAQ = 0x02,
        [Description("The calibration data has been stored into non-volatile memory.")] StoreCAL = 0x03,
        [Description("Slave requesting to restart time-out")] CmdPending = 0x05,
        [Description("DAQ processor overload.")] DAQOverload = 0x06,
        [Description("Session terminated by slave device.")] SessionTerminated = 0x07,
        [Description("Transfer of externally triggered timestamp")] TimeSync = 0x08,
        [Description("Indication of a STIM timeout")] STIMTimeout = 0x09,
        [Description("Slave entering SLEEP mode")] Sleep = 0x0A,
        [Description("Slave leaving SLEEP mode")] WakeUp = 0x0B,

        [Description("Lost DAQ data")] DAQDataLost = 0xFD,
        [Description("User-defined event")] User = 0xFE,
        [Description("Transport layer specific event")] Transport = 0xFF
    }

    public enum ServiceRequestCode : byte {
        /// <summary>
        /// Two codes, 0x00 and 0x01, each with Description text for display.
        /// </summary>
        [Description("Slave requesting to be reset")] Reset = 0x00,
        [Description("Slave transferring a byte stream of plain ASCII text.")] Text = 0x01
    }

    [Flags]
    public enum CalPageMode : byte {
        /// <summary>
        /// ECU and XCP combine to 0x03; ALL sits apart on bit 0x80, so all three together read
        /// 0x83.
        /// </summary>
        ECU = 0x01,
        XCP = 0x02,
        ALL = 0x80
    }

    public enum BasicAddressModeType : byte {
        Address = 0x00, // basic address mode returns 32bit address
        Length = 0x01 // returns length is available
    }

    public enum SeedModeType : byte {
        FirstPart = 0x00,
        RemainingPart = 0x01
    }

    [Flags]
    public enum SegmentMode : byte {
        None = 0x00,
        Freeze = 0x01
    }

    public enum SegmentInfoMode : byte {
        /// <summary>
        /// Three plain modes numbered 0x00 to 0x02; they are not flags and do not combine.
        /// </summary>
        GetBasicAddress = 0x00,
        GetStandardInfo = 0x01,
        GetAddressMapping = 0x02
    }

    public enum GetSegmentModeType : byte {
        /// <summary>
        /// Same three values, 0x00 to 0x02, as SegmentInfoMode above, under different names.
        /// </summary>
        Address = 0x00,
        Standard = 0x01, // returns length is available
        Mapping = 0x02
    }

    public enum MappingInfoModeType : byte {
        /// <summary>
        /// Plain values 0x00 to 0x02 selecting one of three kinds of mapping information.
        /// </summary>
        SourceAddress = 0x00,
        DestinationAddress = 0x01,
        LengthAddress = 0x02
    }

    [Flags]
    public enum DAQProperties : byte {
        /// <summary>
        /// All eight bits are named, so any byte reads as a flag combination; 0x31, for example, is
        /// Dynamic, TimestampSupported and PIDOffSupported.
        /// </summary>
        Dynamic = 0x01,
        PrescalerSupported = 0x02,
        ResumeSupported = 0x04,
        BitSTIMSupported = 0x08,
        TimestampSupported = 0x10,
        PIDOffSupported = 0x20,
        OverloadMSB = 0x40,
        OverloadEvent = 0x80
    }

    [Flags]
    public enum DAQTimestampMode : byte {
        /// <summary>
        /// Size and unit bits are separate flags: Size2 with Uint1 gives 0x24, and the four unit
        /// bits fill the high nibble.
        /// </summary>
        Size0 = 0x01, // no timestamp
        Size1 = 0x02, // size byte
        Size2 = 0x04, // size word
        TimestampFixed = 0x08,
        Uint0 = 0x10,
        Uint1 = 0x20,
        Uint2 = 0x40,
        Uint3 = 0x80
    }

    [Flags]
    public enum DAQListMode : byte {
        /// <summary>
        /// Alternating and Selected share 0x01, so a check for either also matches the other and
        /// ToString shows only one of the two names; bit 0x04 has no member.
        /// </summary>
        None = 0x00,
        Alternating = 0x01,
        Selected = 0x01,
        Direction = 0x02,
        DtoCtr = 0x08,
        Timestamp = 0x10,
        PIDOff = 0x20,
        Running = 0x40,
        Resume = 0x80
    }

    public enum ProgramClearMode : byte {
        /// <summary>
        /// Two values, 0x00 and 0x01, with Description text for display.
        /// </summary>
        [Description("Absolute")] AbsoluteAccess = 0x00,
        [Description("Functional")] FunctionalAccess = 0x01
    }

    [Flags]
    public enum ProgramProperties : byte {
        /// <summary>
        /// Four supported/required pairs fill all eight bits; 0x05 reads AbsoluteMode with
        /// CompressionSupported.
        /// </summary>
        None = 0x00,
        AbsoluteMode = 0x01,
        FunctionalMode = 0x02,
        CompressionSupported = 0x04,
        CompressionRequired = 0x08,
        EncryptionSupported = 0x10,
        EncryptionRequired = 0x20,
        NonSeqProgramSupported = 0x40,
        NonSeqProgramRequired = 0x80
    }

    public enum ProgramVerifyMode : byte {
        /// <summary>
        /// None has no initializer and follows SendingVerificationValue, so it is 0x02.
        /// </summary>
        [Description("Request to start internal Routine")] RequestToStartInternalRoutine = 0x00,
        [Description("Sending verification Value")] SendingVerificationValue = 0x01,
        None
    }

    [Flags]
    public enum CommModeOptional : byte {
        /// <summary>
        /// Shares 0x01 and 0x02 with CommModeProgram but has no 0x40 member.
        /// </summary>
        None = 0x00,
        MasterBlockMode = 0x01,
        InterleavedMode = 0x02
    }

    [Flags]
    public enum PageProperties : byte {
        /// <summary>
        /// Six access bits from 0x01 to 0x20; 0x3F sets all six, and the top two bits have no
        /// member.
        /// </summary>
        ECUAccessWithoutXCP = 0x01,
        ECUAccessWithXCP = 0x02,
        XCPReadAccessWithoutECU = 0x04,
        XCPReadAccessWithECU = 0x08,
        XCPWriteAccessWithoutECU = 0x10,
        XCPWriteAccessWithECU = 0x20
    }

    [Flags]
    public enum DAQKeyByte : byte {
        /// <summary>
        /// Several members are unions of bits rather than single bits: OptimisationType01 is 0x03,
        /// OptimisationType02 0x05 (bits 0x01 and 0x04), AdrExtensionODTDAQ 0x30 and IDFieldType11
        /// 0xC0. HasFlag on a union is true only when all of its bits are set, and
        /// HasFlag(OptimisationType0) is also true for 0x03 and 0x05.
        /// </summary>
        OptimisationType0 = 0x01,
        OptimisationType1 = 0x02,
        OptimisationType01 = 0x03,
        OptimisationType2 = 0x04,
        OptimisationType02 = 0x05,
        OptimisationType3 = 0x08,
        AdrExtensionODT = 0x10,
        AdrExtensionDAQ = 0x20,
        AdrExtensionODTDAQ = 0x30,
        IDFieldType0 = 0x40,
        IDFieldType1 = 0x80,
        IDFieldType11 = 0xC0
    }

    public enum GranODTEntrySize : byte {
        /// <summary>
        /// Each value equals the entry size in bytes, so (int)GranODTEntrySize.DWord gives 4 with
        /// no lookup table.
        /// </summary>
        Byte = 0x01,
        Word = 0x02,
        DWord = 0x04,
        QWord = 0x08
    }

    [Flags]
    public enum DTOCtrProperties : byte {
        /// <summary>
        /// All eight bits are named; 0x18 reads RelatedEventPresent with DAQModePresent.
        /// </summary>
        RelatedEventFixed = 0x01,
        DAQModeFixed = 0x02,
        STIMModeFixed = 0x04,
        RelatedEventPresent = 0x08,
        DAQModePresent = 0x10,
        STIMModePresent = 0x20,
        STIMCtrCpyPresent = 0x40,
        EctCtrPresent = 0x80
    }

    [Flags]
    public enum DTOCtrModifier : byte {
        /// <summary>
        /// The DAQ and STIM bits are swapped relative to DTOCtrMode below: here STIM is 0x01 and
        /// DAQ 0x02.
        /// </summary>
        None = 0x00,
        STIM = 0x01,
        DAQ = 0x02,
        RELATED_EVENT = 0x04
    }

    [Flags]
    public enum DTOCtrMode : byte {
        None = 0x00,
        /// <summary>
        /// DAQ is 0x01 and STIM 0x02; both together give 0x03.
        /// </summary>
        DAQ = 0x01,
        STIM = 0x02
    }

    [Flags]
    public enum DAQEventProperties : byte {
        /// <summary>
        /// Bits 0x01, 0x02, 0x10 and 0x20 have no member; DAQ and STIM together give 0x0C.
        /// </summary>
        DAQ = 0x04,
        STIM = 0x08,
        ConsistencyDAQ = 0x40,
        ConsistencyEvent = 0x80
    }

    [Flags]
    public enum GetIDRespType : byte {
        /// <summary>
        /// Two independent bits; a response with both set reads 0x03.
        /// </summary>
        TRANSFER_MODE = 0x01,
        COMPRESSED_ENCRYPTED = 0x02
    }

    /// <summary>
    /// XCP Spec v1.0, chapter 6.8
    /// </summary>
    public enum GetIDType : byte {
        /// <summary>
        /// The literals are written as decimal 00 to 04, which equal 0x00 to 0x04.
        /// </summary>
        [Description("ASCII text")] ASCII = 00,
        [Description("ASAP2 Filename (no extension)")] ASAP2FileNameWithoutExt = 01,
        [Description("ASAP2 Filename")] ASAP2FileName = 02,
        [Description("ASAP2 URL")] ASAP2URL = 03,
        [Description("ASAP2 File")] ASAP2File2Upload = 04
    }

    /// <summary>
    /// XCP Spec v1.0, chapter 6.18
    /// </summary>
    [Flags]
    public enum SlaveConfig : byte {
        /// <summary>
        /// Bit 0x04 here is DAQTsRelation and bridge enable is 0x10, whereas TimeCorrSetProps uses
        /// 0x04 for bridge enable; only 0x08 for bridge disable matches in both.
        /// </summary>
        None = 0x00,
        // either Response Format==SendOnInitTrigger or (Response Format==SendOnAllTrigger and  RESPONSE_FMT_ADV_EN=1
        ResponseFmtSendOnInitTrigger = 0x01,
        ResponseFmtSendOnAllTrigger = 0x02,
        DAQTsRelation = 0x04,
        /// <summary>
        /// Don't use with ResponseFmtSendOnAllTrigger
        /// </summary>
        TimeSyncBridgeDisabled = 0x08,
        /// <summary>
        /// Don't use with ResponseFmtSendOnAllTrigger
        /// </summary>
        TimeSyncBridgeEnabled = 0x10
    }

    public enum STIMTimeoutMode : byte {
        /// <summary>
        /// DAQListNo takes the implicit value 0x01.
        /// </summary>
        EventChannelNo = 0x00,
        DAQListNo
    }

    public enum TriggerInitiator : byte {
        /// <summary>
        /// Implicit numbering gives 0 to 7, so ReleaseECUReset is 6 and reserved is 7.
        /// </summary>
        HWTrigger = 0x00,
        EventDerived,
        MultiCast,
        MultiCastViaTimeSync,
        StateChangeInSynSync,
        LeapSecondOccured,
        ReleaseECUReset,
        reserved
    }

    // if transport layer is CAN
    public enum XCPonCAN : byte {
        /// <summary>
        /// These bytes, 0xFF, 0xFE, 0xFD and 0xFA, equal CommandCode Connect, Disconnect, GetStatus
        /// and GetId, so one raw byte cannot say which enum applies without the frame it came from.
        /// </summary>
        GetSlaveID = 0xFF,
        GetDAQID = 0xFE,
        SetDAQID = 0xFD,
        GetDAQClockMulticast = 0xFA
    }

    public enum XCPType {
        /// <summary>
        /// Not byte-backed; Unknown is 0 and therefore default(XCPType).
        /// </summary>
        Unknown,
        UDP,
        TCP,
        CAN,
        USB,
        FlexRay,
        SxI
    }

    public enum GetSlaveIDMode : byte {
        /// <summary>
        /// ConfirmByInverseEcho takes the implicit value 0x01.
        /// </summary>
        IdentifyByEcho = 0x00,
        ConfirmByInverseEcho
    }

    public enum USBEndpointType : byte {
        Configurable = 0x00,
        Fixxed = 0x01
    }

    public enum GetSectorInfoMode : byte {
        /// <summary>
        /// Plain values 0x00 to 0x02; not flags.
        /// </summary>
        StartAddress = 0x00,
        Length = 0x01,
        NameLength = 0x02
    }
}
