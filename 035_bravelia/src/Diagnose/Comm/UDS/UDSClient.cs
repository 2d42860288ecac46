/*
 * Runs UDS diagnostic services over CAN or DoIP through UDSClientBase and builds multi-step flows
 * on top: security unlock with a seed-to-key library, download (erase, request, transfer, exit),
 * upload, and chunked memory reads and writes by address. One static background task is started by
 * the first instance and stopped when the last one is disposed. Roughly every millisecond it polls
 * each live instance to send TesterPresent outside the default session and to read registered data
 * identifiers at their cycle. Each instance's mLock serializes these flows with its own polling;
 * the poller only tries that lock and skips a busy instance. The flows return a byte that is 0 on
 * success, otherwise a MsgState value, the ECU's error code, or 0xFE on cancel.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using bravelia.Comm.CAN;
using bravelia.Diagnose.Comm.DoIp;
using bravelia.Diagnose.ODX;
using bravelia.Helpers;
using bravelia.Logging;

namespace bravelia.Diagnose.Comm.UDS {

    public sealed class UDSClient : UDSClientBase {
        private static readonly ILog mLog = LogManager.GetLogger ( typeof ( UDSClient ) );

        /// <summary>
        /// Returned by the transfer methods when a progress handler sets Cancel.
        /// </summary>
        private const byte ErrCancelledByUser = 0xFE;

        public UDSClient(
            ICANProvider canProvider, uint cmdId, uint rspId,
            bool useCANFD = false,
            uint p2Client = 50, uint p3Client = 50,
            bool useFillByte = true, byte fillByte = 0xFF,
            IDictionary<byte, string> errorCodes = null)
            : base ( canProvider, cmdId, rspId, useCANFD, p2Client, p3Client, useFillByte, fillByte ) {
            // The lock and the identifier list are created before registerInstance, because the
            // background task may call updateServices on this instance as soon as it is in the
            // shared set.
            mLock = new object ( );
            mServices = new SortedList<ushort, IdentifierRequest> ( );
            initNegativeResponseCodes ( errorCodes );
            registerInstance ( );
        }

        public UDSClient(DoIPClient doIPClient,
            uint p2Client = 50, uint p3Client = 50,
            IDictionary<byte, string> errorCodes = null)
            : base ( doIPClient, p2Client, p3Client ) {
            mLock = new object ( );
            mServices = new SortedList<ushort, IdentifierRequest> ( );
            initNegativeResponseCodes ( errorCodes );
            registerInstance ( );
        }

        /// <summary>
        /// Shared by all instances; setting it stops the polling task. As an AutoResetEvent it is
        /// reset by the task's successful wait, so a later first instance can start a new task.
        /// </summary>
        private static readonly AutoResetEvent mTerminateEvent = new AutoResetEvent ( false );
        private static Task mUpdateTask;
        /// <summary>
        /// Every live instance. The polling task iterates this set and runs only while it is
        /// non-empty.
        /// </summary>
        private static HashSet<UDSClient> mInstances = new HashSet<UDSClient> ( );

        private readonly object mLock;
        /// <summary>
        /// Identifiers to poll, keyed by identifier, and guarded by their own lock separate from
        /// mLock.
        /// </summary>
        private readonly SortedList<ushort, IdentifierRequest> mServices;
        private Dictionary<byte, string> mNegativeResponseCodes;
        /// <summary>
        /// When set, the keep-alive TesterPresent goes out without waiting for a response.
        /// </summary>
        private bool mNoResponseTesterPresent;

        public Dictionary<byte, string> NegativeResponseCodes {
            get {
                return mNegativeResponseCodes; }
            private set {
                mNegativeResponseCodes = value; }
        }

        public bool NoResponseTesterPresent {
            get {
                return mNoResponseTesterPresent; }
            set {
                mNoResponseTesterPresent = value; }
        }

        /// <summary>
        /// Fills the code-to-name table by pairing GetValues with GetNames by index, since both
        /// come in the same order. The loop starts at index 1, so the member at index 0 gets no
        /// entry. Entries from e are applied afterwards and override names for the same code.
        /// </summary>
        private void initNegativeResponseCodes(IDictionary<byte, string> e) {
            var f = (byte[])Enum.GetValues ( typeof ( NegRespCode ) );
            var i = Enum.GetNames ( typeof ( NegRespCode ) );
            NegativeResponseCodes = new Dictionary<byte, string> ( );
            for (int k = 1; k < f.Length; k++)
                NegativeResponseCodes[f[k]] = i[k];
            if (e != null)
                foreach (var pair in e)
                    NegativeResponseCodes[pair.Key] = pair.Value;
        }

        /// <summary>
        /// Starts the polling task only when the first instance registers. This happens under the
        /// set's lock, so two constructors cannot both start one.
        /// </summary>
        private void registerInstance() {
            lock (mInstances) {
                if (mInstances.Count == 0)
                    mUpdateTask = Task.Factory.StartNew ( ( ) => updateTaskProc ( ) );
                mInstances.Add ( this );
            }
        }

        private void updateServices() {
            // The zero timeout skips this round while a download, upload or other flow holds
            // mLock, instead of blocking the shared task.
            if (!Monitor.TryEnter(mLock, 0))
                return;
            try {
                // if not in "default session" we have to periodically send TesterPresent request to keep this active
                if (CurrentDiagSession != DiagSession.Default)
                    if ((Environment.TickCount - mLastHandledMessage) > Math.Max(2000, (double)P3Client)) {
                        // Keep-alive is due after more idle time than the larger of 2000 ms and
                        // P3Client: P3Client 50 gives 2000 ms, and 5000 gives 5000 ms.
                        TesterPresent(out var _, !NoResponseTesterPresent); //  await no response in case of "NoResponseTesterPresent"
                        mLastHandledMessage = Environment.TickCount;
                    }

                // read current services
                IdentifierRequest[] requests = null;
                // Entries are copied under the list's lock and read outside it, so addIdentifier
                // and removeIdentifier are not held up by bus traffic.
                lock (mServices)
                    if (mServices.Count > 0) {
                        requests = new IdentifierRequest[mServices.Count];
                        mServices.Values.CopyTo(requests, 0);
                    }
                if (requests == null) // no service available to read
                    return;

                // One timestamp serves the whole pass. An identifier is due once its Cycle in
                // milliseconds has passed since LastUpdate. A failed or empty read leaves
                // LastUpdate unchanged, so the identifier is tried again on the next pass.
                var currTicks = Environment.TickCount;
                foreach (var service in requests)
                    if (currTicks - service.LastUpdate >= service.Cycle) {
                        var msgState = ReadDataByIdentifier(out var rp, service.Record.Identifier);
                        if (msgState == MsgState.Success)
                            if (rp.Data != null)
                                service.setResponse ( currTicks, rp );
                    }
            } finally {
                Monitor.Exit ( mLock );
            }
        }

        private static void updateTaskProc() {
            // The 1 ms wait paces the loop and returns true once Dispose sets the event. TryEnter
            // skips a round while the set is locked. Dispose holds that lock while waiting for
            // this task, so a blocking lock here would wait on Dispose while Dispose waits on the
            // task.
            while (!mTerminateEvent.WaitOne ( 1 )) // aborts if event is set to notify task to terminate
                if (Monitor.TryEnter ( ( object ) mInstances, 0 ))
                    try {
                        // Exceptions are logged per instance, so one failing client does not stop
                        // polling of the others.
                        foreach (var uds in mInstances)
                            try {
                                uds.updateServices ( );
                            } catch (Exception ex) {
                                mLog.Error ( ex.ToString ( ) );
                            }
                    } catch {
                    } finally {
                        Monitor.Exit ( ( object ) mInstances );
                    }
        }

        /// <summary>
        /// Adding an identifier that is already registered only changes its cycle; the stored
        /// record, timestamp and last response are kept.
        /// </summary>
        public void addIdentifier(IdentifierRecord record, int updateCycle) {
            lock (mServices)
                if (mServices.TryGetValue(record.Identifier, out IdentifierRequest service))
                    service.Cycle = updateCycle;
                else
                    mServices[record.Identifier] = new IdentifierRequest(record, updateCycle);
        }

        public void removeIdentifier(IdentifierRecord record) {
            lock (mServices) mServices.Remove(record.Identifier);
        }

        public void clearServices() {
            lock (mServices) mServices.Clear();
        }

        /// <summary>
        /// Returns the polling entry, whose LastResponse holds the latest value, or null when the
        /// identifier is not registered.
        /// </summary>
        public IdentifierRequest getResponse(ushort identifier) {
            lock (mServices)
                return mServices.TryGetValue(identifier, out IdentifierRequest service) ? service : null;
        }

        /// <summary>
        /// Codes missing from the table are named by range: from GeneralReject upward as a
        /// NegRespCode, below it as a MsgState. This matches the two kinds of error byte the flow
        /// methods return.
        /// </summary>
        public string getNegResCode(byte errorCode) {
            if (!NegativeResponseCodes.TryGetValue(errorCode, out string errorText))
                if (errorCode >= ( byte ) NegRespCode.GeneralReject)
                    return ( ( NegRespCode ) errorCode ).ToString ( );
                else
                    return ( ( MsgState ) errorCode ).ToString ( );
            return errorText;
        }

        /// <summary>
        /// Requests a seed with sub-function requestSeedSf, computes the key through skDLL, and
        /// sends the key with requestSeedSf + 1 (0x01 gives 0x02). A successful seed request
        /// without a seed returns 0 and sends no key. A failed key computation is reported as
        /// GeneralReject.
        /// </summary>
        public byte unlock(byte requestSeedSf, NativeSKDLL skDLL, byte[] variant = null) {
            var error = 0x0;

            var msgState = SecurityAccessRequestSeed(out var r, requestSeedSf);
            if ((msgState != MsgState.Success) || (r.ErrorCode != 0))
                error = msgState != MsgState.Success ? ( byte ) msgState : r.ErrorCode;
            else if (r.SecuritySeed != null) {
                var ret = skDLL.ComputeKeyFromSeed(requestSeedSf, variant, r.SecuritySeed, out byte[] key);
                if (ret != NativeSKDLL.VKeyGenResultEx.VKeyGenOk) {
                    error = ( byte ) NegRespCode.GeneralReject;
                } else {
                    msgState = SecurityAccessSendKey(out r, ( byte ) ( requestSeedSf + 1 ), key);
                    if ((msgState != MsgState.Success) || (r.ErrorCode != 0))
                        error = msgState != MsgState.Success ? ( byte ) msgState : r.ErrorCode;
                }
            }
            return ( byte ) error;
        }

        public byte download(long address, byte[] data,
            byte adrAndLenFmt = 0x00, EventHandler<ProgressArgs> progressHandler = null, bool omitEraseMem = false) {
            lock (mLock) {
                MsgState msgState;
                var error = 0x0;
                // 1) erase memory
                if (!omitEraseMem) {
                    var param = new List<byte>();
                    // The erase routine gets the start address and the inclusive end address as
                    // 4-byte values, cut to 32 bits. Example: address 0x1000 with 256 bytes gives
                    // 0x00001000 and 0x000010FF.
                    param.AddRange(( ( long ) ( uint ) address ).numToArray(4));
                    param.AddRange((( long ) ( uint ) ( address + data.Length - 1 )).numToArray(4));
                    msgState =
                        RoutineControl(out var r, RoutineControlType.StartRoutine, ( RoutineIdentifierType ) 0xFF00,
                            param.ToArray() );
                    if ((msgState != MsgState.Success) || (r.ErrorCode != 0))
                        return msgState != MsgState.Success ? ( byte ) msgState : r.ErrorCode;
                }

                // 2) request download
                msgState = RequestDownload(out var r2, address, data.Length, adrAndLenFmt );
                if ((msgState != MsgState.Success) || (r2.ErrorCode != 0))
                    return msgState != MsgState.Success ? ( byte ) msgState : r2.ErrorCode;

                // 3) transfer data
                try {
                    // Two bytes of the reported maximum are kept per block for the service byte
                    // and block counter. Example: 258 gives 256, so 1000 bytes go out as three
                    // blocks of 256 and one of 232.
                    var maxDataPerMsg = ( int ) r2.MaxNumberOfBlockLength - 2;
                    // Progress is first reported once more than 1% has been sent. Math.Max keeps
                    // this threshold at least 1 for data under 100 bytes.
                    var progressChange = Math.Max(1, data.Length / 100);
                    int currAdr = 0;
                    // Starts at 1 and, being a byte, wraps from 0xFF to 0x00; each response must
                    // echo it.
                    byte blkSeqCounter = 0x1;
                    while (currAdr < data.Length) {
                        var bytesToSend = data.Length - currAdr > maxDataPerMsg ? maxDataPerMsg : data.Length - currAdr;
                        var bytes = new byte[bytesToSend];
                        Buffer.BlockCopy(data, currAdr, bytes, 0, bytesToSend);
                        msgState = TransferData(out var r3, blkSeqCounter, bytes );
                        if ((msgState != MsgState.Success) || (r3.ErrorCode != 0))
                            return msgState != MsgState.Success ? ( byte ) msgState : r3.ErrorCode;
                        if (r3.BlockSequenceCounter != blkSeqCounter) // check answer
                            return ( byte ) MsgState.ErrUnexpectedSequenceNo;
                        ++blkSeqCounter;
                        currAdr += bytesToSend;
                        if ((progressHandler != null) && (currAdr > progressChange)) {
                            var progressArgs = new ProgressArgs((int)(currAdr * 100.0 / data.Length));
                            progressHandler(this, progressArgs);
                            if (progressArgs.Cancel)
                                return ErrCancelledByUser;
                        }
                    }
                } finally {
                    // Sends RequestTransferExit on every way out of the loop, including after an
                    // error or a cancel. Its error reaches the caller only when the loop
                    // completed, because an earlier return value is already fixed when the finally
                    // runs.
                    msgState = RequestTransferExit(out var r4);
                    if ((msgState != MsgState.Success) || (r4.ErrorCode != 0))
                        error = msgState != MsgState.Success ? ( byte ) msgState : r4.ErrorCode;
                }
                if (progressHandler != null)
                    progressHandler(this, new ProgressArgs(100));
                return ( byte ) error;
            }
        }

        /// <summary>
        /// Reads len bytes through RequestUpload and repeated TransferData, copying each returned
        /// block at the running offset, so block sizes are chosen by the ECU. data is allocated
        /// once the upload request succeeds and stays null otherwise.
        /// </summary>
        public byte upload(long address, long len, out byte[] data,
            byte adrAndLenFmt = 0x00, EventHandler<ProgressArgs> progressHandler = null) {
            lock (mLock) {
                MsgState msgState;
                data = null;
                msgState = RequestUpload(out var r2, address, len, adrAndLenFmt);
                if ((msgState != MsgState.Success) || (r2.ErrorCode != 0))
                    return msgState != MsgState.Success ? ( byte ) msgState : r2.ErrorCode;
                var error = 0x00;
                try {
                    var progressChange = Math.Max(1, len / 100);
                    long currAdr = 0;
                    byte blkSeqCounter = 0x1;
                    data = new byte[len];
                    while (currAdr < len) {
                        msgState = TransferData(out var r3, blkSeqCounter);
                        if ((msgState != MsgState.Success) || (r3.ErrorCode != 0))
                            return msgState != MsgState.Success ? ( byte ) msgState : r3.ErrorCode;
                        if (r3.BlockSequenceCounter != blkSeqCounter) // check answer
                            return ( byte ) MsgState.ErrUnexpectedSequenceNo;
                        Array.Copy(r3.UploadedData, 0, data, currAdr, r3.UploadedData.Length);
                        ++blkSeqCounter;
                        currAdr += r3.UploadedData.Length;
                        if ((progressHandler != null) && (currAdr > progressChange)) {
                            var progressArgs = new ProgressArgs((int)(currAdr * 100.0 / len));
                            progressHandler(this, progressArgs);
                            if (progressArgs.Cancel)
                                return ErrCancelledByUser;
                        }
                    }
                } finally {
                    // As in download, the exit request is always sent, and its error is returned
                    // only after a completed loop.
                    msgState = RequestTransferExit(out var r4);
                    if ((msgState != MsgState.Success) || (r4.ErrorCode != 0))
                        error = msgState != MsgState.Success ? ( byte ) msgState : r4.ErrorCode;
                }
                if (progressHandler != null)
                    progressHandler(this, new ProgressArgs(100));
                return ( byte ) error;
            }
        }

        /// <summary>
        /// Writes in requests of at most maxLen bytes and never more than MaxMsgLen - 1. Example:
        /// maxLen 100 with 250 bytes gives requests of 100, 100 and 50 at address, address + 100
        /// and address + 200. Progress is reported after every request.
        /// </summary>
        public byte writeMemory(long address, byte[] data, long maxLen,
            EventHandler<ProgressArgs> progressHandler = null) {
            lock (mLock) {
                var error = 0x00;

                var numOfDataReq = Math.Min(maxLen, MaxMsgLen - 1);

                long currAdr = 0;
                while (currAdr < data.Length) {
                    var dataToSend = Math.Min(data.Length - currAdr, numOfDataReq);
                    var bytes = new byte[dataToSend];
                    Array.Copy(data, currAdr, bytes, 0, dataToSend);
                    var msgState = WriteMemoryByAddress(out var r, address + currAdr, dataToSend, bytes);
                    if ((msgState != MsgState.Success) || (r.ErrorCode != 0))
                        return msgState != MsgState.Success ? ( byte ) msgState : r.ErrorCode;
                    currAdr += dataToSend;
                    if (progressHandler != null) {
                        var progressArgs = new ProgressArgs((int)(currAdr * 100.0 / data.Length));
                        progressHandler(this, progressArgs);
                        if (progressArgs.Cancel)
                            return ErrCancelledByUser;
                    }
                }
                if (progressHandler != null)
                    progressHandler(this, new ProgressArgs(100));
                return ( byte ) error;
            }
        }

        /// <summary>
        /// Reads in requests of at most min(maxLen, MaxMsgLen - 1) bytes and advances by the bytes
        /// actually returned, so a shorter reply is followed by a request for the rest. data stays
        /// null if the first request fails, and buffer only sets the request size.
        /// </summary>
        public byte readMemory(long address, long len, long maxLen,
            out byte[] data, EventHandler<ProgressArgs> progressHandler = null) {
            lock (mLock) {
                var numOfDataReq = Math.Min(maxLen, MaxMsgLen - 1);
                var buffer = new byte[numOfDataReq];
                var error = 0x00;

                data = null;
                var addr = 0;
                while (addr < len) {
                    var dataLen = Math.Min(len - addr, (long)buffer.Length);
                    MsgState msgState;
                    msgState = ReadMemoryByAddress(out var r, address + addr, dataLen);
                    if ((msgState != MsgState.Success) || (r.ErrorCode != 0))
                        return msgState != MsgState.Success ? ( byte ) msgState : r.ErrorCode;
                    if (data == null)
                        data = new byte[len];
                    Buffer.BlockCopy(r.Data, 0, data, addr, r.Data.Length);
                    addr += r.Data.Length;
                    if (progressHandler != null) {
                        var progressArgs = new ProgressArgs((int)(addr * 100.0 / len));
                        progressHandler(this, progressArgs);
                        if (progressArgs.Cancel)
                            return ErrCancelledByUser;
                    }
                }
                if (progressHandler != null)
                    progressHandler(this, new ProgressArgs(100));
                return ( byte ) error;
            }
        }

        /// <summary>
        /// Leaves the shared set. The last instance to leave stops the polling task and waits for
        /// it while holding the set's lock, which the task only tries and never waits on. After
        /// that the transport and the identifier list are released.
        /// </summary>
        public override void Dispose() {
            lock (mInstances) {
                // flag task for termination when no instances are active
                mInstances.Remove(this);
                if (mInstances.Count == 0) {
                    mTerminateEvent.Set ( );
                    mUpdateTask.Wait ( );
                }
            }
            base.Dispose ( );
            clearServices ( );
        }

        /// <summary>
        /// Polling entry for one identifier: its cycle, the tick of the last successful read, and
        /// that read's response.
        /// </summary>
        public sealed class IdentifierRequest {
            public readonly IdentifierRecord Record;

            public int Cycle {
                get {
                    return mCycle; }
                set {
                    mCycle = value; }
            }

            public int LastUpdate {
                get {
                    return mLastUpdate; }
                private set {
                    mLastUpdate = value; }
            }

            public RespData LastResponse {
                get {
                    return mLastResponse; }
                private set {
                    mLastResponse = value; }
            }

            private int mCycle;
            private int mLastUpdate;
            private RespData mLastResponse;

            public IdentifierRequest(IdentifierRecord record, int cycle) {
                Record = record;
                // Starting from the current tick means the first read happens one cycle after
                // registration.
                LastUpdate = Environment.TickCount;
                Cycle = cycle;
            }

            /// <summary>
            /// Called by the polling task with the pass timestamp e and the response; the raw data
            /// is also passed to the record's toPhysical.
            /// </summary>
            internal void setResponse(int e, RespData f) {
                LastUpdate = e;
                LastResponse = f;
                Record.toPhysical(f.Data);
            }
        }
    }
}
