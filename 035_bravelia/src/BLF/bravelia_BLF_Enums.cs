using System;
using System.ComponentModel;

namespace bravelia.BLF
{
    /// <summary>
    /// Namely: Application identifier
    /// </summary>
    public enum AppId : byte
    {
        /// <summary>
        /// unknown
        /// </summary>
        Unknown = 0,
        /// <summary>
        /// CANalyzer
        /// </summary>
        CANalyzer = 1,
        /// <summary>
        /// CANoe
        /// </summary>
        CANoe = 2,
        /// <summary>
        /// CANstress
        /// </summary>
        CANstress = 3,
        /// <summary>
        /// CANlog
        /// </summary>
        CANlog = 4,
        /// <summary>
        /// CANape
        /// </summary>
        CANape = 5,
        /// <summary>
        /// CANCaseXL Log 
        /// </summary>
        CANCaseXLLog = 6,
        /// <summary>
        /// The enum is byte-backed, so ids go up to 255. An unlisted byte such as 8 casts to an
        /// unnamed value.
        /// </summary>
        VLConfig = 7,
        /// <summary>
        /// Porschelogger
        /// </summary>
        Porschelogger = 200,
        /// <summary>
        /// Caeteclogger
        /// </summary>
        Caeteclogger = 201,
        /// <summary>
        /// Vectornetworksimulator
        /// </summary>
        Vectornetworksimulator = 202,
        /// <summary>
        /// ipetroniklogger
        /// </summary>
        Ipetroniklogger = 203,
        /// <summary>
        /// RtPk
        /// </summary>
        RtPk = 204,
        /// <summary>
        /// Piketec
        /// </summary>
        Piketec = 205,
        /// <summary>
        /// Sparks
        /// </summary>
        Sparks = 206
    }
    [Flags]
    public enum CANFlags : byte
    {
        /// <summary>
        /// RX is 0, meaning the TX bit is clear, so HasFlag(RX) is always true. Test reception with
        /// (flags &amp; TX) == 0. The real bits are TX 0x01, NERR 0x20, WU 0x40 and RTR 0x80.
        /// </summary>
        RX = 0,
        RTR = 128,
        TX = 1,
        WU = 64,
        NERR = 32,
    }
    // flags for CAN_OVERLOAD, CAN_FD_ERROR_64, CAN_FD_RX_ERROR_FRAME_64, CAN_FD_ERROR, ...
    [Flags]
    public enum CanFd64Flags : int
    {
        /// <summary>
        /// Each member is a single-bit mask on a 32-bit field. EDL, BRS and ESI here are 0x1000,
        /// 0x2000 and 0x4000, not the low bits used by CANFdFlags.
        /// </summary>
        R = 0x00000002,
        NERR = 0x00000004,
        HighVoltageWakeup = 0x00000008,
        RRFrame = 0x00000010,
        TxAck = 0x00000040,
        TxReq = 0x00000080,
        SRR = 0x00000200,
        R0 = 0x00000400,
        R1 = 0x00000800,
        EDL = 0x00001000,
        BRS = 0x00002000,
        ESI = 0x00004000
    }
    /// <summary>
    /// Type of object timestamp (relative to start of measurement)
    /// </summary>
    public enum ObjectFlagsType : uint
    {
        /// <summary>
        /// Object timestamp is in units of 10 microseconds
        /// </summary>
        [Description("10 Microseconds")]
        TimeTenMics = 0x00000001,
        /// <summary>
        /// Object timestamp is in units of 1 nanosecond
        /// </summary>
        [Description("1 Nanosecond")]
        TimeOneNans = 0x00000002,
    }
    [Flags]
    public enum CANFdFlags : byte
    {
        /// <summary>
        /// Here EDL, BRS and ESI occupy bits 0 to 2, but in CanFd64Flags they are bits 12 to 14. A
        /// value cannot be cast from one of these enums to the other.
        /// </summary>
        EDL = 0x01,
        BRS = 0x02,
        ESI = 0x04
    }
}
