/*
 * Codes for DoIP messaging: the 16-bit payload type, activation and protocol version bytes, node,
 * sync and power states, negative-acknowledge codes at the generic and diagnostic levels, and
 * routing activation results. ResponseState is int-backed and sums up how a request ended. The
 * enums only name values and keep no state.
 */
namespace bravelia.Diagnose.Comm.DoIp {
    public enum Activation : byte {
        Default = 0x00,
        WWH_OBD = 0x01,
        CentralSecurity = 0xE0
    }

    public enum ProtocolVersion : byte {
        ISO_13400_2010 = 0x01,
        /// <summary>
        /// Implicit numbering makes ISO_13400_2012 0x02 and ISO_13400_2019 0x03.
        /// </summary>
        ISO_13400_2012,
        ISO_13400_2019
    }

    public enum NodeType : byte {
        Gateway = 0x00,
        Node
    }

    public enum SynchStatus : byte {
        Synchronized = 0x00,
        Incomplete = 0x10,
        Unknown = 0xFF
    }

    /// <summary>
    /// Ushort-backed to hold a two-byte payload type; the values fall into three groups, 0x0000 to
    /// 0x0008, 0x4001 to 0x4004 and 0x8001 to 0x8004.
    /// </summary>
    public enum DoIPType : ushort {
        Nack = 0x0000,
        /// <summary>
        /// Vehicle identification request message
        /// </summary>
        VehicleIdRequest = 0x0001,
        /// <summary>
        /// Vehicle identification request message with EID
        /// </summary>
        VehicleIdRequestEID = 0x0002,
        /// <summary>
        /// Vehicle identification request message with VIN
        /// </summary>
        VehicleIdRequestVIN = 0x0003,
        VehicleIdResponse = 0x0004,
        RoutingActivationRequest = 0x0005,
        RoutingActivationResponse = 0x0006,
        AliveCheckRequest = 0x0007,
        AliveCheckResponse = 0x0008,
        EntityStatusRequest = 0x4001,
        EntityStatusResponse = 0x4002,
        DiagnosticPowerModeRequest = 0x4003,
        DiagnosticPowerModeResponse = 0x4004,
        DiagnosticMessage = 0x8001,
        DiagnosticMessageAck = 0x8002,
        DiagnosticMessageNack = 0x8003,
        PeriodicDiagnosticMessage = 0x8004
    }

    public enum ActionType : byte {
        NoFurtherActionRequired = 0x00,
        RoutingActivationRequired = 0x10, // Response in 0x0005 RoutingActivationResponse Message
        Unknown = 0xFF
    }

    /// <summary>
    /// Implicit numbering gives NotReady 0, Ready 1 and NotSupported 2.
    /// </summary>
    public enum PowerMode : byte {
        NotReady = 0x00,
        Ready,
        NotSupported
    }

    /// <summary>
    /// Error code enum for diagnostic messages (error in DoIpMsg.Type of 0x8003)
    /// </summary>
    public enum DiagMsgNackCode : byte {
        /// <summary>
        /// Starts at 0x02 and steps by one, so UnknownTA is 0x03 and TpError 0x08; None sits apart
        /// at 0xFF.
        /// </summary>
        InvalidSA = 0x02,
        UnknownTA,
        MessageTooLarge,
        OutOfMemory,
        TargetUnreachable,
        UnknownNetwork,
        TpError,
        None = 0xFF
    }

    public enum NackCode : byte {
        /// <summary>
        /// Runs 0x00 to 0x04 by implicit numbering, with None at 0xFF.
        /// </summary>
        IncorrectPatternFormat = 0x00,
        UnknownPayloadType,
        MessageTooLarge,
        OutOfMemory,
        InvalidPayloadLength,
        None = 0xFF
    }

    public enum ActivationCode : byte {
        UnknowSource = 0x00,
        DeniedSocketsExceeded = 0x01,
        DeniedDifferentSA = 0x02,
        DeniedRegisteredSA = 0x03,
        DeniedMissingAuth = 0x04,
        DeniedRejectedConfirmation = 0x05,
        DeniedUnsupportedActivationType = 0x06,
        DeniedActivationTypeRequiresASecureSocket = 0x07,
        /// <summary>
        /// Denial codes occupy 0x00 to 0x07; the two values at 0x10 and above report activation or
        /// a pending confirmation.
        /// </summary>
        RoutingActivated = 0x10,
        RoutingActivationConfirmationRequired =  0x11
    }

    public enum ResponseState {
        /// <summary>
        /// Timeout is 0 and therefore default(ResponseState), so an unset field of this type reads
        /// as Timeout.
        /// </summary>
        Timeout,
        SendFailed,
        Nack,
        Ack,
        Ok
    }
}
