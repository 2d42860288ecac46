/*
 * Byte and int codes for a CCP master: command bytes, disconnect modes, packet identifiers of
 * slave replies, result codes split into slave-reported and master-side failures, and bit flags
 * for resources and session state. The result enum attaches Description text to each value, which
 * reflection over DescriptionAttribute can turn into a readable message. None of these types holds
 * state; they only name values that are written into or read from frames.
 */
using System;
using System.ComponentModel;

namespace bravelia.Comm.CCP {
    /// <summary>
    /// Based on CCP V2.1
    /// </summary>
    public enum CommandCode : byte {
        // standard commands
        Connect = 0x01,
        /// <summary>
        /// Values are single bytes listed out of numeric order; a byte that matches no member still
        /// casts to CommandCode but has no name.
        /// </summary>
        GetCCPVersion = 0x1B,
        ExchangeID = 0x17,
        GetSeed = 0x12,
        Unlock = 0x13,
        SetMTA = 0x02,
        Dnload = 0x03,
        Dnload6 = 0x23,
        Upload = 0x04,
        ShortUp = 0x0F,
        SelectCALPage = 0x11,
        GetDAQSize = 0x14,
        SetDAQPtr = 0x15,
        WriteDAQ = 0x16,
        StartStop = 0x06,
        Disconnect = 0x07,
        SetSStatus = 0x0C,
        GetSStatus = 0x0D,
        BuildChksum = 0x0E,
        ClearMemory = 0x10,
        Program = 0x18,
        Program6 = 0x22,
        Move = 0x19,
        Test = 0x05,
        GetActiveCALPage = 0x09,
        StartStopAll = 0x08,
        
        // Optional command(s)
        /// <summary>
        /// Basic command to issue diagnostic services to the ECU program.
        /// </summary>
        DiagService = 0x20,
        /// <summary>
        /// The command is used to transmit diagnostic action service.
        /// </summary>
        ActionService = 0x21
    }

    public enum DisconnectMode : byte {
        Temporary = 0x00,
        EndOfSession = 0x01
    }

    // from XCP
    public enum PIDSlaveMaster : byte {
        /// <summary>
        /// Here EV is 0xFE, the byte that the XCP enum of the same name assigns to ERR, so a raw
        /// packet identifier only makes sense with the enum of the protocol in use.
        /// </summary>
        EV = 0xFE,
        RES = 0xFF
    }

    /// <summary>
    /// Int-backed so that master-side codes can start at 0x100, beyond any single byte a slave
    /// returns; ProtocolFailure (0xFD) and Generic (0xFE) still lie inside the byte range.
    /// </summary>
    public enum CmdResult : int {
        // positive result
        [Description("Successful")] OK = 0x00,
        // errors detected by slave device
        [Description("DAQ processor overload")] DAQProcOverload = 0x01,
        [Description("command processor busy")] CMDProcBusy = 0x10,
        [Description("DAQ processor busy")] DAQActive = 0x11,
        [Description("internal timeout")] InternalTimeout = 0x12,
        [Description("key request")] KeyRequest = 0x18,
        [Description("session status request")] SessionStateRequest = 0x19,
        [Description("cold start request")] ColdStartRequest = 0x20,
        [Description("cal. data init. request")] CALDataInitRequest = 0x21,
        [Description("DAQ list init. request")] DAQListInitRequest = 0x22,
        [Description("code update request")] CodeUpdateRequest = 0x23,

        // Spec says to return an error to master if any of these
        // errors are detected.
        [Description("unknown command")] UnknownCommand = 0x30,
        [Description("command syntax")] CommandSyntax = 0x31,
        [Description("parameter(s) out of range")] ParOutOfRange = 0x32,
        [Description("access denied")] AccessDenied = 0x33,
        [Description("overload")] Overload = 0x34,
        [Description("access locked")] AccessLocked = 0x35,
        [Description("resource/function not available")] ResFuncNotAvailable = 0x36,

        // errors detected by master device
        [Description("Send command failed")] SndCmdFailed = 0x100,
        [Description("Timeout")] Timeout = 0x101,
        [Description("Invalid argument failure")] InvalidArgument = 0x102,
        [Description("Protocol failure (unexpected response length)")] ProtocolFailure = 0x0FD,
        [Description("Unspecified failure")] Generic = 0x0FE
    }

    [Flags]
    public enum ResourceType : byte {
        /// <summary>
        /// Flags combine by OR: CAL with DAQ reads 0x03, all three resources 0x43; bits 0x04 to
        /// 0x20 and 0x80 have no member.
        /// </summary>
        None = 0x00,
        CAL = 0x01,
        DAQ = 0x02,
        PGM = 0x40
    }

    [Flags]
    public enum SessionState : byte {
        /// <summary>
        /// Combines the same way, for example CAL, DAQ and RUN together give 0x83; None is 0x00,
        /// with no bit set.
        /// </summary>
        None = 0x00,
        CAL = 0x01,
        DAQ = 0x02,
        RESUME = 0x04,
        STORE = 0x40,
        RUN = 0x80
    }

}
