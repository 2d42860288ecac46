/*
 * Runs one ISO-TP request at a time over a CAN provider. sendRequest builds an IsoTpFSM from the
 * request bytes, sends each frame the machine yields, and waits on an auto-reset event.
 * onReceived, called from the receive side, feeds frames with ID RspId into the same machine and
 * sets that event. _dataLock guards the machine, and the sender waits outside that lock so
 * received frames can get in. Sent requests and completed responses are logged to UDSFrameQueue.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using bravelia.Comm;
using bravelia.Comm.CAN;
using bravelia.Diagnose.Comm.UDS;
using bravelia.Helpers;

namespace bravelia.Diagnose.Comm
{
    public sealed class IsoTp : IDisposable
    {
        #region Constants

        /// <summary>
        /// Set into the top bit of the second request byte when no response is awaited.
        /// </summary>
        public const byte NO_RESPONSE_MASK = 0b1000_0000;

        #endregion Constants

        #region Fields

        private readonly object _dataLock;
        private AutoResetEvent _waitMRE;
        /// <summary>
        /// Non-null only while sendRequest runs; onReceived ignores every frame while it is null.
        /// </summary>
        private IsoTpFSM _iFSM;
        private readonly long _maxMsgLen;

        #endregion Fields

        #region Constructors

        public IsoTp(uint cmdId, uint rspId, bool useCANFD = false, uint p2Client = 50, uint p3Client = 50, bool useFillByte = true, byte fillByte = 0xFF)
        {
            _dataLock = new object();
            _waitMRE = new AutoResetEvent(false);
            CmdId = cmdId;
            RspId = rspId;
            Type = useCANFD ? IsoTpType.CANFD : IsoTpType.CAN;
            P2Client = p2Client;
            P3Client = p3Client;
            UseFillByte = useFillByte;
            FillByte = fillByte;
            // Classic CAN allows 0xFFF (4095) bytes, the limit of the 12-bit length field in an
            // ISO-TP first frame; CAN FD allows up to 0xFFFFFFFF.
            _maxMsgLen = useCANFD ? 0xFFFFffff : 0xFFF;
        }

        #endregion Constructors

        #region Properties

        public IsoTpType Type { get; private set; }
        public uint CmdId { get; set; }
        public uint RspId { get; set; }
        public ushort TA { get; set; }
        public ushort SA { get; set; }
        public long MaxMsgLen => _maxMsgLen;
        public uint P2Client { get; set; }
        public uint P3Client { get; set; }
        public bool UseFillByte { get; set; }
        public byte FillByte { get; set; }

        #endregion Properties

        #region Methods

        public MsgState sendRequest(ICANProvider canProvider, List<byte> reqData, List<byte> resData = null, bool awaitResponse = true)
        {
            if (reqData.Count > MaxMsgLen)
                return MsgState.ErrRequestLenExceeded;
            // Serialises whole requests so only one machine exists at a time; onReceived takes
            // only _dataLock, so this lock does not block it while the sender waits.
            lock (this)
            {
                // Changes the caller's list in place.
                if (!awaitResponse && reqData.Count > 1)
                    reqData[1] |= NO_RESPONSE_MASK; // ignore response

                bool useCANFD = Type == IsoTpType.CANFD;
                // The last argument is the frame size: 64 bytes for CAN FD, 8 for classic CAN.
                _iFSM = new(reqData, awaitResponse, (byte)(useCANFD ? 0x40 : 0x08));

                bool udsQueued = false;
                // Clears a signal left over from an earlier request so the first wait is not cut
                // short.
                _waitMRE?.Reset();
                // Relies on the enum order: a state ordered before Success is still in progress,
                // and Success or any later state ends the loop.
                while (_iFSM.EvaluateState() < MsgState.Success)
                {
                    _iFSM.IterateState(out List<byte> dataTx);
                    // Only tested for being non-zero; the wait itself always lasts up to P2Client
                    // milliseconds, and a Set from onReceived ends it early so the loop runs
                    // again.
                    int waitTimeout = 0;
                    lock (_dataLock)
                    {
                        // process outgoing data
                        if (dataTx != null)
                        {
                            byte[] data = dataTx.ToArray();
                            int maxLen = UseFillByte ? 8 : 0;
                            // Any sent count other than the frame length aborts the request.
                            if (data.Length != canProvider.sendMsg(CmdId, data, !useCANFD, maxLen, FillByte))
                                return MsgState.ErrSendRequest;
                            MsgState s = _iFSM.EvaluateState();
                            if (s == MsgState.Success || s == MsgState.PendingRcv || s == MsgState.PendingRcvFC)
                                if (!udsQueued)
                                {
                                    // The flag logs the request once, as soon as the machine has
                                    // left the sending states, for example after the last
                                    // consecutive frame.
                                    udsQueued = true;
                                    UDSFrameQueue.Instance.enqueueFrame(new UDSFrame(CmdId, reqData.ToArray(), true));
                                }
                        }
                        switch (_iFSM.EvaluateState())
                        {
                            case MsgState.PendingRcv:
                            case MsgState.PendingRcvFC:
                                if (resData == null && _iFSM.YieldMissingNoBytes() == reqData.Count)
                                    return MsgState.Success;
                                waitTimeout = (int)P2Client; // mandatory waiting time after first response
                                break;
                            case MsgState.Success:
                                // The wait below still runs, but because no response is awaited
                                // its timeout is not an error.
                                if (!awaitResponse)
                                    waitTimeout = (int)P2Client; // just kill some time for other ECUs to process the command
                                break;
                            case MsgState.PendingSnd:
                                // Pauses only before a consecutive frame and only when the machine
                                // holds a nonzero STmin.
                                if (_iFSM.EvaluateState() != MsgState.Success && _iFSM.YieldNextFrameType() == FrameType.CF && _iFSM.RequestSTMin > 0)
                                    TimeBase.BlockForMicroSecs(_iFSM.RequestSTMin); // delay flow Control STmin for next message
                                break;
                        }
                    }
                    // wait for response
                    if (waitTimeout > 0 && !_waitMRE.WaitOne((int)P2Client) && awaitResponse)
                        return MsgState.ErrTimeout;
                } // while

                MsgState c = _iFSM.EvaluateState();
                // Response bytes are appended only on success and only when the caller supplied a
                // list.
                if (c == MsgState.Success && resData != null)
                    resData.AddRange(_iFSM.YieldReceivedData);

                _iFSM = null; // free memory

                return c;
            }
        }

        public bool onReceived(CANFrame frame)
        {
            lock (_dataLock)
            {
                // False means no request is running or the frame is for another ID; true does not
                // mean the frame was used, since frames arriving while the machine is still
                // sending are dropped.
                if (_iFSM is null || frame.ID != RspId)
                    return false;

                MsgState s = _iFSM.EvaluateState();

                if (s == MsgState.PendingRcv || s == MsgState.PendingRcvFC)
                {
                    MsgState rs = _iFSM.onReceived(frame.Data);
                    if (rs == MsgState.Success) // new response received, add to log
                    {
                        var udsFrame = new UDSFrame(frame.ID, _iFSM.YieldReceivedData.ToArray(), false);
                        UDSFrameQueue.Instance.enqueueFrame(udsFrame);
                    }
                    // Every accepted frame wakes the sender: a state change (flow control frame or
                    // error) lets it send the next frames or stop, and a consecutive frame or a
                    // response-pending reply restarts its wait.
                    _waitMRE?.Set();
                }
            }
            return true;
        }

        public void Dispose()
        {
            // The null check makes a second Dispose do nothing, and the null-conditional Set in
            // onReceived is then skipped.
            if (_waitMRE != null)
            {
                _waitMRE.Dispose();
                _waitMRE = null;
            }
        }

        #endregion Methods
    }
}
