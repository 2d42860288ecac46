/*
 * Runs a background loop that visits registered masters in turn and keeps on-demand connections
 * alive, and sends request/response commands for XCP and CCP masters. The client list is shared
 * between the registration methods and the loop, and every access to it takes a lock on the list
 * itself. Each sendCommand overload locks the master so only one command is in flight per master.
 * It builds and queues a frame, sends the raw bytes, and waits for the reply. The reply is then
 * mapped into a typed response or a result code. Send failures, timeouts, unhandled reply IDs and
 * exceptions call setConnectionState(null).
 */
using bravelia.Comm.Interfaces;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using bravelia.Helpers;
using bravelia.Comm.CCP;
using bravelia.Comm.XCP;

namespace bravelia.Comm
{
    public static class CommKernel
    {
        /// <summary>
        /// Registration order sets the order in which the polling loop visits masters; a master can
        /// appear at most once.
        /// </summary>
        private static readonly IList<CommMaster> __clients = new List<CommMaster>();

        static CommKernel()
        {
            // Runs the first time the class is touched; CommThread never returns, so this task
            // lasts for the life of the process.
            Task.Factory.StartNew(CommThread);
        }

        public static void RegisterClient(CommMaster master)
        {
            lock (__clients)
            {
                // Contains uses the master's equality, so registering the same instance twice
                // throws instead of making it polled twice as often.
                if (__clients.Contains(master))
                    throw new InvalidOperationException(master.Name + " is already registered as a master");

                __clients.Add(master);
            }
        }

        public static void DeregisterClient(CommMaster master)
        {
            // Removing a master that is not registered does nothing, because List.Remove just
            // returns false.
            lock (__clients)
                __clients.Remove(master);
        }

        public static bool IsRegistered(CommMaster commMaster)
        {
            lock (__clients)
                return __clients.Contains(commMaster);
        }

        /// <summary>
        /// Handles one master per pass in round-robin order, so with N masters each is visited at
        /// most about once every N passes.
        /// </summary>
        private static void CommThread()
        {
            int idx = 0;
            while (true)
            {
                // Sleeping before the empty check means an empty list still costs only one wake-up
                // per millisecond.
                Thread.Sleep(1);

                CommMaster master;
                lock (__clients)
                {
                    // The continue leaves the lock before the next sleep, so registration is never
                    // blocked while the loop idles.
                    if (__clients.Count == 0)
                        continue;

                    // Clients may have been removed since the last pass. With idx 3 and only 2
                    // clients left, idx is clamped to 1 so indexing stays in range.
                    idx = Math.Min(idx, __clients.Count - 1);
                    master = __clients[idx++];
                    // Wraps to the start after the last client, e.g. with 3 clients the order is
                    // 0, 1, 2, 0, …
                    if (idx >= __clients.Count)
                        idx = 0;
                }

                // Runs outside the list lock, so a slow connect or status request does not hold up
                // RegisterClient or DeregisterClient.
                try
                {
                    master.possibleBecomeMaster();

                    // Only EstablishOnDemand masters are acted on, and only once nothing has
                    // arrived for at least the alive cycle. With a 500 ms cycle and the last
                    // receive 200 ms ago, the master is skipped.
                    if (master.ConnectBehaviour != ConnectStyle.EstablishOnDemand
                        || (new TimeSpan(TimeBase.ElapsedTicks - master.LastReceivedTime).TotalMilliseconds < master.getAliveCycleTime())
                    )
                        continue;

                    // A disconnected master gets a connect attempt, and a connected one gets a
                    // status request that refreshes its last-received time if answered.
                    if (!master.SlaveConnected)
                        master.internalConnect();
                    else
                    {
                        master.internalGetStatus();
                    }
                }
                catch { }
            }
        }

        /// <summary>
        /// Per-command settings: TimingIndex selects the entry in the master's Timings array used
        /// as the default response timeout.
        /// </summary>
        private struct CCPCmdInfo
        {
            internal int TimingIndex;
            internal bool IsBackgroundCommand;

            internal CCPCmdInfo(int timingIndex, bool isBackgroundCommand) : this()
            {
                TimingIndex = timingIndex;
                IsBackgroundCommand = isBackgroundCommand;
            }
        }

        #region commands

        /// <summary>
        /// Commands missing from this table get a default CCPCmdInfo, so they use Timings[0].
        /// BuildChksum waits Timings[1], ProgramStart and ProgramPrepare Timings[2], ProgramClear
        /// Timings[3], and Program, ProgramNext and ProgramMax Timings[4].
        /// </summary>
        private static readonly IDictionary<XCP.CommandCode, CCPCmdInfo> ccpCommands = new Dictionary<XCP.CommandCode, CCPCmdInfo>
        {
            { XCP.CommandCode.Connect, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.Disconnect, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.GetStatus, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.Synch, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.GetCommModeInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetId, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.SetRequest, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetSeed, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.Unlock, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.SetMta, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.Upload, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.ShortUpload, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.BuildChksum, new CCPCmdInfo(1, true) },
            { XCP.CommandCode.TransportLayerCmd, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.UserCmd, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.Download, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.DownloadNext, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.DownloadMax, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.ShortDownload, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.ModifyBits, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.SetCalPage, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetCalPage, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetPagProcessorInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetSegmentInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetPageInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.SetSegmentMode, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetSegmentMode, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.CopyCalPage, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.SetDaqPtr, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.WriteDaq, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.SetDaqListMode, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.StartStopDaqList, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.StartStopSynchron, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.ClearDaqList, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.GetDaqListInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.WriteDaqMultiple, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.ReadDaq, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetDaqClock, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetDaqProcessorInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetDaqResolutionInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetDaqListMode, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetDaqEventInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.DtoCtrProperties, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.FreeDaq, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.AllocDaq, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.AllocOdt, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.AllocOdtEntry, new CCPCmdInfo(0, false) },
            { XCP.CommandCode.ProgramStart, new CCPCmdInfo(2, false) },
            { XCP.CommandCode.ProgramClear, new CCPCmdInfo(3, false) },
            { XCP.CommandCode.Program, new CCPCmdInfo(4, false) },
            { XCP.CommandCode.ProgramReset, new CCPCmdInfo(4, false) },
            { XCP.CommandCode.GetPgmProcessorInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.GetSectorInfo, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.ProgramPrepare, new CCPCmdInfo(2, true) },
            { XCP.CommandCode.ProgramFormat, new CCPCmdInfo(0, true) },
            { XCP.CommandCode.ProgramNext, new CCPCmdInfo(4, true) },
            { XCP.CommandCode.ProgramMax, new CCPCmdInfo(4, true) },
            { XCP.CommandCode.ProgramVerify, new CCPCmdInfo(2, true) },
            { XCP.CommandCode.TimeCorrelationProperties, new CCPCmdInfo(0, true) }
        };

        #endregion

        /// <summary>
        /// Convenience overload for callers that need only the typed response and not the raw reply
        /// bytes.
        /// </summary>
        internal static XCP.CmdResult sendCommand<Tresp>(XCPMasterBase ccpM, byte[] request, out Tresp resp, int timeout = -1) where Tresp : XCP.RespBase, new()
        {
            byte[] _;
            return sendCommand<Tresp>(ccpM, request, out resp, out _, timeout);
        }

        internal static XCP.CmdResult sendCommand<Tresp>(XCPMasterBase ccpM, byte[] request, out Tresp resp, out byte[] resp_arr, int timeout = -1, byte startIndex = 0) where Tresp : XCP.RespBase, new()
        {
            resp = default(Tresp);
            resp_arr = null;
            try
            {
                // Since the transmission on the bus has to be sequential, blocking is the best we can do
                lock (ccpM)
                {
                    // If the settings are not XCPConnectSettings, the cast throws; the catch below
                    // turns that into a connection reset and ERR_TIMEOUT.
                    var conSettings = (XCPConnectSettings)ccpM.getConnectSettings();
                    var xcpReq = new XCP.XCPFrame(ccpM.Type, conSettings.ToTXDTO, request, networkSerialization: true, conSettings.dto_ctr);
                    // The command code is read from the frame's first data byte and picks both the
                    // timing and the code reported with errors and responses.
                    var cmdCode = (XCP.CommandCode)xcpReq.Data[0];
                    CCPCmdInfo cmdInfo;
                    ccpCommands.TryGetValue(cmdCode, out cmdInfo);
                    // A negative timeout means use the per-command timing; any other value
                    // replaces it.
                    int effTimeout = timeout < 0 ? ccpM.Timings[cmdInfo.TimingIndex] : timeout;

                    // register XCP Frame so that its counter is correct in queue
                    XCP.XCPFrameQueue.Instance.enqueueFrame(xcpReq);

                    conSettings.incTXDTO();
                    var bytesSent = conSettings.send(request);
                    // A partial send resets the connection state rather than retrying the rest.
                    if (request.Length > bytesSent)
                    {
                        ccpM.setConnectionState<IResponse>(null);
                        return XCP.CmdResult.ERR_SND_CMD_FAILED;
                    }
                    // The traffic counter adds the full raw frame length, not just the request
                    // payload.
                    ccpM.increaseCtr(xcpReq.getRawFrameLength());

                    // Any non-negative timeout skips reading the response: 0 returns at once, and
                    // a positive value waits on the event but returns OK even if nothing arrived.
                    // In both cases resp stays default.
                    if (timeout >= 0)
                    {
                        if (timeout > 0)
                            conSettings.ResponseReceivedEvent.WaitOne(timeout);

                        // Non-Blocking call. It is up to the user to check if a respsonse was ok.
                        return XCP.CmdResult.OK;
                    }


                    List<byte> data;
                    // Blocks up to the per-command timeout; startIndex is passed through to the
                    // receive call.
                    if (!conSettings.tryReceiveResponse(effTimeout, startIndex, out data))
                    {
                        ccpM.setConnectionState<IResponse>(null);
                        return XCP.CmdResult.ERR_TIMEOUT;
                    }

                    // The first reply byte is the packet ID: 0xFE is an error with its code in
                    // byte 1, and 0xFF is a positive response. Any other ID leaves the switch and
                    // falls through to the reset and ERR_TIMEOUT below.
                    switch (data[0])
                    {
                        case 0xFE: // ERR_
                            var err = (XCP.CmdResult)data[1];
                            ccpM.onErrorReceived(err, cmdCode);
                            return err;

                        case 0xFF: // RES
                            // The reply must hold at least the marshalled size of Tresp; a shorter
                            // one yields a fresh Tresp and ERR_PROTOCOL_FAILURE without a
                            // connection reset.
                            if (Marshal.SizeOf(typeof(Tresp)) <= data.Count)
                            {
                                data.convertToReference(ref resp, ref resp_arr);
                                // The byte-order swap happens after mapping, so listeners raised
                                // next see the corrected values.
                                if (ccpM.ChangeEndianess)
                                    resp.changeEndianness();
                                ccpM.raiseResponseReceived(cmdCode, resp);
                                return XCP.CmdResult.OK;
                            }
                            else
                            {
                                resp = new Tresp();
                                return XCP.CmdResult.ERR_PROTOCOL_FAILURE;
                            }
                    }
                }
            }
            catch { }
            // Reached after an exception or an unhandled packet ID.
            ccpM.setConnectionState<IResponse>(null);
            return XCP.CmdResult.ERR_TIMEOUT;
        }

        /// <summary>
        /// CCP counterpart of the short overload, discarding the raw reply bytes.
        /// </summary>
        internal static CCP.CmdResult sendCommand<Tresp>(CCPMasterBase ccpM, byte[] request, out Tresp resp, int timeout = -1) where Tresp : CCP.RespBase, new()
        {
            byte[] _;
            return sendCommand<Tresp>(ccpM, request, out resp, out _, timeout);
        }

        /// <summary>
        /// Default CCP response timeouts in milliseconds. Checksum, clear and move get 30 s, and
        /// Program gets 100 ms. Any other command gets 25 ms times the configured factor, e.g. a
        /// factor of 4 gives 100 ms.
        /// </summary>
        private static int computeCCPTimingForCmd(CCP.CommandCode cmdCode)
        {
            switch (cmdCode)
            {
                case CCP.CommandCode.BuildChksum:
                case CCP.CommandCode.ClearMemory:
                case CCP.CommandCode.Move:
                    return 30 * 1000;
                case CCP.CommandCode.ActionService:
                    return 5 * 1000;
                case CCP.CommandCode.DiagService:
                    return 500;
                case CCP.CommandCode.Program6:
                case CCP.CommandCode.Program:
                    return 100;
                default:
                    return 25 * ASAP2.Properties.Settings.Default.CCPTimeoutFact;
            }
        }

        internal static CCP.CmdResult sendCommand<Tresp>(CCPMasterBase ccpM, byte[] request, out Tresp resp, out byte[] resp_arr, int timeout = -1) where Tresp : CCP.RespBase, new()
        {
            resp = default(Tresp);
            resp_arr = null;
            try
            {
                // Since the transmission on the bus has to be sequential, blocking is the best that can be done
                lock (ccpM)
                {
                    var conSettings = (CCP.CCPConnectSettings)ccpM.getConnectSettings();
                    // The master's counter is stamped into byte 1 and then advanced; the reply
                    // must echo it in its byte 2.
                    request[1] = ccpM.CommandCounter++;
                    var ccpReq = new CCP.CCPFrame(ref conSettings.ToTXDTO, conSettings.GetCTR(), request, true);

                    // register CCP frame and its counter in queue BEFORE sending it
                    // Otherwise a receiveHandler may appear BEFORE the frame was inserted in the queue...
                    CCP.CCPFrameQueue.Instance.enqueueFrame(ccpReq);

                    conSettings.incTXDTO();
                    int bytesSent = conSettings.send(request);
                    // Unlike the XCP path, any mismatch in sent length counts as a failure,
                    // including more bytes than requested.
                    if (request.Length != bytesSent)
                    {
                        ccpM.setConnectionState<IResponse>(null);
                        return CCP.CmdResult.SndCmdFailed;
                    }

                    ccpM.increaseCtr(ccpReq.getRawFrameLength());

                    // The timeout is chosen after sending, from the command byte of the request
                    // itself.
                    var cmdCode = (CCP.CommandCode)request[0];
                    int effTimeout = timeout < 0 ? computeCCPTimingForCmd(cmdCode) : timeout;
                    // Only 0 is non-blocking here; a positive timeout still waits for and parses a
                    // reply, unlike the XCP path.
                    if (timeout == 0) // non-blocking
                        return CCP.CmdResult.OK;

                    var respFrame = conSettings.dequeueResponseFrame(effTimeout);
                    if (respFrame == null)
                    {
                        ccpM.setConnectionState<IResponse>(null);
                        return CCP.CmdResult.Timeout;
                    }

                    // Only 0xFF replies are handled. Byte 1 carries the return code, and any other
                    // first byte leads to the reset and Timeout below.
                    switch (respFrame.Data[0])
                    {
                        case 0xFF: // RES
                            {
                                var err = (CCP.CmdResult)respFrame.Data[1];
                                if (err != CCP.CmdResult.OK)
                                {
                                    ccpM.onErrorReceived(err, cmdCode);
                                    return err;
                                }
                                // A counter mismatch returns ProtocolFailure without resetting the
                                // connection state.
                                if (request[1] != respFrame.Data[2])
                                {
                                    return CCP.CmdResult.ProtocolFailure;
                                }

                                if (Marshal.SizeOf(typeof(Tresp)) <= respFrame.Data.Length)
                                {
                                    CCPFrame.convertToReference(respFrame.Data, out resp, out resp_arr);
                                    if (ccpM.ChangeEndianess)
                                        resp.changeEndianness();
                                    ccpM.raiseResponseReceived(cmdCode, resp);
                                    // err is OK at this point, so this returns success.
                                    return err;
                                }
                                resp = new Tresp();
                                return CCP.CmdResult.ProtocolFailure;
                            }
                    }
                }
            }
            catch { }
            // Reached after an exception or a reply whose first byte is not 0xFF.
            ccpM.setConnectionState<IResponse>(null);
            return CCP.CmdResult.Timeout;
        }
    }
}
