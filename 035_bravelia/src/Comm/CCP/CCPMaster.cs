/*
 * Runs the master side of a CCP session over CAN. When the slave connects it sets up the session,
 * caches selected responses, reads and writes slave memory in small command-sized chunks, and
 * configures, starts and stops DAQ lists whose incoming frames it decodes. Shared state is guarded
 * separately: mCCPSyncConnect serializes connection setup and memory transfers; the response cache
 * is locked on itself; DAQs is locked while lists are built or searched. The volatile mDAQRunning
 * flag lets the receive path drop frames while measurement is stopped. Callers configure
 * measurements first and then start them; mConfigModified tells startMeasurements to rewrite the
 * DAQ lists on the slave.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;

using bravelia.Comm;
using bravelia.Comm.CAN;
using bravelia.Helpers;
using bravelia.Logging;
using bravelia.ASAP2;
using bravelia.ASAP2.CCP;

namespace bravelia.Comm.CCP
{
    using s = bravelia.ASAP2.Properties.Settings;
    using NativeDLL = Helpers.NativeSKDLL;

    #region CCPMaster

    /// <summary>
    /// CCP master built on CCPMasterBase. Connection state, cached slave responses and DAQ
    /// configuration live here, while framing and transport are left to the CCPClient created in
    /// the constructor.
    /// </summary>
    public class CCPMaster : CCPMasterBase
    {
        #region Fields
        
        #region private

        private static readonly ILog mLog = LogManager.GetLogger(typeof(CCPMaster));

        /// <summary>
        /// Held across multi-command sequences such as SET_MTA followed by UPLOAD or DNLOAD. The
        /// MTA is state on the slave, so two interleaved transfers would read or write at each
        /// other's addresses.
        /// </summary>
        private readonly object mCCPSyncConnect = new object();
        /// <summary>
        /// Volatile because onDAQFrameReceived reads it on the receive path, while
        /// startMeasurements and stopMeasurements set it from the caller's thread.
        /// </summary>
        private volatile bool mDAQRunning;
        /// <summary>
        /// Set after a successful connect and by configureMeasurements. When it is set,
        /// startMeasurements downloads the DAQ lists to the slave again and then clears it.
        /// </summary>
        private bool mConfigModified = false;
        /// <summary>
        /// Last response for each of the five command codes listed in updateResponse. It is read
        /// through GetResponse, and setConnectionState empties it whenever the master ends up
        /// disconnected.
        /// </summary>
        private Dictionary<CommandCode, RespBase> mResponses = new Dictionary<CommandCode, RespBase>();

        private EventHandler<CCPEventArgs> mOnCCPEvent = null;
        private EventHandler<CCPErrorArgs> mOnCCPError = null;

        private string mExchangeIDStr = String.Empty;

        #endregion
        #region public

        /// <summary>
        /// Keyed by DAQ list number. startMeasurements and stopMeasurements index it with
        /// daq.DAQNo, so every configured DAQ list needs an entry here or the lookup throws.
        /// </summary>
        public readonly SortedDictionary<UInt16, SourceAndRaster> SourceAndRasterMap;

        #endregion

        #endregion

        #region Events

        /// <summary>
        /// Lock-free subscription. The handler is combined with a snapshot of the delegate, and the
        /// result is published only if the field still holds that snapshot; otherwise the loop
        /// retries with the newer value.
        /// </summary>
        public event EventHandler<CCPEventArgs> CCPEventReceived
        {
            add
            {
                EventHandler<CCPEventArgs> d = this.mOnCCPEvent;
                EventHandler<CCPEventArgs> d2;
                do
                {
                    d2 = d;
                    EventHandler<CCPEventArgs> value2 = (EventHandler<CCPEventArgs>)Delegate.Combine(d2, value);
                    // CompareExchange returns the value that was in the field. The loop ends when
                    // that value equals d2, meaning no other thread changed the field in between.
                    d = Interlocked.CompareExchange<EventHandler<CCPEventArgs>>(ref this.mOnCCPEvent, value2, d2);
                }
                while ((object)d != d2);
            }
            remove
            {
                EventHandler<CCPEventArgs> d = this.mOnCCPEvent;
                EventHandler<CCPEventArgs> d2;
                do
                {
                    d2 = d;
                    EventHandler<CCPEventArgs> value2 = (EventHandler<CCPEventArgs>)Delegate.Remove(d2, value);
                    d = Interlocked.CompareExchange<EventHandler<CCPEventArgs>>(ref this.mOnCCPEvent, value2, d2);
                }
                while ((object)d != d2);
            }
        }

        /// <summary>
        /// Same compare-and-swap pattern as CCPEventReceived, applied to the error delegate.
        /// </summary>
        public event EventHandler<CCPErrorArgs> CCPErrorReceived
        {
            add
            {
                EventHandler<CCPErrorArgs> d = this.mOnCCPError;
                EventHandler<CCPErrorArgs> d2;
                do
                {
                    d2 = d;
                    EventHandler<CCPErrorArgs> value2 = (EventHandler<CCPErrorArgs>)Delegate.Combine(d2, value);
                    d = Interlocked.CompareExchange<EventHandler<CCPErrorArgs>>(ref this.mOnCCPError, value2, d2);
                }
                while ((object)d != d2);
            }
            remove
            {
                EventHandler<CCPErrorArgs> d = this.mOnCCPError;
                EventHandler<CCPErrorArgs> d2;
                do
                {
                    d2 = d;
                    EventHandler<CCPErrorArgs> value2 = (EventHandler<CCPErrorArgs>)Delegate.Remove(d2, value);
                    d = Interlocked.CompareExchange<EventHandler<CCPErrorArgs>>(ref this.mOnCCPError, value2, d2);
                }
                while ((object)d != d2);
            }
        }

        #endregion

        #region Properties

        public string ExchangeIDStr
        {
            get { return mExchangeIDStr; }
            private set { mExchangeIDStr = value; }
        }

        public bool IsDAQRunning { get { return mDAQRunning; } }

        /// <summary>
        /// Returns null until a CONNECT response has been cached, and again after a disconnect
        /// clears the cache.
        /// </summary>
        public RespBase ConnectResponse
        {
            get { return GetResponse<RespBase>(CommandCode.Connect); }
        }

        public RespGetSStatus StatusResponse
        {
            get { return GetResponse<RespGetSStatus>(CommandCode.GetSStatus); }
        }

        public RespExchangeID ExchangeIDResponse
        {
            get { return GetResponse<RespExchangeID>(CommandCode.ExchangeID); }
        }

        /// <summary>
        /// Formats the cached version as Main.Release; for example, Main 2 and Release 1 give
        /// "2.1". It is empty when no version response is cached.
        /// </summary>
        public string Version
        {
            get
            {
                RespGetCCPVersion resp = GetResponse<RespGetCCPVersion>(CommandCode.GetCCPVersion);
                if (resp == null)
                    return string.Empty;
                return String.Format("{0}.{1}", resp.Main, resp.Release);
            }
        }

        /// <summary>
        /// Derived from the cached GET_ACTIVE_CAL_PAGE response, by looking up the page at its
        /// extension and address. A page with the RAM flag yields RAM; a missing response or an
        /// unknown page falls back to Flash.
        /// </summary>
        public sealed override ECUPage ActivePage
        {
            get
            {
                RespGetActiveCALPage respGetPage = this.GetResponse<RespGetActiveCALPage>(CommandCode.GetActiveCALPage);
                if (respGetPage == null)
                    return ECUPage.Flash;
                var page = this.mCCPIf.findPage(respGetPage.Extension, respGetPage.Address);
                if (page == null)
                    return ECUPage.Flash;
                return ((page.PageType & CCP_MEMORY_PAGE_TYPE.RAM) > 0) ? ECUPage.RAM : ECUPage.Flash;
            }
        }

        /// <summary>
        /// True only when the ExchangeID response reports CAL as available and not protected. For
        /// example, Availability CAL|DAQ with Protection DAQ gives true, while Protection CAL gives
        /// false.
        /// </summary>
        public override bool CanWrite
        {
            get
            {
                RespExchangeID resp = this.ExchangeIDResponse;
                if (resp == null)
                    return false;
                return (resp.Availability & ResourceType.CAL) > 0 && (resp.Protection & ResourceType.CAL) == 0;
            }
        }

        /// <summary>
        /// Returns null when the code is not cached. The cast throws if the cached object is not a
        /// T.
        /// </summary>
        private T GetResponse<T>(CommandCode cmd) where T : RespBase
        {
            RespBase resp = null;
            lock (mResponses)
                return mResponses.TryGetValue(cmd, out resp) ? (T)resp : null;
        }

        #endregion

        #region Construction

        /// <summary>
        /// Builds a private copy of the source and raster table and an empty DAQ dictionary, then
        /// subscribes the optional handlers. After that it creates the CCPClient and registers the
        /// master with CommKernel, so the master is fully set up before either can call back into
        /// it.
        /// </summary>
        public CCPMaster(
            ConnectBehaviourType connectBehavior,
            A2LCCP_TP_BLOB ccpIf,
            ICANProvider canProvider,
            EventHandler onConnectionStateChanged,
            EventHandler<CCPEventArgs> onCCPEventReceived,
            EventHandler<CCPErrorArgs> onCCPErrorReceived)
            : base(connectBehavior, ccpIf)
        {
            mCCPSyncConnect = new object();
            mResponses = new Dictionary<CommandCode, RespBase>();
            mExchangeIDStr = String.Empty;

            // copy source & raster
            SourceAndRasterMap = new SortedDictionary<ushort, SourceAndRaster>();
            // Each entry becomes new SOURCE and RASTER objects, built from the blob's values with
            // no parent node.
            foreach (var item in ccpIf.SourceAndRasterMap)
                SourceAndRasterMap[item.Key] = new SourceAndRaster(
                new bravelia.ASAP2.CCP.A2LCCP_SOURCE(item.Value.Source, (A2LNODE)null),
                new bravelia.ASAP2.CCP.A2LCCP_RASTER(item.Value.Raster, (A2LNODE)null));

            DAQs = new DAQDictCCP();

            if (onConnectionStateChanged != null)
                this.ConnectionStateChanged += onConnectionStateChanged;
            if (onCCPEventReceived != null)
                this.CCPEventReceived += onCCPEventReceived;
            if (onCCPErrorReceived != null)
                this.CCPErrorReceived += onCCPErrorReceived;

            // create client
            setClient(new CCPClient(this, canProvider, ccpIf));

            // register at CommKernel
            CommKernel.RegisterClient(this);
        }

        #endregion

        #region Event handling

        /// <summary>
        /// When the RespectOptionalCmds setting is off, every command is allowed; otherwise only
        /// codes listed in the interface's OptionalCmds are. Connection setup, transfers and DAQ
        /// start and stop use this to skip or replace commands.
        /// </summary>
        public override bool isAllowedRequest(CommandCode cmd)
        {
            if (!s.Default.RespectOptionalCmds)
                return true;
            return mCCPIf.OptionalCmds.Contains((byte)cmd);
        }

        public override void onEventReceived(CCPFrame ccpFrame)
        {
            base.onEventReceived(ccpFrame);
            // The base handler runs first; byte 1 of the event frame is then passed to subscribers
            // as a CmdResult.
            this.mOnCCPEvent?.Invoke(this, new CCPEventArgs((CmdResult)ccpFrame.Data[1]));
        }

        public override void onErrorReceived(CmdResult result, CommandCode code)
        {
            base.onErrorReceived(result, code);
            this.mOnCCPError?.Invoke(this, new CCPErrorArgs(result, code));
        }

        #endregion

        #region Master

        #region connection

        /// <summary>
        /// Stops DAQ before disconnecting, so the slave is no longer streaming when the link is
        /// dropped, and clears the collected measurement data under the DAQs lock.
        /// </summary>
        public override bool Disconnect(int useTimeout = -1)
        {
            this.stopMeasurements(false);
            lock (DAQs)
                DAQs.clearData();
            return base.Disconnect(useTimeout);
        }

        /// <summary>
        /// The handlers are detached before the lists are cleared, so teardown raises no further
        /// CCP events or errors.
        /// </summary>
        public override void Dispose()
        {
            mOnCCPEvent = null;
            mOnCCPError = null;
            lock (this.DAQs)
                DAQs.Clear();
            base.Dispose();
        }

        /// <summary>
        /// Every response goes to the base class. Only the five codes below are also kept for the
        /// properties and for setPage; all others are ignored here.
        /// </summary>
        internal sealed override void updateResponse(CommandCode cmdCode, RespBase response)
        {
            base.updateResponse(cmdCode, response);

            switch (cmdCode)
            {
                case CommandCode.ExchangeID:
                case CommandCode.Connect:
                case CommandCode.GetSStatus:
                case CommandCode.GetActiveCALPage:
                case CommandCode.GetCCPVersion:
                    lock (mResponses)
                        mResponses[cmdCode] = response;
                    break;
            }
        }

        /// <summary>
        /// Update DAQ
        /// </summary>
        /// <param name="update">true: update the sources' DAQ list size and first PID</param>
        /// <param name="daqIndex">DAQ list to update, UInt16.MaxValue for all</param>
        private void updateDAQForSources(bool update, UInt16 daqIndex = UInt16.MaxValue)
        {
            foreach (SourceAndRaster item in this.SourceAndRasterMap.Values)
            {
                // Sources without a QP_BLOB node carry no DAQ number and are skipped.
                A2LCCP_QP_BLOB src = item.Source == null ? null : item.Source.getNode<A2LCCP_QP_BLOB>(false);
                if (src == null) continue;

                // UInt16.MaxValue selects all sources; any other value matches a single DAQ list
                // number.
                if (daqIndex >= UInt16.MaxValue || daqIndex == src.DAQNo)
                {
                    RespGetDAQSize resp;
                    // GET_DAQ_SIZE is sent even when update is false. In CCP it also clears the
                    // DAQ list on the slave, which startMeasurements relies on before createDAQ
                    // writes it.
                    if (GetDAQSize((byte)src.DAQNo, src.CANId, out resp) == CmdResult.OK && update)
                    {
                        // The length is capped to what the slave reports; for example, Length 10
                        // with DAQListSize 8 becomes 8.
                        src.Length = (UInt16)Math.Min(src.Length, (UInt16)resp.DAQListSize);
                        src.FirstPID = resp.FirstPID;
                    }
                }
            }
        }

        /// <summary>
        /// Runs under the connect lock. The base class processes the response, and when
        /// SlaveConnected changes from the previous Connected value, the session setup runs for a
        /// new connection. Any early return inside the try still passes through finally with
        /// bNewConnectionState false, so a failed setup leaves the master disconnected.
        /// </summary>
        public override void setConnectionState<T>(T respConnect)
        {
            lock (this.mCCPSyncConnect)
            {
                bool bOldConnectionState = Connected;

                var respBase = respConnect as RespBase;
                base.setConnectionState(respBase);

                bool bNewConnectionState = SlaveConnected;
                if (bNewConnectionState == bOldConnectionState)
                    return;

                try
                {
                    if (bNewConnectionState)
                    {
                        RespGetCCPVersion respVersion;
                        // Asks the slave for CCP version 2.1; a refusal ends the connection
                        // attempt.
                        if (GetCCPVersions(0x02, 0x01, out respVersion) != CmdResult.OK)
                        {
                            bNewConnectionState = false;
                            return;
                        }

                        RespExchangeID respId;
                        if (ExchangeID(out respId) != CmdResult.OK)
                        {
                            bNewConnectionState = false;
                            return;
                        }

                        byte[] exchangeData;
                        // Uses UInt32.MaxValue as the address; if it stays unchanged through
                        // mapAddress, readSync skips SET_MTA and uploads from the MTA that
                        // EXCHANGE_ID left on the slave. Trailing and leading NUL characters are
                        // stripped from the text.
                        if (respId.LengthOfID > 0 && this.readSync(respId.LengthOfID, 0, UInt32.MaxValue, out exchangeData, null))
                            ExchangeIDStr = Encoding.Default.GetString(exchangeData).Trim('\0');

                        RespGetSStatus respStatus;
                        if (isAllowedRequest(CommandCode.GetSStatus) && (GetStatus(out respStatus) != CmdResult.OK))
                        {
                            bNewConnectionState = false;
                            return;
                        }

                        // Unlocking is attempted only when some resource is protected and a
                        // seed-and-key DLL is set. Its result is not checked, so connection setup
                        // continues either way.
                        if (isAllowedRequest(CommandCode.Unlock) &&
                            respId.Protection != ResourceType.None &&
                            this.mSeedAndKeyDLL != null)
                        {
                            // The same DLL is offered for the DAQ, CAL and PGM resources.
                            this.unlockECU(this.mSeedAndKeyDLL, this.mSeedAndKeyDLL, this.mSeedAndKeyDLL, respId.Protection);
                        }

                        if (isAllowedRequest(CommandCode.SetSStatus))
                        {
                            SetStatus(SessionState.RUN | SessionState.CAL);
                        }

                        if (isAllowedRequest(CommandCode.GetActiveCALPage))
                        {
                            RespGetActiveCALPage tmp;
                            GetActiveCALPage(out tmp);
                        }

                        // Caps each source's DAQ length to the slave's size and marks the
                        // configuration modified, so the next startMeasurements writes the DAQ
                        // lists again.
                        updateDAQForSources(true);
                        mConfigModified = true;
                    }
                }
                finally
                {
                    // The change is computed before Connected is assigned; the event is raised
                    // only when the value actually flips.
                    bool bRaise = this.Connected != bNewConnectionState;
                    this.Connected = bNewConnectionState;

                    if (!Connected)
                        lock (mResponses)
                            mResponses.Clear();

                    if (bRaise) this.RaiseConnectionStateChanged();
                }
            }
        }

        #endregion

        #region data

        /// <summary>
        /// Frames are matched to a DAQ list by CAN id and to an ODT by the PID in byte 0. When the
        /// first-PID ODT arrives, the container's current channel bytes are serialized, raised and
        /// decoded with a fresh timestamp, and this frame's bytes are then stored. Only the list
        /// lookup is done under the DAQs lock.
        /// </summary>
        public override void onDAQFrameReceived(CCPFrame ccpFrame)
        {
            DAQList daq;
            lock (base.DAQs)
            {
                if (!Connected || !mDAQRunning)
                    return;

                daq = this.DAQs.FirstOrDefault(x => x.CANId == ccpFrame.ID);
                if (daq == null || daq.datContainer == null)
                    return;
            }

            ODTList odt;
            if (!daq.ODTs.TryGetValue(ccpFrame.Data[0], out odt))
                return;

            if (odt.PID == daq.FirstPID)
            {
                TimeBase.DAQLastTimestamp = daq.lastDaqTimestamp = TimeBase.ElapsedDAQSeconds;
                byte[] data = daq.datContainer.SerializeChannels();
                if (data != null)
                {
                    this.RaiseOnValuesReceived(daq.DAQNo, TimeBase.DAQLastTimestamp, data);
                    daq.Decode(TimeBase.DAQLastTimestamp, data, base.ChangeEndianess);
                }
            }

            // ignore, when first packet lost
            if (double.IsNaN(daq.lastDaqTimestamp)) return;

            // For example, LengthFlag 0 on an 8-byte frame gives pidOffs 1 and dataLen 7; the
            // payload is read starting at byte 1.
            int pidOffs = odt.LengthFlag + 1;
            int dataLen = ccpFrame.Data.Length - pidOffs;

            daq.datContainer.DeserializeChannels(ccpFrame.Data, 1, dataLen);
        }

        /// <summary>
        /// Reads of up to 5 bytes at a real address use a single SHORT_UP. Longer reads set MTA0
        /// and issue UPLOADs of at most 5 bytes each, matching the data bytes of a CCP response. A
        /// final 100% progress report is sent even on failure, and data keeps whatever was read
        /// before an error.
        /// </summary>
        public override bool readSync(int len, byte addressExtension, UInt32 address, out byte[] data, EventHandler<ProgressArgs> progressHandler = null)
        {
            data = null;
            if (!SlaveConnected) return false;

            lock (mCCPSyncConnect)
            {
                // The address is mapped first; optional translation then uses the extension and
                // the active calibration page.
                address = this.mapAddress(address);

                ECUPage page;
                if (address != UInt32.MaxValue)
                {
                    page = this.ActivePage;
                    if (page == ECUPage.NotSet)
                        return false;

                    if (s.Default.CCPAddressTranslation)
                        address = mCCPIf.computeAddress(addressExtension, address, page);
                }

                data = null;
                var rc = CmdResult.OK;

                // With UInt32.MaxValue as address, the UPLOAD path is always used, even for short
                // reads, and it continues from the current MTA.
                if (address != UInt32.MaxValue && len <= 5 && isAllowedRequest(CommandCode.ShortUp))
                {
                    rc = ShortUp((Byte)len, addressExtension, address, out data);
                }
                else
                {
                    if (address != UInt32.MaxValue)
                        rc = SetMTA(0, addressExtension, address);

                    if (rc == CmdResult.OK)
                    {
                        var rawData = new List<Byte>();

                        // For example, len 2048 gives a step of 2: progress is reported whenever
                        // the byte count exceeds the threshold, and the threshold then grows by 2.
                        int progrInc = Math.Max(1, len / 1024);
                        int progrCurCnt = 0;

                        int bytesLeft = len;
                        while (bytesLeft > 0)
                        {
                            // For example, 12 bytes are read as chunks of 5, 5 and 2.
                            byte bytesToRead = bytesLeft > 5 ? (byte)5 : (byte)bytesLeft;
                            byte[] dataTemp;
                            if ((rc = Upload(bytesToRead, out dataTemp)) != CmdResult.OK)
                                break;

                            rawData.AddRange(dataTemp);
                            bytesLeft -= bytesToRead;
                            progrCurCnt += bytesToRead;

                            if (progressHandler != null && (progrCurCnt) > progrInc)
                            {
                                var arg = new ProgressArgs((int)(progrCurCnt * 100.0 / len));
                                progressHandler.Invoke(this, arg);
                                if (arg.Cancel)
                                {
                                    // On cancel, the partial data is returned together with false.
                                    data = rawData.ToArray();
                                    return false;
                                }
                                progrInc += Math.Max(1, len / 1024);
                            }
                        }
                        data = rawData.ToArray();
                    }
                }

                if (progressHandler != null)
                    progressHandler.Invoke(this, new ProgressArgs(100));

                return rc == CmdResult.OK;
            }
        }

        /// <summary>
        /// Plain writes are refused while the active page is Flash; programming is not limited by
        /// the page. Any exception turns into false, and finally always sends a 100% progress
        /// report.
        /// </summary>
        private bool writeSyncIntern(byte addressExtension, UInt32 address, byte[] data, bool runProgram, EventHandler<ProgressArgs> progressHandler)
        {
            if (!SlaveConnected) return false;

            lock (this.mCCPSyncConnect)
            {
                var page = this.ActivePage;
                if (!runProgram && page == ECUPage.Flash)
                    return false;

                if (address != UInt32.MaxValue)
                {
                    address = this.mapAddress(address);
                    if (s.Default.CCPAddressTranslation)
                        address = mCCPIf.computeAddress(addressExtension, address, page);
                }

                var rc = CmdResult.OK;
                try
                {
                    RespDownload tmp;
                    // With no address and at most 5 bytes, a single DNLOAD or PROGRAM writes at
                    // the slave's current MTA.
                    if (address == UInt32.MaxValue && data.Length <= 5)
                    {
                        rc = runProgram ? Program(data, out tmp) : Download(data, out tmp);
                    }
                    else
                    {
                        // With UInt32.MaxValue and more than 5 bytes, SET_MTA is skipped and the
                        // chunks continue at the current MTA.
                        if (address != UInt32.MaxValue)
                            if ((rc = SetMTA(0, addressExtension, address)) != CmdResult.OK)
                                return false;

                        // use burst command, when possible
                        int blockSize = isAllowedRequest(runProgram ? CommandCode.Program6 : CommandCode.Dnload6) ? 6 : 5;

                        int progrInc = Math.Max(1, data.Length / 100);
                        for (int i = 0; i < data.Length;)
                        {
                            int curBurstCnt = (data.Length - i) > blockSize ? blockSize : (data.Length - i);
                            Byte[] dataTemp = new Byte[curBurstCnt];
                            System.Buffer.BlockCopy(data, i, dataTemp, 0, curBurstCnt);

                            if (dataTemp.Length == 6)
                                rc = runProgram ? Program6(dataTemp, out tmp) : Download6(dataTemp, out tmp);
                            else
                                rc = runProgram ? Program(dataTemp, out tmp) : Download(dataTemp, out tmp);

                            if (rc != CmdResult.OK)
                                break;

                            i += dataTemp.Length;

                            // The first report waits until i exceeds data.Length / 100; later
                            // thresholds grow by data.Length / 1000 (at least 1).
                            if (progressHandler != null && (i) > progrInc)
                            {
                                var arg = new ProgressArgs((int)(i * 100.0 / data.Length));
                                progressHandler.Invoke(this, arg);
                                if (arg.Cancel)
                                    return false;
                                progrInc += Math.Max(1, data.Length / 1000);
                            }
                        }
                    }
                    return rc == CmdResult.OK;
                }
                catch
                {
                    return false;
                }
                finally
                {
                    if (progressHandler != null)
                        progressHandler.Invoke(this, new ProgressArgs(100));
                }
            }
        }

        public override bool writeSync(byte addressExtension, UInt32 address, byte[] data, EventHandler<ProgressArgs> progressHandler = null)
        {
            return writeSyncIntern(addressExtension, address, data, false, progressHandler);
        }

        public override bool programSync(byte addressExtension, UInt32 address, byte[] data, EventHandler<ProgressArgs> progressHandler = null, XCPPrgParams modes = null)
        {
            return writeSyncIntern(addressExtension, address, data, true, progressHandler);
        }

        /// <summary>
        /// Uses the first defined page of the matching type for each side. MTA0 points at the
        /// source and MTA1 at the destination, and MOVE copies the smaller of the two lengths. For
        /// example, 0x8000 and 0x4000 move 0x4000 bytes.
        /// </summary>
        public override bool copyPage2Page(ECUPage srcPage, ECUPage dstPage)
        {
            if (!SlaveConnected || !isAllowedRequest(CommandCode.Move))
                return false;

            const CCP_MEMORY_PAGE_TYPE flashFlags = CCP_MEMORY_PAGE_TYPE.FLASH | CCP_MEMORY_PAGE_TYPE.ROM;
            const CCP_MEMORY_PAGE_TYPE ramFlags = CCP_MEMORY_PAGE_TYPE.RAM;

            List<A2LCCP_DEFINED_PAGES> pages = mCCPIf.getPages(srcPage == ECUPage.Flash ? flashFlags : ramFlags);
            if (pages.Count < 1) return false;
            var src = pages[0];

            pages = mCCPIf.getPages(dstPage == ECUPage.Flash ? flashFlags : ramFlags);
            if (pages.Count < 1) return false;
            var dst = pages[0];

            if (this.SetMTA(0, src.AddressExt, src.Address) != CmdResult.OK)
                return false;
            if (this.SetMTA(1, dst.AddressExt, dst.Address) != CmdResult.OK)
                return false;

            UInt32 byteCnt = Math.Min(src.Length, dst.Length);
            var ret = Move(byteCnt);
            return ret == CmdResult.OK;
        }

        /// <summary>
        /// Locates the target page from the cached GET_ACTIVE_CAL_PAGE response, then selects it
        /// with SET_MTA and SELECT_CAL_PAGE. A new GET_ACTIVE_CAL_PAGE refreshes the cache that
        /// ActivePage reads.
        /// </summary>
        public override bool setPage(ECUPage page)
        {
            if (!SlaveConnected || !isAllowedRequest(CommandCode.SelectCALPage)) return false;

            if (ActivePage == page) return true;

            // from cache
            RespBase tmp1 = GetResponse<RespBase>(CommandCode.GetActiveCALPage);
            if (tmp1 == null)
                return false;
            var tmp2 = (RespGetActiveCALPage)tmp1;
            A2LCCP_DEFINED_PAGES tmp;
            UInt32 targetAddress;
            tmp = mCCPIf.findCALPage(tmp2.Extension, tmp2.Address, page, out targetAddress);

            // remove to force read again
            lock (this.mResponses)
                mResponses.Remove(CommandCode.GetActiveCALPage);

            CmdResult res;
            if ((res = SetMTA(0, tmp.AddressExt, tmp.Address)) != CmdResult.OK)
                return false;

            if ((res = SelectCALPage()) != CmdResult.OK)
                return false;

            RespGetActiveCALPage r;
            return (res = GetActiveCALPage(out r)) == CmdResult.OK;
        }

        public override uint mapAddress(UInt32 address)
        {
            // Falls back to the unchanged address when the interface has no parent module or the
            // module has no RefModPar.
            return this.mCCPIf.getParent<A2LMODULE>()?.RefModPar?.mapAddress(address, false, false) ?? address;
        }

        /// <summary>
        /// Returns InvalidArgument when there is no CCP-capable DLL or GET_SEED is not allowed, and
        /// Timeout when the slave is not connected. Otherwise it runs GET_SEED, computes the key
        /// with the DLL and sends UNLOCK. A final EXCHANGE_ID confirms the resource's protection
        /// bit is cleared, giving Generic if it is still set.
        /// </summary>
        public CmdResult unlockECU(NativeDLL seedAndKeyDLL, ResourceType resource)
        {
            if (seedAndKeyDLL == null || (seedAndKeyDLL.Type & SeedAndKeyDllType.CCP) == 0 ||
                !isAllowedRequest(CommandCode.GetSeed))
                return CmdResult.InvalidArgument;

            if (!SlaveConnected)
                return CmdResult.Timeout;
            if (resource == ResourceType.None)
                return CmdResult.OK;

            RespGetSeed resp;
            byte[] inputSeed;
            var res = GetSeed(resource, out resp, out inputSeed);
            if (res != CmdResult.OK)
                return res;
            if (resp.ProtectionState == ResourceType.None)
                return CmdResult.OK; // yet unlocked

            Byte[] inputKey = null;
            seedAndKeyDLL.ComputeKeyFromSeed(inputSeed, ref inputKey);

            if (inputKey == null || inputKey.Length == 0)
            {
                System.Diagnostics.Debug.WriteLine("ComputeKeyFromSeed(): import error - no key.");
                return CmdResult.InvalidArgument;
            }
            // Only the first 4 key bytes are sent; for example, a 6-byte key is cut to 4.
            int len = Math.Min(4, inputKey.Length);
            Byte[] dataTemp = new byte[len]; // truncate data
            System.Buffer.BlockCopy(inputKey, 0, dataTemp, 0, len);

            RespUnlock respUnlock;
            if ((res = Unlock(dataTemp, out respUnlock)) != CmdResult.OK)
                return res;

            RespExchangeID respId;
            if ((res = ExchangeID(out respId)) != CmdResult.OK)
                return res;
            if ((respId.Protection & resource) != ResourceType.None)
                return CmdResult.Generic;

            return CmdResult.OK;
        }
        /// <summary>
        /// Tries each requested resource in the order DAQ, CAL, PGM, each with its own DLL, and
        /// keeps going after a failure. The returned code is the last non-OK code seen, or OK.
        /// </summary>
        public CmdResult unlockECU(NativeDLL seedAndKeyDAQDLL,
                                          NativeDLL seedAndKeyCALDLL,
                                          NativeDLL seedAndKeyPGMDLL,
                                          ResourceType resource)
        {
            if (resource == ResourceType.None)
                return CmdResult.OK;

            CmdResult result = CmdResult.OK;
            CmdResult res = CmdResult.OK;

            // DAQ
            if ((resource & ResourceType.DAQ) > 0)
                res = this.unlockECU(seedAndKeyDAQDLL, ResourceType.DAQ);
            if (res != CmdResult.OK)
                result = res;

            // CAL
            if ((resource & ResourceType.CAL) > 0)
                res = this.unlockECU(seedAndKeyCALDLL, ResourceType.CAL);
            if (res != CmdResult.OK)
                result = res;

            // PGM
            if ((resource & ResourceType.PGM) > 0)
                res = this.unlockECU(seedAndKeyPGMDLL, ResourceType.PGM);
            if (res != CmdResult.OK)
                result = res;

            if (res != CmdResult.OK)
                result = res;
            return result;
        }

        /// <summary>
        /// Only rebuilds the local DAQ lists from the source and raster map; nothing is sent to the
        /// slave until startMeasurements sees mConfigModified.
        /// </summary>
        public override void configureMeasurements(IList<DAQMeasurement> measurements)
        {
            lock (DAQs)
            {
                DAQs.Clear();
                mConfigModified = true;
                ((DAQDictCCP)this.DAQs).createDAQs(SourceAndRasterMap, measurements);
            }
        }

        /// <summary>
        /// Writes each ODT entry with SET_DAQ_PTR followed by WRITE_DAQ and stops at the first
        /// failure. odtNo also counts empty ODTs, so the numbers sent stay aligned with each ODT's
        /// position in the list.
        /// </summary>
        private bool createDAQ(DAQList daq)
        {
            // cycle through ODT´s and measurements, set DAQ pointer, add measurements to DAQ list
            byte odtNo = 0;
            foreach (ODTList odt in daq.ODTs.Values)
            {
                if (odt.Count > 0)
                {
                    byte entryNo = 0;
                    foreach (ODTEntry entry in odt)
                    {
                        CmdResult result;
                        if ((result = SetDAQPtr((byte)daq.DAQNo, odtNo, entryNo++)) != CmdResult.OK)
                            return false;
                        if ((result = WriteDAQ((Byte)entry.Size, (byte)entry.Measurement.AddressExtension, entry.Address)) != CmdResult.OK)
                            return false;
                    }
                }
                odtNo++;
            }
            return true;
        }

        /// <summary>
        /// Fails when disconnected or already running, and returns true without starting anything
        /// when no lists exist. After an optional reconfiguration, each list with ODTs is started
        /// with its last ODT index, its raster's event channel and prescaler 1. In synchronized
        /// mode the lists are first selected, then started together with START_STOP_ALL.
        /// </summary>
        public override bool startMeasurements(bool doSynchronized)
        {
            IList<DAQList> daqActiveLists;
            lock (DAQs)
            {
                if (!this.Connected || mDAQRunning)
                    return false;
                this.DAQs.clearData();
                daqActiveLists = DAQs.ToList();
                if (daqActiveLists.Count == 0)
                    return true;
            }

            // in case, configuration was modified, configure slave
            TimeBase.resetDAQTime();
            CmdResult rc;
            if (mConfigModified)
            {
                RespGetSStatus respGetSS = null;
                if (isAllowedRequest(CommandCode.GetSStatus) &&
                    isAllowedRequest(CommandCode.SetSStatus) &&
                    ((rc = GetStatus(out respGetSS)) == CmdResult.OK))
                {
                    // The DAQ bit is cleared from the session status while lists are rewritten;
                    // the result of SetStatus is not checked.
                    SetStatus(respGetSS.SessionState & (~SessionState.DAQ));
                }
 
                foreach (DAQList daq in daqActiveLists)
                {
                    // Called with update false only to send GET_DAQ_SIZE, which clears the list on
                    // the slave before createDAQ writes it.
                    this.updateDAQForSources(false, daq.DAQNo);
                    if (!this.createDAQ(daq))
                        return false;
                }

                // The DAQ bit is restored only when the status could be read earlier.
                if (respGetSS != null)
                    SetStatus(respGetSS.SessionState | SessionState.DAQ);
    
                mConfigModified = false;
            }

            // Synchronized start needs START_STOP_ALL; without it, each list is started directly.
            doSynchronized &= isAllowedRequest(CommandCode.StartStopAll);
            bool foundODT = false;
            foreach (DAQList daq in daqActiveLists)
            {
                // The raster is looked up before the ODT count is checked, so lists without ODTs
                // still need an entry in the map.
                A2LCCP_RASTER raster = SourceAndRasterMap[daq.DAQNo].Raster;

                if (daq.ODTs.Count > 0)
                {
                    foundODT = true;
                    var mode = doSynchronized ? StartStopMode.Select : StartStopMode.Start;
                    if ((rc = StartStop(mode, (Byte)daq.DAQNo, (byte)(daq.ODTs.Count - 1), (byte)raster.EvtChnNo, 1)) != CmdResult.OK)
                        return false;
                }
            }

            if (doSynchronized & foundODT)
                if ((rc = StartStopAll(StartStopMode.Start)) != CmdResult.OK)
                    return false;

            // Stays false when no list had ODTs, so onDAQFrameReceived keeps dropping frames.
            mDAQRunning = foundODT;
            mLog.Debug(String.Format("{0} DAQLists running", daqActiveLists.Count));
            return true;
        }

        /// <summary>
        /// Stops with START_STOP_ALL when allowed, whatever doSynchronized says, else each list
        /// with START_STOP. The finally block clears
        /// the running flag even when the command fails, so incoming frames are dropped from then
        /// on.
        /// </summary>
        public override bool stopMeasurements(bool doSynchronized)
        {
            try
            {
                IList<DAQList> daqActiveLists;
                lock (DAQs)
                {
                    // The list is copied under the lock; the stop commands are then sent outside
                    // it, so the frame handler is not blocked by slave traffic.
                    daqActiveLists = DAQs.ToList();
                    if (!mDAQRunning)
                        return true;
                }

                CmdResult result;
                if (isAllowedRequest(CommandCode.StartStopAll))
                {
                    if ((result = StartStopAll(StartStopMode.Stop)) != CmdResult.OK)
                        return false;
                }
                else
                {
                    foreach (DAQList daq in daqActiveLists)
                    {
                        // Lists without ODTs were never started, so they are skipped; the first
                        // failed stop ends with false.
                        if (daq.ODTs.Count > 0 &&
                            (result = StartStop(StartStopMode.Stop, (Byte)daq.DAQNo, (byte)(daq.ODTs.Count - 1), (byte)SourceAndRasterMap[daq.DAQNo].Raster.EvtChnNo, 1)) != CmdResult.OK)
                            return false;
                    }
                }

                mLog.Debug(String.Format("{0} DAQ lists stopped", daqActiveLists.Count));
                return true;
            }
            finally
            {
                mDAQRunning = false;
            }
        }

        /// <summary>
        /// Sets MTA0 and runs BUILD_CHKSUM, then masks the result by the reported size. Size 1
        /// keeps the low byte and size 2 the low 16 bits; for example, 0x12345678 with size 2 gives
        /// 0x5678. Other sizes keep all 32 bits.
        /// </summary>
        public override bool getChecksum(Byte addressExtension, UInt32 address, UInt32 size, out UInt32 checksum)
        {
            lock (this.mCCPSyncConnect)
            {
                checksum = 0;
                if (SetMTA(0, addressExtension, address) != CmdResult.OK)
                    return false;

                RespBuildChecksum resp;
                if (BuildChecksum(size, out resp) != CmdResult.OK)
                    return false;

                switch (resp.Size)
                {
                    case 0x01:
                        checksum = resp.Checksum & 0xFF;
                        break;
                    case 0x02:
                        checksum = resp.Checksum & 0xFFFF;
                        break;
                    default:
                        checksum = resp.Checksum;
                        break;
                }
                return true;
            }
        }

        #endregion


        #endregion
    }

    #endregion

    #region EventArgs

    /// <summary>
    /// Passed to CCPErrorReceived subscribers with the result code and the command it belongs to.
    /// </summary>
    public sealed class CCPErrorArgs : EventArgs
    {
        public readonly CmdResult ErrorCode;
        public readonly CommandCode Command;

        internal CCPErrorArgs(CmdResult errorCode, CommandCode code) : base()
        {
            ErrorCode = errorCode;
            Command = code;
        }
    }

    /// <summary>
    /// Passed to CCPEventReceived subscribers; ErrorCode holds byte 1 of the event frame.
    /// </summary>
    public sealed class CCPEventArgs : EventArgs
    {
        public readonly CmdResult ErrorCode;

        internal CCPEventArgs(CmdResult errorCode) : base()
        {
            ErrorCode = errorCode;
        }
    }

    #endregion
}
