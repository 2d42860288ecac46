/*
 * Acts as an XCP master for one slave, reached over UDP, TCP or USB, with a CAN-only helper for
 * finding slave identifiers. Responses to a fixed set of query commands are cached in _respBuffer,
 * and the read-only properties and the post-connect checks read from that cache.
 * setConnectionState runs the default query sequence when a link comes up, trims the A2L DAQ/event
 * map to the slave's limits, and clears the cache when the link goes down. readSync and
 * writeSync_i split memory transfers into CTO-sized commands; the programSync overloads wrap
 * writeSync_i between PROGRAM_START and PROGRAM_RESET. configureMeasurements builds DAQ lists,
 * startMeasurements sends them to the slave and starts them, and onDAQFrameReceived decodes the
 * incoming DTOs on the comm thread under the DAQs lock.
 */
using bravelia.ASAP2;
using bravelia.ASAP2.XCP;
using bravelia.ASAP2.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using bravelia.Helpers;
using bravelia.Comm.CAN;
using System.Net;
using bravelia.Logging;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// Extends XCPMasterBase with the XCP-specific connect sequence, block transfers, flash
    /// programming, page handling and DAQ setup.
    /// </summary>
    public class XCPMaster : XCPMasterBase
    {
        static readonly ILog LOG = LogManager.GetLogger(typeof(XCPMaster));

        /// <summary>
        /// ASCII bytes of "XCP". getSlaveIDs sends them as the GET_SLAVE_ID parameters and matches
        /// them, or their bitwise inverse, in the replies.
        /// </summary>
        static readonly byte[] SlaveIDMagic = Encoding.ASCII.GetBytes("XCP");

        /// <summary>
        /// Declared with new, so these events hide the base events of the same name. Code that
        /// holds the object as XCPMasterBase subscribes to the base events instead, and this class
        /// raises only its own.
        /// </summary>
        new public event EventHandler<XCPEventArgs> XCPEventReceived;
        new public event EventHandler<XCPServiceRequestArgs> XCPServiceRequestReceived;
        new public event EventHandler<XCPErrorArgs> XCPErrorReceived;

        /// <summary>
        /// Serializes connection-state changes and the multi-command sequences in readSync,
        /// writeSync_i, getID and getChecksum, so their SET_MTA/UPLOAD/DOWNLOAD chains do not
        /// interleave. Monitor locks are re-entrant, so getID can call readSync while it holds this
        /// lock.
        /// </summary>
        readonly object _accessConnect = new object();
        /// <summary>
        /// Read by onDAQFrameReceived on the comm thread and written by start/stopMeasurements on
        /// other threads, hence volatile.
        /// </summary>
        volatile bool _isDAQRunning;

        /// <summary>
        /// Set by configureMeasurements. While it is true, startMeasurements sends the whole DAQ
        /// layout to the slave again, then clears it after a successful setup.
        /// </summary>
        bool _paramChanged = false;
        /// <summary>
        /// _odtData is the size of the ODT identification field. _commonDTO adds the timestamp
        /// size, because only the first ODT of a list carries a timestamp. For example, a 2-byte ID
        /// field and a 4-byte timestamp give 6 and 2.
        /// </summary>
        int _commonDTO = 0, _odtData = 0;
        /// <summary>
        /// Keyed by command code. Only the commands listed in setLastResponse are stored, each
        /// entry replacing the previous one, and the whole cache is cleared when the connection
        /// drops.
        /// </summary>
        Dictionary<CommandCode, RespBase> _respBuffer = new Dictionary<CommandCode, RespBase>();

        A2LXCP_PROTOCOL_LAYER _protocolLayer;
        A2LXCP_DAQ _daq;
        A2LXCP_TIMESTAMP_SUPPORTED _supportedTimestamp;
        /// <summary>
        /// A private copy of the A2L DAQ/event map. enforceDAQAndEvents may remove entries from it
        /// after connect without touching the A2L model.
        /// </summary>
        SortedDictionary<ushort, DAQAndEvt> _mapDAQAndEvt;

        public bool IsDAQRunning => _isDAQRunning;
        public RespConnect ConnectResponse => recentResponse<RespConnect>(CommandCode.Connect);
        public RespGetStatus StatusResponse => recentResponse<RespGetStatus>(CommandCode.GetStatus);
        public RespGetCommModeInfo CommModeInfoResponse => recentResponse<RespGetCommModeInfo>(CommandCode.GetCommModeInfo);
        public RespGetPAGProcessorInfo PAGProcInfo => recentResponse<RespGetPAGProcessorInfo>(CommandCode.GetPAGProcessorInfo);
        public RespGetDAQProcessorInfo DAQProcInfo => recentResponse<RespGetDAQProcessorInfo>(CommandCode.GetDAQProcessorInfo);
        public RespGetDAQResolutionInfo DAQResolutionInfo => recentResponse<RespGetDAQResolutionInfo>(CommandCode.GetDAQResolutionInfo);
        public RespGetPGMProcessorInfo PGMProcInfo => recentResponse<RespGetPGMProcessorInfo>(CommandCode.GetPGMProcessorInfo);

        /// <summary>
        /// Falls back to RAM when no GET_CAL_PAGE answer is cached, for example before connect or
        /// right after setPage has discarded it.
        /// </summary>
        public override ECUPage ActivePage
        {
            get
            {
                var response = recentResponse<RespGetCALPage>(CommandCode.GetCalPage);
                return response == null ? ECUPage.RAM : (ECUPage)response.PageNo;
            }
        }
        public uint DAQClock { get; private set; }
        public BYTEORDER_TYPE ByteOrder
        {
            get
            {
                var response = ConnectResponse;
                // A set BYTEORDER bit means Motorola byte order. NotSet is reported until connected.
                return response == null ? BYTEORDER_TYPE.NotSet : ((response.CommModeBasic & CommModeBasic.BYTEORDER) > 0 ? BYTEORDER_TYPE.BIG_ENDIAN : BYTEORDER_TYPE.LITTLE_ENDIAN);
            }
        }

        /// <summary>
        /// The high byte of the connect response's version word is the major part and the low byte
        /// the minor part, so 0x0104 gives "1.4".
        /// </summary>
        public string Version
        {
            get
            {
                var response = ConnectResponse;
                return response == null ? string.Empty : string.Format("{0}.{1}", response.Version >> 8, response.Version & 0xFF);
            }
        }
        /// <summary>
        /// The DWORD bit is tested first, so if it is set the result is "DWORD" whatever the other
        /// granularity bit says. With neither bit set the result is "BYTE".
        /// </summary>
        public string StrAddressGranularity
        {
            get
            {
                var response = ConnectResponse;
                return response == null ? string.Empty : ((response.CommModeBasic & CommModeBasic.ADDRESS_GRANULARITY_DWORD) > 0 ? "DWORD" : ((response.CommModeBasic & CommModeBasic.ADDRESS_GRANULARITY) > 0 ? "WORD" : "BYTE"));
            }
        }
        /// <summary>
        /// True only while a connect response is cached and it advertises the CALIBRATE resource.
        /// </summary>
        public override bool CanWrite
        {
            get
            {
                var response = ConnectResponse;
                return response == null ? false : (response.Resource & ResourceType.CALIBRATE) > 0;
            }
        }

        public SortedDictionary<ushort, DAQAndEvt> DAQAndEvtMap => _mapDAQAndEvt;
        /// <summary>
        /// When true, setConnectionState skips the whole post-connect query and unlock sequence.
        /// </summary>
        public bool PreventDefaultRequests { get; set; }


        /// <summary>
        /// Returns null when nothing is cached for the command. The direct cast assumes that the
        /// stored response type matches the requested one.
        /// </summary>
        RESP recentResponse<RESP>(CommandCode e) where RESP : RespBase
        {
            RespBase o;
            lock (_respBuffer)
                return _respBuffer.TryGetValue(e, out o) ? (RESP)o : null;
        }

        /// <summary>
        /// Network constructor. init runs first, then a UDP or TCP transport is attached to the
        /// endpoint built from the base class's Address and Port. Other types attach no transport
        /// here. The instance is then registered with CommKernel.
        /// </summary>
        public XCPMaster(ConnectBehaviourType connectBehavior, XCPType type, string remoteAddress, int remotePort, A2LXCP_PROTOCOL_LAYER protocolLayer, 
                            A2LXCP_DAQ daq, EventHandler onConnectionStateChanged = null, EventHandler<XCPEventArgs> onXCPEventReceived = null,
                            EventHandler<XCPServiceRequestArgs> onXCPServiceRequestReceived = null, EventHandler<XCPErrorArgs> onXCPErrorReceived = null)
            : base(connectBehavior, type, remoteAddress, remotePort, protocolLayer)
        {
            init(protocolLayer, daq, onConnectionStateChanged, onXCPEventReceived, onXCPServiceRequestReceived, onXCPErrorReceived);
            var e = new IPEndPoint(Address, Port);
            switch (type)
            {
                case XCPType.UDP:
                    ChangeTransportLayer(new XCPOnUDP(this, e));
                    break;
                case XCPType.TCP:
                    ChangeTransportLayer(new XCPOnTCPIP(this, e));
                    break;
            }
            CommKernel.RegisterClient(this);
        }

        /// <summary>
        /// USB constructor. It follows the same order as the network one, but always attaches a USB
        /// transport.
        /// </summary>
        public XCPMaster(ConnectBehaviourType connectBehavior, A2LXCP_ON_USB xcpUSB, A2LXCP_PROTOCOL_LAYER protocolLayer,
                            A2LXCP_DAQ daq, EventHandler onConnectionStateChanged = null, EventHandler<XCPEventArgs> onXCPEventReceived = null,
                            EventHandler<XCPServiceRequestArgs> onXCPServiceRequestReceived = null, EventHandler<XCPErrorArgs> onXCPErrorReceived = null)
            : base(connectBehavior, xcpUSB, protocolLayer)
        {
            init(protocolLayer, daq, onConnectionStateChanged, onXCPEventReceived, onXCPServiceRequestReceived, onXCPErrorReceived);
            ChangeTransportLayer(new XCPOnUSB(this, xcpUSB));
            CommKernel.RegisterClient(this);
        }

        /// <summary>
        /// Shared constructor setup: creates the XCP DAQ dictionary, copies the map and subscribes
        /// the optional handlers. It then derives the DTO header sizes, falling back to zero when
        /// no DAQ description is given.
        /// </summary>
        void init(A2LXCP_PROTOCOL_LAYER protocolLayer, A2LXCP_DAQ daq, EventHandler onConnectionStateChanged, EventHandler<XCPEventArgs> onXCPEventReceived,
            EventHandler<XCPServiceRequestArgs> onXCPServiceRequestReceived, EventHandler<XCPErrorArgs> onXCPErrorReceived)
        {
            DAQs = new DAQDictXCP();
            _protocolLayer = protocolLayer;
            _daq = daq;
            _mapDAQAndEvt = _daq == null ? new SortedDictionary<ushort, DAQAndEvt>() : new SortedDictionary<ushort, DAQAndEvt>(_daq.DAQAndEvtMap);
            if (onConnectionStateChanged != null)
                ConnectionStateChanged += onConnectionStateChanged;
            if (onXCPEventReceived != null)
                XCPEventReceived += onXCPEventReceived;
            if (onXCPServiceRequestReceived != null)
                XCPServiceRequestReceived += onXCPServiceRequestReceived;
            if (onXCPErrorReceived != null)
                XCPErrorReceived += onXCPErrorReceived;

            // Both offsets start at the ID field size.
            _commonDTO = _odtData = _daq?.getIDFieldSize() ?? 0;
            _supportedTimestamp = _daq?.getNode<A2LXCP_TIMESTAMP_SUPPORTED>();
            // Without a TIMESTAMP_SUPPORTED node, the first ODT has the same header size as the
            // others.
            if (_supportedTimestamp == null)
                return;
            _commonDTO += (int)_supportedTimestamp.Size;
        }

        /// <summary>
        /// Master block mode is used only when the settings do not forbid it, the given CTO size is
        /// below 0xFF, and the A2L protocol layer declares MASTER_BLOCK_MODE. The CTO argument is
        /// either the normal MaxCTO or the one from PROGRAM_START.
        /// </summary>
        bool isMasterBlockMode(byte cro)
        {
            return !Settings.Default.XCPPreventBlockMode && cro < 0xFF && _protocolLayer != null && (_protocolLayer.CommModesSupported.CommMode & CommModeBasic.MASTER_BLOCK_MODE) > 0;
        }

        /// <summary>
        /// Same rule as isMasterBlockMode, using the session MaxCTO and the SLAVE_BLOCK_MODE flag.
        /// </summary>
        public bool isSlaveBlockMode()
        {
            return !Settings.Default.XCPPreventBlockMode && MaxCTO < 0xFF && _protocolLayer != null && (_protocolLayer.CommModesSupported.CommMode & CommModeBasic.SLAVE_BLOCK_MODE) > 0;
        }

        /// <summary>
        /// With RespectOptionalCmds off, every optional command is allowed. Otherwise the command
        /// name must appear in the A2L optional command list.
        /// </summary>
        public bool isAllowedRequest(string cmd)
        {
            if (!Settings.Default.RespectOptionalCmds)
                return true;
            return _protocolLayer.OptionalCmds.Contains(cmd);
        }

        #region GUI_events
        // incoming frames are received from within comm thread -> do NOT use Form.Invoke() or ShowDialog() or Application.DoEvents()
        public override void onEventReceived(XCPFrame xcpFrame)
        {
            base.onEventReceived(xcpFrame);
            // Frames that cannot be read as an event are dropped without raising anything.
            if (!xcpFrame.Data.convertToReference(out EventBase response))
                return;

            // A TimeSync event carries the slave's clock. It is byte-swapped when the slave's
            // order differs from the host's and then stored in DAQClock. Every event is still
            // forwarded to subscribers afterwards.
            if (response.EventCode == EventCodes.TimeSync)
            {
                if (!xcpFrame.Data.convertToReference(out EventTimeSync daqClk))
                    return;
                if (ChangeEndianess)
                    daqClk.changeEndianness();
                DAQClock = daqClk.Timestamp;
            }
            XCPEventReceived?.Invoke(this, new XCPEventArgs(response));
        }

        // incoming frames are received from within comm thread -> do NOT use Form.Invoke() or ShowDialog() or Application.DoEvents()
        public override void onErrorReceived(CmdResult result, CommandCode code)
        {
            // Errors are reported to subscribers after the base class has handled them.
            base.onErrorReceived(result, code);
            XCPErrorReceived?.Invoke(this, new XCPErrorArgs(result, code));
        }

        // incoming frames are received from within comm thread -> do NOT use Form.Invoke() or ShowDialog() or Application.DoEvents()
        public override void onServiceReceived(XCPFrame xcpFrame)
        {
            base.onServiceReceived(xcpFrame);
            // Service-request frames that cannot be read as RespService are ignored.
            if (!xcpFrame.Data.convertToReference(out RespService response))
                return;

            XCPServiceRequestReceived?.Invoke(this, new XCPServiceRequestArgs(response));
        }
        #endregion

        /// <summary>
        /// Running DAQ lists are stopped in synchronized mode and their buffered values cleared
        /// before the base disconnect. The DAQ configuration itself is kept.
        /// </summary>
        public override bool Disconnect(int useTimeout = -1)
        {
            stopMeasurements(true);
            lock (DAQs)
                DAQs.clearData();
            return base.Disconnect(useTimeout);
        }

        /// <summary>
        /// Subscribers are dropped first so that nothing is raised during teardown. The DAQ lists
        /// are then removed entirely, unlike Disconnect, which only clears their data.
        /// </summary>
        public override void Dispose()
        {
            XCPEventReceived = null;
            XCPServiceRequestReceived = null;
            XCPErrorReceived = null;
            lock (DAQs)
                DAQs.Clear();
            base.Dispose();
        }

        #region handling GetStatus  
        /// <summary>
        /// Caches only the listed query responses. Synch, Disconnect and all other commands pass
        /// through to the base without changing the cache.
        /// </summary>
        internal sealed override void setLastResponse(CommandCode cmdCode, RespBase response)
        {
            base.setLastResponse(cmdCode, response);
            switch (cmdCode)
            {
                case CommandCode.Connect:
                case CommandCode.GetStatus:
                case CommandCode.GetCommModeInfo:
                case CommandCode.GetCalPage:
                case CommandCode.GetPAGProcessorInfo:
                case CommandCode.GetDAQProcessorInfo:
                case CommandCode.GetDAQResolutionInfo:
                case CommandCode.GetPGMProcessorInfo:
                    lock (_respBuffer)
                        _respBuffer[cmdCode] = response;
                    break;
                case CommandCode.Synch:
                case CommandCode.Disconnect:
                    break;
            }
        }
        #endregion


        /// <summary>
        /// Trims the map to the slave's reported limits. A limit of zero leaves it untouched. The
        /// last key of the SortedDictionary is the highest, so with MaxDAQ 2 and keys 0, 1, 3, 5,
        /// first 5 and then 3 are removed.
        /// </summary>
        void enforceDAQAndEvents(RespGetDAQProcessorInfo processorInfo)
        {
            if (processorInfo.MaxDAQ > 0)
                while (_mapDAQAndEvt.Count > processorInfo.MaxDAQ)
                    _mapDAQAndEvt.Remove(_mapDAQAndEvt.Last().Key);

            if (processorInfo.MaxEventChannel > 0)
                foreach (var e in _mapDAQAndEvt.ToList())
                    if (e.Value.Evt.Id >= processorInfo.MaxEventChannel)
                        _mapDAQAndEvt.Remove(e.Key);
        }

        #region connect
        /// <summary>
        /// Runs under _accessConnect and acts only when the slave connection state differs from the
        /// previous Connected value. On a new connection GET_STATUS must succeed; otherwise the
        /// connection is treated as failed. The finally block commits Connected, clears the
        /// response cache on loss and raises ConnectionStateChanged only when the committed value
        /// actually changed.
        /// </summary>
        public override void setConnectionState<RESP>(RESP respConnect)
        {
            lock (_accessConnect)
            {
                var oldConnected = Connected;
                var response = respConnect as RespConnect;
                base.setConnectionState(response);
                var isConnected = SlaveConnected;
                if (isConnected == oldConnected)
                    return;

                try
                {
                    if (isConnected && !PreventDefaultRequests)
                    {
                        RespGetStatus status;
                        if (CmdResult.OK == GetStatus(out status))
                        {
                            RespGetCommModeInfo commModebasic;
                            // GET_COMM_MODE_INFO is sent only if the connect response sets
                            // OPTIONAL_COMM_MODE. Its answer supplies the MinST used by
                            // writeSync_i.
                            if ((response.CommModeBasic & CommModeBasic.OPTIONAL_COMM_MODE) > 0)
                                GetCommModeInfo(out commModebasic);
                            // Unlocking is tried only when GET_SEED is allowed, some resource is
                            // protected and a seed-and-key library is loaded.
                            if (isAllowedRequest("GET_SEED") && status.ResourceProtectionState != 0 && mSeedAndKeyDLL != null)
                                unlockECU(mSeedAndKeyDLL);

                            // some slave implementations reset the protection state after returning it -> store them first
                            status = StatusResponse;
                            RespGetCALPage getCalPage;
                            // The calibration page is queried only when SET_CAL_PAGE is allowed
                            // and CALIBRATE is offered. PAG processor info is requested only after
                            // GET_CAL_PAGE succeeded; copyPage2Page reads its FREEZE flag.
                            if (isAllowedRequest("SET_CAL_PAGE") && (response.Resource & ResourceType.CALIBRATE) > 0)
                                if (CmdResult.OK == GetCalPage(CalPageMode.XCP, 0, out getCalPage))
                                    if (isAllowedRequest("GET_PAG_PROCESSOR_INFO"))
                                    {
                                        RespGetPAGProcessorInfo processorInfo;
                                        GetPAGProcessorInfo(out processorInfo);
                                    }
                            // PGM processor info is queried only when PROGRAM is offered and the
                            // command is allowed.
                            if (isAllowedRequest("GET_PGM_PROCESSOR_INFO") && (response.Resource & ResourceType.PROGRAM) > 0)
                            { 
                                RespGetPGMProcessorInfo processorInfo;
                                GetPGMProcessorInfo(out processorInfo);
                            }
                            // For DAQ, the resolution info and then the processor info are
                            // queried. A successful processor info trims the DAQ/event map to the
                            // slave's limits.
                            if ((response.Resource & ResourceType.DAQ) > 0)
                            { 
                                if (isAllowedRequest("GET_DAQ_RESOLUTION_INFO"))
                                {
                                    RespGetDAQResolutionInfo resInfo;
                                    GetDAQResolutionInfo(out resInfo);
                                }
                                RespGetDAQProcessorInfo processorInfo;
                                if (isAllowedRequest("GET_DAQ_PROCESSOR_INFO"))
                                    if (CmdResult.OK == GetDAQProcessorInfo(out processorInfo))
                                        enforceDAQAndEvents(processorInfo);
                            }
                            
                            // This early return still runs the finally block, so the connection is
                            // committed even though nothing more is requested.
                            if ((response.Resource & ResourceType.STIM) > 0 && (status.ResourceProtectionState & ResourceType.STIM) == 0)//  DAQ and/or STIM are mutual exclusive
                                return;
                        }
                        else
                            isConnected = false;
                    }
                }
                finally
                {
                    // Computed before Connected is overwritten, so the event fires only on a real
                    // transition.
                    var rise = Connected != isConnected;
                    Connected = isConnected;
                    // Clearing the cache makes the response-backed properties report their
                    // not-connected defaults.
                    if (!Connected)
                        lock (_respBuffer)
                            _respBuffer.Clear();
                    if (rise)
                        RaiseConnectionStateChanged();
                }
            }
        }
        #endregion

        #region up/download
        // if progressHandler is NULL handle aborting by closing SyncForm
        public override bool readSync(int len, byte addressExtension, uint address, out byte[] data, EventHandler<ProgressArgs> progressHandler = null)
        {
            // The address is first mapped through the module parameters. The value 0xFFFFFFFF
            // means the current MTA is kept and SET_MTA is skipped; getID relies on this.
            // SHORT_UPLOAD is used when the data fits in one response, which is MaxCTO minus the
            // PID byte: with MaxCTO 8, up to 7 bytes.
            data = null;
            if (!SlaveConnected)
                return false;

            lock (_accessConnect)
            {
                try
                {
                    address = mapAddress(address);
                    var maxDataPerBlock = MaxCTO - 1;
                    CmdResult result = CmdResult.OK;
                    // detect if verification alone or by using SetMTA + Upload
                    if (address != 0xFFFFFFFF && len <= maxDataPerBlock && isAllowedRequest("SHORT_UPLOAD"))
                        result = ShortUpload((byte)len, addressExtension, address, out data);
                    else
                    {
                        if (address != 0xFFFFFFFF)
                            if (CmdResult.OK != SetMTA(addressExtension, address))
                                return false;

                        // In slave block mode one UPLOAD may request up to 255 bytes, and the
                        // slave answers them in several frames.
                        if (isSlaveBlockMode())
                            maxDataPerBlock = 0xFF;

                        //blocked send data            
                        int dataToPgm = Math.Max(1, len / 1024), reqData = 0;
                        var d = new List<byte>();
                        while (reqData < len)
                        {
                            var reqBytes = Math.Min(len - reqData, maxDataPerBlock);
                            // The request size fits the byte cast because it never exceeds
                            // maxDataPerBlock, which is at most 0xFF.
                            if ((result = Upload((byte)reqBytes, out data)) != CmdResult.OK)
                                break;
                            d.AddRange(data);
                            reqData += reqBytes;

                            if (progressHandler != null && reqData > dataToPgm)
                            {
                                var progressArgs = new ProgressArgs((int)(reqData * 100.0 / len));
                                progressHandler(this, progressArgs);
                                // On cancel the bytes read so far are returned in data, but the
                                // result is false.
                                if (progressArgs.Cancel)
                                {
                                    data = d.ToArray();
                                    return false;
                                }
                                dataToPgm += Math.Max(1, len / 1024);
                            }
                        }
                        data = d.ToArray();
                    }
                    return result == CmdResult.OK;
                }
                catch
                {
                    return false;
                }
                finally
                {
                    // A final 100 % progress is reported whenever a handler was given, even after
                    // cancel or failure.
                    if (progressHandler != null) progressHandler(this, new ProgressArgs(100));
                }
            }
        }

        /// <summary>
        /// Shared by writeSync (programInfo null, DOWNLOAD family and session MaxCTO) and
        /// programSync (PROGRAM family, with the block limits returned by PROGRAM_START).
        /// </summary>
        bool writeSync_i(byte addressExtension, uint address, byte[] data, RespProgramStart programInfo, EventHandler<ProgressArgs> progressHandler)
        {
            if (!SlaveConnected)
                return false;

            lock (_accessConnect)
            {
                var result = CmdResult.OK;
                address = mapAddress(address);
                //write from variables memory
                try
                {
                    // SHORT_DOWNLOAD is used only outside programming, with an explicit address
                    // and with data that fits after the eight-byte command header within MaxCTO.
                    if (programInfo == null && address != 0xFFFFFFFF && data.Length < MaxCTO - 8 && isAllowedRequest("SHORT_DOWNLOAD"))
                        result = ShortDownload(data, addressExtension, address);
                    else
                    {
                        // detect program flash direct programming (otherwise PROGRAM_START must be executed before)
                        if (address != 0xFFFFFFFF)
                            if (CmdResult.OK != (result = SetMTA(addressExtension, address)))
                                return false;
                        //blocks programming
                        int maxDataPerBlock = (programInfo != null ? programInfo.MaxCTO : (int)MaxCTO) - 2;
                        // The minimum separation time comes from PROGRAM_START when programming,
                        // otherwise from the cached comm-mode info, or 0 if none is cached.
                        int maxBytesToPgm = maxDataPerBlock, minSendDelayUSec = programInfo != null ? programInfo.MinST : (CommModeInfoResponse?.MinST ?? 0);
                        var opCode = programInfo != null ? CommandCode.Program : CommandCode.Download;
                        var isMasterBlockMode_i = isMasterBlockMode(programInfo != null ? programInfo.MaxCTO : MaxCTO);
                        //NOTE: "DownloadMax"/"ProgramMax" can not used in master block mode mode
                        var isDownloadMax = !isMasterBlockMode_i && data.Length > maxDataPerBlock && (programInfo != null ? isAllowedRequest("PROGRAM_MAX") : isAllowedRequest("DOWNLOAD_MAX"));
                        if (isDownloadMax)
                        {
                            maxBytesToPgm = maxDataPerBlock += 1;
                            opCode = programInfo != null ? CommandCode.ProgramMax : CommandCode.DownloadMax;
                        }
                        if (isMasterBlockMode_i)
                            maxBytesToPgm = (byte)Math.Min(0xFF, Math.Max(1, (int)(programInfo != null ? programInfo.MaxBS : _protocolLayer.CommModesSupported.MaxBS)) * maxDataPerBlock);

                        // remainingBytes counts what is left of the current sequence, not of the
                        // whole buffer.
                        int remainingBytes = Math.Min(data.Length, maxBytesToPgm);
                        int dataToPgm = Math.Max(1, data.Length / 100), position = 0;
                        while (position < data.Length)
                        {
                            // Example with 30 bytes, a 24-byte sequence and 6-byte frames: a
                            // Download of 6 and three DownloadNext of 6 finish the first sequence,
                            // then a new Download covers the last 6.
                            var curBytesToPgm = Math.Min(remainingBytes, maxDataPerBlock);
                            var buffer = new byte[curBytesToPgm];
                            Buffer.BlockCopy(data, position, buffer, 0, curBytesToPgm);
                            // MinST counts in steps of 100 microseconds, so a value of 3 blocks
                            // for 300 µs before a follow-up frame.
                            if (minSendDelayUSec > 0 && opCode == CommandCode.ProgramNext || opCode == CommandCode.DownloadNext)
                                TimeBase.BlockForMicroSecs(minSendDelayUSec * 100);

                            // The count sent is what remains of the sequence. The last argument is
                            // -1 only on the frame that ends the sequence and 0 otherwise.
                            if (CmdResult.OK != (result = WriteBytes(opCode, buffer, (byte)remainingBytes, remainingBytes <= curBytesToPgm ? -1 : 0))) break;
                            position += curBytesToPgm; remainingBytes -= curBytesToPgm;
                            // When a sequence ends, the next one is sized from the unsent rest. A
                            // MAX opcode is chosen again only if at least one full frame remains.
                            if (remainingBytes <= 0)
                            {
                                remainingBytes = Math.Min(data.Length - position, maxBytesToPgm);
                                var isLastMsgDownloadMax = isDownloadMax && !(data.Length - position < maxDataPerBlock);
                                opCode = programInfo != null ? (isLastMsgDownloadMax ? CommandCode.ProgramMax : CommandCode.Program) : (isLastMsgDownloadMax ? CommandCode.DownloadMax : CommandCode.Download);
                            }
                            else
                                opCode = programInfo != null ? CommandCode.ProgramNext : CommandCode.DownloadNext;

                            // With a handler, progress is reported about every 1 % of the data,
                            // and cancelling stops before any further frame is sent.
                            if (progressHandler != null && position > dataToPgm)
                            {
                                var progressArgs = new ProgressArgs((int)(position * 100.0 / data.Length));
                                progressHandler(this, progressArgs);
                                if (progressArgs.Cancel)
                                    return false;
                                dataToPgm += Math.Max(1, data.Length / 100);
                            }
                        }
                    }
                    return result == CmdResult.OK;
                }
                catch
                {
                    return false;
                }
                finally
                {
                    if (progressHandler != null) progressHandler(this, new ProgressArgs(100));
                }
            }
        }

        // if progressHandler is NULL handle aborting by closing SyncForm
        public override bool writeSync(byte addressExtension, uint address, byte[] data, EventHandler<ProgressArgs> progressHandler = null)
        {
            return writeSync_i(addressExtension, address, data, null, progressHandler);
        }

        /// <summary>
        /// Flashes several segments in one PROGRAM session. A non-normal connect mode first forces
        /// a fresh connect in that mode, then GET_STATUS and a PROGRAM unlock if a seed-and-key
        /// library exists. Each segment is optionally cleared and then written. Verification runs
        /// only when requested, and PROGRAM_RESET ends the session, with its result not checked.
        /// </summary>
        public bool programSync(byte addressExtension, MemorySegmentList segments, EventHandler<ProgressArgs> progressHandler = null, 
            ConnectMode connectMode = ConnectMode.Normal, XCPPrgParams modes = null)
        {
            CmdResult result;
            if (connectMode != ConnectMode.Normal)
            {
                if (Connected)
                    Disconnect();
                ConnectBehaviour = ConnectBehaviourType.Manual;
                if (CmdResult.OK != Connect(connectMode, out RespConnect response))
                    return false;

                if (CmdResult.OK != GetStatus(out RespGetStatus status))
                    return false;

                if (mSeedAndKeyDLL != null)
                    if (CmdResult.OK != unlockECU(status, mSeedAndKeyDLL, ResourceType.PROGRAM))
                        return false;
            }
            if (CmdResult.OK != (result = ProgramStart(out RespProgramStart res)))
                return false;

            foreach (var seg in segments)
            {
                if (!isAllowedRequest("SET_MTA") || (isMasterBlockMode(res.MaxCTO) && (!isMasterBlockMode(res.MaxCTO) || !isAllowedRequest("PROGRAM_NEXT"))))
                    return false;

                // PROGRAM_CLEAR is sent only when program parameters are given, using the segment
                // size as the range.
                if (modes != null)
                     if (CmdResult.OK != ProgramClear(modes.ClearMode, (uint)seg.Size))
                        return false;

                // Takes the segment's bytes over its own address range.
                var segData = seg.getDataBytes(seg.Address, (uint)seg.Size);
                if (!writeSync_i(addressExtension, (uint)seg.Address, segData, res, progressHandler))
                    return false;
            }
            // TEST: verify flash        
            if (modes != null)
                if ((modes != null ? modes.VerifyMode != ProgramVerifyMode.None : false) && isAllowedRequest("PROGRAM_VERIFY"))
                    if (CmdResult.OK != ProgramVerify(modes.VerifyMode, modes.VerifyType, modes.VerifyValue))
                        return false;
            ProgramReset();
            return true;
        }

        /// <summary>
        /// Single-buffer variant without reconnection. PROGRAM_RESET is sent only when writing and
        /// any requested verification succeeded; otherwise the session is left open and false is
        /// returned.
        /// </summary>
        public override bool programSync(byte addressExtension, uint address, byte[] data, EventHandler<ProgressArgs> progressHandler = null, XCPPrgParams modes = null)
        {
            CmdResult result;
            if (CmdResult.OK == (result = ProgramStart(out RespProgramStart res)))
            {
                if (!isAllowedRequest("SET_MTA") || (isMasterBlockMode(res.MaxCTO) && (!isMasterBlockMode(res.MaxCTO) || !isAllowedRequest("PROGRAM_NEXT"))))
                    return false;
                if (modes == null || CmdResult.OK == (result = ProgramClear(modes.ClearMode, (uint)data.Length)))
                {
                    result = writeSync_i(addressExtension, address, data, res, progressHandler) ? CmdResult.OK : CmdResult.ERR_GENERIC;
                    if (result == CmdResult.OK)
                    {
                        // TEST: verify flash
                        if (modes != null && modes.VerifyMode != ProgramVerifyMode.None && isAllowedRequest("PROGRAM_VERIFY"))
                            result = ProgramVerify(modes.VerifyMode, modes.VerifyType, modes.VerifyValue);
                    }
                    if (result == CmdResult.OK)
                        ProgramReset();
                }
            }
            return result == CmdResult.OK;
        }

        /// <summary>
        /// Sets the MTA, then sends MODIFY_BITS with the given shift and masks. Both commands must
        /// be allowed.
        /// </summary>
        public bool modifyBits(byte addressExtension, uint address, byte s, ushort ma, ushort mx)
        {
            CmdResult result;
            if (!isAllowedRequest("SET_MTA") || !isAllowedRequest("MODIFY_BITS"))
                return false;
            if (CmdResult.OK != (result = SetMTA(addressExtension, address)))
                return false;
            if (CmdResult.OK != (result = ModifyBits(s, ma, mx)))
                return false;
            return true;
        }

        /// <summary>
        /// Sends GET_ID. If the TRANSFER_MODE bit is clear, the identification is not inside the
        /// response and is uploaded from the MTA the slave has set, using the keep-MTA address
        /// value. The nested lock in readSync is re-entered by the same thread.
        /// </summary>
        public bool getID(GetIDType idType, out byte[] data)
        {
            data = null;
            if (!isAllowedRequest("GET_ID"))
                return false;

            lock (_accessConnect)
            {
                CmdResult result;
                RespGetID resp;
                if (CmdResult.OK != (result = GetID(idType, out resp, out data)))
                    return false;

                if ((resp.Mode & GetIDRespType.TRANSFER_MODE) == 0)
                    return readSync((int)resp.Length, 0, 0xFFFFFFFF, out data);

                return result == CmdResult.OK;
            }
        }
        #endregion

        #region helper

        /// <summary>
        /// Maps the address through the owning module's parameters. It returns the address
        /// unchanged when there is no module or no parameter block.
        /// </summary>
        public override uint mapAddress(uint address)
        {
            var mod = _protocolLayer.getParent<A2LMODULE>();
            return mod?.RefModPar?.mapAddress(address) ?? address;
        }

        /// <summary>
        /// Unlocks one resource. It returns OK at once when that resource is not protected and
        /// ERR_TIMEOUT when not connected. After the key has been sent, the returned protection
        /// state must show the resource free; otherwise ERR_ACCESS_LOCKED is returned.
        /// </summary>
        public CmdResult unlockECU(RespGetStatus status, NativeSKDLL seedAndKeyDLL, ResourceType resource)
        {
            if (!SlaveConnected)
                return CmdResult.ERR_TIMEOUT;

            if ((status.ResourceProtectionState & resource) == 0)
                return CmdResult.OK;

            // supports SEED_AND_KEY_EXTERNAL_FUNCTION? --> query Seed first
            CmdResult result;
            RespGetSeed resp;
            byte[] part1;
            // A seed length of zero ends the method with the current, successful result and sends
            // no key.
            if (CmdResult.OK != (result = GetSeed(SeedModeType.FirstPart, resource, out resp, out part1)) || resp.Length == 0)
                return result;

            // the seed can span multiple frames
            var seed = new List<byte>(part1);
            // The first reply holds at most MaxCTO minus 2 seed bytes, after the PID and the
            // length byte. With MaxCTO 8 and a 10-byte seed, 6 bytes arrive first and the rest
            // comes through RemainingPart requests.
            if (resp.Length > MaxCTO - 2)
            {
                byte[] part2;
                do
                {
                    // Each RemainingPart reply reports the seed bytes still outstanding. The loop
                    // ends once a reply delivers all of them.
                    if (CmdResult.OK != (result = GetSeed(SeedModeType.RemainingPart, resource, out resp, out part2)))
                        return result;
                    seed.AddRange(part2);
                }
                while (part2.Length < resp.Length);
            }

            // Any result from the key library other than OK becomes ERR_GENERIC, and no UNLOCK is
            // sent.
            if (seedAndKeyDLL.ComputeKeyFromSeed((byte)resource, seed.ToArray(), out byte[] key) != NativeSKDLL.ResultSk.OK)
                return CmdResult.ERR_GENERIC;

            RespUnlock respUnlock = null;
            int count = 0;
            // Unlock advances count by the key bytes it sent, so long keys take several UNLOCK
            // commands.
            while (count != key.Length)
                if (CmdResult.OK != (result = Unlock(key, ref count, out respUnlock)))
                    return result;

            if ((respUnlock.ProtectionState & resource) != 0)
                return CmdResult.ERR_ACCESS_LOCKED;

            return CmdResult.OK;
        }

        /// <summary>
        /// Unlocks every resource that the cached GET_STATUS marks as protected, in the order
        /// CALIBRATE, DAQ, PROGRAM, STIM. It goes on after a failure and returns the last failing
        /// code. It needs a library offering ComputeKeyFromSeed and a cached status.
        /// </summary>
        public CmdResult unlockECU(NativeSKDLL seedAndKeyDLL)
        {
            if ((seedAndKeyDLL.Type & NativeSKDLL.SeedAndKeyExFunctionality.ComputeKeyFromSeed) == 0)
                return CmdResult.ERR_GENERIC;

            if (!SlaveConnected)
                return CmdResult.ERR_TIMEOUT;

            // Get the current status
            var status = StatusResponse;
            if (status == null)
                return CmdResult.ERR_PROTOCOL_FAILURE;

            var r = CmdResult.OK;
            var e = CmdResult.OK;
            // Any CAL/PAG Protection
            if ((status.ResourceProtectionState & ResourceType.CALIBRATE) > 0)
                e = unlockECU(status, seedAndKeyDLL, ResourceType.CALIBRATE);
            if (e != CmdResult.OK)
                r = e;
            // Any DAQ Protection
            if ((status.ResourceProtectionState & ResourceType.DAQ) > 0)
                e = unlockECU(status, seedAndKeyDLL, ResourceType.DAQ);
            if (e != CmdResult.OK)
                r = e;
            // Any PGM Protection
            if ((status.ResourceProtectionState & ResourceType.PROGRAM) > 0)
                e = unlockECU(status, seedAndKeyDLL, ResourceType.PROGRAM);
            if (e != CmdResult.OK)
                r = e;
            // STIM
            if ((status.ResourceProtectionState & ResourceType.STIM) > 0)
                e = unlockECU(status, seedAndKeyDLL, ResourceType.STIM);
            if (e != CmdResult.OK)
                r = e;

            // Resource was unlocked - get status and check if DAQ is allowed (conflicting resources)

            RespGetStatus getStatus;
            // A fresh GET_STATUS refreshes the state after unlocking. Its result does not change
            // the return value.
            GetStatus(out getStatus);

            return r;
        }

        /// <summary>
        /// Does nothing if the page is already active. The cached GET_CAL_PAGE answer is discarded
        /// first, so ActivePage reports RAM until the confirming GET_CAL_PAGE below replaces it.
        /// </summary>
        public override bool setPage(ECUPage page)
        {
            if (!SlaveConnected)
                return false;

            if (ActivePage == page)
                return true;

            // clear page status buffer
            lock (_respBuffer)
                _respBuffer.Remove(CommandCode.GetCalPage);

            CmdResult result;
            // Switches ECU and XCP access for all segments to the requested page number.
            if (CmdResult.OK != (result = SetCalPage(CalPageMode.ECU | CalPageMode.XCP | CalPageMode.ALL, 0, (byte)page)))
                return false;
            if (CmdResult.OK != (result = GetCalPage(CalPageMode.XCP, 0, out RespGetCALPage resp)))
                return false;
            return true;
        }

        /// <summary>
        /// Stores a calibration segment to non-volatile memory. It stops DAQ, freezes the segment,
        /// issues the store request and polls GET_STATUS every T1 milliseconds until the request
        /// bit clears or the timeout in milliseconds runs out. The segment is set back to normal
        /// mode only when the result is OK.
        /// </summary>
        public CmdResult freezePage(byte segment, uint timeout)
        {
            if (!SlaveConnected)
                return CmdResult.ERR_TIMEOUT;

            lock (this)
            {
                stopMeasurements(true);
                var result = CmdResult.OK;
                if (CmdResult.OK != (result = SetSegmentMode(SegmentMode.Freeze, segment)))
                    return result;

                try
                {
                    if (CmdResult.OK != (result = SetRequest(SetRequestMode.StoreCALRequest, 0)))
                        return result;

                    var startByteStamp = Environment.TickCount;
                    RespGetStatus status;
                    do
                    {
                        Thread.Sleep((int)_protocolLayer.Timings[XCP_TIMINGS.T1]);
                        // The elapsed time is the difference of two TickCount readings.
                        if (Environment.TickCount - startByteStamp > timeout)
                            return CmdResult.ERR_TIMEOUT;

                        if (CmdResult.OK != (result = GetStatus(out status)))
                            return result;
                    }
                    while ((status.SessionState & SessionState.StoreCALRequest) != 0);
                }
                finally
                {
                    if (result == CmdResult.OK)
                        SetSegmentMode(SegmentMode.None, segment);
                }
                return result;
            }
        }

        /// <summary>
        /// Copying to Flash uses freezePage on segment 0 with a 30-second timeout when the PAG info
        /// reports FREEZE, otherwise COPY_CAL_PAGE. Copying to RAM uses COPY_CAL_PAGE. Other
        /// targets and equal pages throw.
        /// </summary>
        public override bool copyPage2Page(ECUPage srcPage, ECUPage dstPage)
        {
            if (srcPage == dstPage)
                throw new ArgumentException("copy must be called with different pages");

            switch (dstPage)
            {
                case ECUPage.Flash:
                    if ((PAGProcInfo?.Properties & PAGProperties.FREEZE) > 0)
                        return CmdResult.OK == freezePage(0, 30000);
                    return CmdResult.OK == CopyCalPage(0, (byte)srcPage, 0, (byte)dstPage);
                case ECUPage.RAM:
                    return CmdResult.OK == CopyCalPage(0, (byte)srcPage, 0, (byte)dstPage);
                default:
                    throw new NotSupportedException(dstPage.ToString());
            }
        }
        /// <summary>
        /// Sets the MTA and builds the checksum over size bytes. On failure the result is false and
        /// checksum stays 0.
        /// </summary>
        public override bool getChecksum(byte addressExtension, uint address, uint size, out uint checksum)
        {
            lock (_accessConnect)
            {
                checksum = 0;
                if (CmdResult.OK != SetMTA(addressExtension, address))
                    return false;
                if (CmdResult.OK != BuildChecksum(size, out RespBuildChecksum crc))
                    return false;
                checksum = crc.Checksum;
            }
            return true;
        }

        #endregion

        #region DAQ

        // incoming frames are received from within comm thread -> do NOT use Form.Invoke() or ShowDialog() or Application.DoEvents()
        public override void onDAQFrameReceived(XCPFrame xcpFrame)
        {
            ODTList cl;
            DAQListXCP daqList;
            int position;
            lock (DAQs)
            {
                if (!Connected || !_isDAQRunning)
                    return;
                cl = ((DAQDictXCP)DAQs).getDataFrame(xcpFrame, _daq.IDField, ChangeEndianess, out daqList, out position);
                if (cl == null || daqList.Response == null)
                    return;
            }

            // On the first ODT of a list, the timestamp is advanced, and whatever daqList.Response
            // has gathered so far is converted and raised before this frame's own entries are
            // extracted below.
            if (cl.ODTNo == 0) //  timestamped frame of a DAQ list
            {
                var supportedTimestamp = _supportedTimestamp;
                // When the frame yields no timestamp delta, the current elapsed DAQ time is used.
                // Otherwise the first frame also takes the elapsed time, and later frames add the
                // delta to the previous timestamp.
                double tspLast = daqList.DAQTimestampXCPLast(xcpFrame.Data, position, supportedTimestamp, ChangeEndianess);
                if (double.IsNaN(tspLast))
                    daqList.LastTimestamp = TimeBase.DAQLastTimestamp = TimeBase.ElapsedDAQSeconds;// set timestamp to now
                else
                    daqList.LastTimestamp = TimeBase.DAQLastTimestamp = double.IsNaN(daqList.LastTimestamp) ? TimeBase.ElapsedDAQSeconds : daqList.LastTimestamp + tspLast;

                byte[] daqData = daqList.Response.DoPhysConv();
                if (daqData != null)
                {
                    RaiseOnValuesReceived(daqList.DAQNo, TimeBase.DAQLastTimestamp, daqData);
                    daqList.setMeasureResults(TimeBase.DAQLastTimestamp, daqData, ChangeEndianess);
                }
            }

            // While the list has no timestamp yet, the frame's entries are not extracted.
            if (double.IsNaN(daqList.LastTimestamp))
                return;

            // The payload starts after the header: for example, with a 1-byte ID field and a
            // 4-byte timestamp, ODT 0 starts at 5 and other ODTs at 1, each plus cl.FTB. A frame
            // shorter than that offset gives a length of zero.
            int dataOffset = cl.ODTNo == 0 ? _commonDTO : _odtData;
            int odtEntryOffset = dataOffset + cl.FTB;
            int dataLen = Math.Max(xcpFrame.Data.Length - odtEntryOffset, 0);

            daqList.Response.ExtractAndConvert(xcpFrame.Data, odtEntryOffset, dataLen);
        }
        #endregion

        #region config
        // called from UI thread -> check cross thread access!
        public override void configureMeasurements(IList<DAQMeasurement> measurements)
        {
            lock (DAQs)
            {
                DAQs.Clear();
                _paramChanged = true;

                // used  all DAQLists from the DAQ schema or by name
                if (_mapDAQAndEvt.Count > 0)
                    ((DAQDictXCP)DAQs).initialize(MaxDTO, _commonDTO, _odtData, _daq.IDField == XCP_ID_FIELD_TYPE.ABSOLUTE, _mapDAQAndEvt, measurements);

            }
        }
        #endregion

        #region start/stop measurements        
        /// <summary>
        /// Static DAQ layouts only clear each list. Dynamic layouts free everything and then
        /// allocate in the order DAQ lists, ODTs, ODT entries, which XCP requires. The first MinDAQ
        /// lists are predefined, so 5 lists with MinDAQ 2 allocate 3.
        /// </summary>
        bool setDAQConfig(IList<DAQList> list)
        {
            CmdResult result;
            // 1. Allocate DAQ lists: 
            //      DAQ layout is DAQ/DTO: FIXED, ODT/DTO: DYNAMIC, ODT entries/DTO:DYNAMIC
            if (!_daq.isDAQDynamic())
            {
                foreach (var daq in list)
                    if (CmdResult.OK != (result = ClearDAQList(daq.DAQNo)))
                        return false;
            }
            else
            {
                ushort count;
                if (CmdResult.OK != (result = FreeDAQ()))
                    return false;

                count = (ushort)(list.Count - _daq.MinDAQ);
                if (count > 0)
                    if (CmdResult.OK != (result = AllocDAQ(count)))
                        return false;

                foreach (var daq in list)
                    if (daq.DAQNo >= _daq.MinDAQ && daq.ODTs.Count > 0)
                        if (CmdResult.OK != (result = AllocODT(daq.DAQNo, (byte)daq.ODTs.Count)))
                            return false;

                foreach (var daq in list)
                    if (daq.DAQNo >= _daq.MinDAQ)
                        for (byte i = 0; i < daq.ODTs.Count; i++)
                            if (CmdResult.OK != (result = AllocODTEntry(daq.DAQNo, i, (byte)daq.ODTs[i].Count)))
                                return false;
            }
            return true;
        }

        /// <summary>
        /// For each ODT the DAQ pointer is set to entry 0. Entries are written either in one
        /// WRITE_DAQ_MULTIPLE, when there are at least two, MaxCTO is at least 18 and the command
        /// is allowed, or one WRITE_DAQ each, since the slave advances the pointer after every
        /// write.
        /// </summary>
        bool setDAQ(DAQList list)
        {
            CmdResult result;
            foreach (var odt in list.ODTs.Values)
            {
                if (CmdResult.OK != (result = SetDAQPtr(list.DAQNo, odt.ODTNo, 0)))
                    return false;
                if (odt.Count > 1 && MaxCTO >= 18 && isAllowedRequest("WRITE_DAQ_MULTIPLE"))
                {
                    if (CmdResult.OK == (result = WriteDAQMultiple(odt)))
                        continue;
                    return false;
                }
                else
                    foreach (var entry in odt)
                        if (CmdResult.OK != (result = WriteDAQ(entry.BitOffset, entry.Size, (byte)entry.Measurement.AddressExtension, entry.Address)))
                            return false;
            }
            return true;
        }

        /// <summary>
        /// Returns false when not connected or already running, and true for an empty
        /// configuration. When the configuration changed, the layout, entries and list modes are
        /// sent first. Each list uses prescaler 1 with its event channel and priority. The lists
        /// are started or, when synchronized, selected and then started together by
        /// START_STOP_SYNCH. Per-list start results are not checked.
        /// </summary>
        public override bool startMeasurements(bool doSynchronized)
        {
            IList<DAQList> daqLists;
            lock (DAQs)
            {
                if (!Connected || _isDAQRunning)
                    return false;
                DAQs.clearData();
                // The lists are snapshotted so that the slave commands below run outside the DAQs
                // lock, which the comm thread also takes.
                daqLists = DAQs.ToList();
            }

            if (daqLists.Count == 0) // empty
                return true;

            TimeBase.resetDAQTime();
            CmdResult result;
            if (_paramChanged)
            {
                if (!setDAQConfig(daqLists))
                    return false;

                foreach (var daq in daqLists)
                {
                    if (!setDAQ(daq))
                        return false;

                    DAQListMode mode = DAQListMode.None;
                    // Timestamp mode is requested only when the A2L declares a timestamp with a
                    // nonzero size.
                    if (_supportedTimestamp != null)
                        if (_supportedTimestamp.Size != 0)
                            mode |= DAQListMode.Timestamp;
                    var daqXCP = (DAQListXCP)daq;
                    if (CmdResult.OK != (result = SetDAQListMode(mode, daq.DAQNo, daqXCP.Evt.Id, 1, daqXCP.Evt.Priority)))
                        return false;
                }
                _paramChanged = false;
            }

            // clock
            if (_protocolLayer.OptionalCmds.Contains("GET_DAQ_CLOCK") && DAQProcInfo != null && (DAQProcInfo.Properties & DAQProperties.TIMESTAMP_SUPPORTED) > 0)
            {
                RespGetDAQClock clock;
                if (CmdResult.OK != (result = GetDAQClock(out clock)))
                    return false;
                DAQClock = clock.Timestamp;
            }
            else
                DAQClock = 0;

            var startStopMode = doSynchronized ? StartStopMode.Select : StartStopMode.Start;
            foreach (var daq in daqLists)
            {
                RespStartStopDAQList resp;
                result = StartStopDAQList(startStopMode, daq.DAQNo, out resp);
                if (result == CmdResult.OK)
                {
                    // dynamic id field? -> get First PID issued from slave
                    if (_daq.IDField == XCP_ID_FIELD_TYPE.ABSOLUTE)
                        daq.FirstPID = resp.FirstPID;
                }
            }

            if (doSynchronized)
                if (CmdResult.OK != (result = StartStopSynch(StartStopMode.Start)))
                    return false;

            _isDAQRunning = true;
            LOG.Debug(string.Format("{0} DAQLists running", daqLists.Count));
            return true;
        }

        /// <summary>
        /// Returns true at once if nothing runs. Only lists that have ODTs are stopped or selected,
        /// and their individual results are ignored. The finally block marks DAQ as stopped
        /// whatever the outcome, even when the synchronized stop fails.
        /// </summary>
        public override bool stopMeasurements(bool doSynchronized)
        {
            try
            {
                IList<DAQList> daqLists;
                lock (DAQs)
                {
                    daqLists = DAQs.ToList();
                    if (!_isDAQRunning)
                        return true;
                }

                var startStopMode = doSynchronized ? StartStopMode.Select : StartStopMode.Stop;
                foreach (var daq in daqLists)
                    if (daq.ODTs.Count > 0)
                        StartStopDAQList(startStopMode, daq.DAQNo, out RespStartStopDAQList resp);
                //else not configured yet

                CmdResult result;
                if (doSynchronized)
                    if (CmdResult.OK != (result = StartStopSynch(StartStopMode.Stop)))
                        return false;

                LOG.Debug(string.Format("{0} DAQ lists stopped", daqLists.Count));
                return true;
            }
            finally
            {
                _isDAQRunning = false;
            }
        }
        #endregion


        /// <summary>
        /// Works on CAN only. It sends GET_SLAVE_ID twice, first in echo mode and then in
        /// inverse-echo mode, while a listener collects slave replies. A slave is reported only if
        /// it answered both rounds, as a pair of the identifier from its reply data and the CAN ID
        /// of that reply.
        /// </summary>
        public CmdResult getSlaveIDs(ICANProvider canProvider, out IList<Tuple<uint, uint>> cmdRspPairs, ushort timeout = 0)
        {
            if (Type != XCPType.CAN) throw new InvalidOperationException("This method is only supported using XCPonCAN");
            var respMap = new Dictionary<uint, Tuple<uint, bool>>(); // master_id, (slave_id,slave_inv_resp)
            var mode = GetSlaveIDMode.IdentifyByEcho;
            // After each command the method waits at least the T1 timing, in milliseconds.
            timeout = (ushort)Math.Max(_protocolLayer.Timings[XCP_TIMINGS.T1], timeout);

            // register frame handler
            void onFrameEvent(object sender, CANEventArgs e)
            {
                // only slave responses with at least 8 bytes
                if (e.Frame.IsMasterFrame || e.Frame.Data.Length < 8)
                    return;

                // join IDs
                var id_=  BitConverter.ToUInt32(e.Frame.Data, 4);
                if (!BitConverter.IsLittleEndian)
                    id_ = id_.changeEndianess();

                // check magic: slave response: SlaveIDMagic or ~SlaveIDMagic 
                var magic = SlaveIDMagic.ToArray();
                if (mode == GetSlaveIDMode.ConfirmByInverseEcho)
                    for (int i = 0; i < magic.Length; i++)
                        magic[i] = (byte)~magic[i];
                // Byte 0 is skipped, and bytes 1 to 3 must match the magic of the current round.
                if (e.Frame.Data[1] != magic[0] || e.Frame.Data[2] != magic[1] || e.Frame.Data[3] != magic[2])
                    return;

                // generate result
                lock (respMap)
                {
                    // The handler reads the captured mode variable, so after the loop advances it
                    // checks the inverse magic. A reply is confirmed only if its identifier was
                    // already recorded in the echo round.
                    var inv = mode == GetSlaveIDMode.ConfirmByInverseEcho && respMap.ContainsKey(id_);
                    respMap[id_] = new Tuple<uint, bool>(e.Frame.ID, inv);
                }
            }

            // issue multiple GET_SLAVE_IDs on CANDriver or XCP level
            try
            {
                canProvider.RegisterClient(onFrameEvent);
                cmdRspPairs = new List<Tuple<uint, uint>>();

                // Runs once for each mode from IdentifyByEcho up to ConfirmByInverseEcho. Each
                // round sends the magic followed by the mode byte.
                while (mode <= GetSlaveIDMode.ConfirmByInverseEcho)
                {
                    List<byte> cmdPar = new List<byte>(SlaveIDMagic);
                    cmdPar.Add((byte)mode);
                    var result = TransportLayerCmd(0xFF, cmdPar.ToArray(), out byte[] __, 0);
                    // A failed send returns its result at once, and the finally block still
                    // unregisters the listener.
                    if (result != CmdResult.OK)
                        return result;
                    TimeBase.BlockForMicroSecs(timeout * 1000);
                    mode += 1;
                }
            }
            finally
            {
                canProvider.UnregisterClient(onFrameEvent);
            }

            // Only identifiers confirmed in both rounds go into the result list.
            lock (respMap)
                foreach (var r in respMap)
                    if (r.Value.Item2)
                        cmdRspPairs.Add(new Tuple<uint, uint>(r.Key, r.Value.Item1));
            return CmdResult.OK;
        }
    }
}
