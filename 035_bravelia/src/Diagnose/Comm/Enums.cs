using System;
using System.ComponentModel;

namespace bravelia.Diagnose.Comm {
    /// <summary>
    /// Flow Status (FS) parameter values
    /// CTS=0,Wait=1,overflow=2,
    /// </summary>
    public enum FlowStatus : byte {
        /// <summary>
        /// Values 0, 1 and 2 come from declaration order, so Overflow must stay third.
        /// </summary>
        ClearToSend = 0,
        Wait,
        Overflow,
    }
    /// <summary>
    /// Values occupy the high nibble of the first PCI byte. Compare against (pci &amp; 0xF0), since
    /// the low nibble carries length, sequence number or flow status.
    /// </summary>
    public enum FrameType : byte {
        /// <summary>
        /// Single Frame
        /// </summary>
        SF = 0x00,
        /// <summary>
        /// Start of Multi-Frame, First Frame 
        /// </summary>
        FF = 0x10,
        /// <summary>
        /// Consecutive Frame
        /// </summary>
        CF = 0x20,
        /// <summary>
        /// Flow Control
        /// </summary>
        FC = 0x30
    }
    public enum IsoTpType {
        CAN,
        CANFD,
        FlexRay
    }
    /// <summary>
    /// Pending states are negative and Success is 0, so state &lt; 0 means in progress and state
    /// &gt; 0 means failure. Errors run implicitly from ErrRequestLenExceeded = 1 to ErrGeneric =
    /// 10, and default(MsgState) reads as Success.
    /// </summary>
    public enum MsgState {
        /// <summary>
        /// Data request is enqueued
        /// </summary>
        PendingSnd = -4,
        /// <summary>
        /// Flow control send request is enqueued
        /// </summary>
        PendingSndFC = -3,
        /// <summary>
        /// Wait for receiving a flow control response
        /// </summary>
        PendingRcvFC = -2,
        /// <summary>
        /// Wait for receiving a message response
        /// </summary>
        PendingRcv = -1,
        Success,
        [Description("Message request length exeeded")]
        ErrRequestLenExceeded,
        [Description("There is already a message to process")]
        ErrMsgInProcess,
        [Description("Failed to send a request frame")]
        ErrSendRequest,
        [Description("unexpected sequence number")]
        ErrUnexpectedSequenceNo,
        [Description("Timeout awaiting consecutive frame")]
        ErrTimeoutAwaitingCFFrame,
        /// <summary>
        /// This member has no Description attribute, so a description lookup must fall back for it.
        /// </summary>
        ErrReceivedUnexpectedFCFrame,
        [Description("Server reported a flow control overflow")]
        ErrFlowControlOverflow,
        [Description("Global request timeout")]
        ErrTimeout,
        [Description("Unexpected response service id")]
        ErrUnexpectedRSID,
        [Description("Generic error")]
        ErrGeneric,
    }
}
