/*
 * Implements the master side of the XCP command set for TCP/IP, CAN, SxI and USB transports. The
 * constructors record the transport type, the header format and a connection label. Each public
 * command builds a command object and converts its multi-byte fields when ChangeEndianess is set.
 * It then serializes the command with mHeaderLen and the counter mCtr through XCPFrame.toByteArray
 * and hands the bytes to CommKernel.Transceive. Connect must run first: setConnectionState derives
 * the byte-order flag, the address granularity mAG and the negotiated MaxCTO and MaxDTO from its
 * reply, and Unlock, Upload, ShortUpload and WriteDAQMultiple size or trim their data with those
 * values, while Disconnect and ProgramReset return them to the disconnected values.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using bravelia.Comm.CAN;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;

namespace bravelia.Comm.XCP
{
    public abstract partial class XCPMasterBase : CommMaster
    {
        /// <summary>
        /// Counter passed to every XCPFrame.toByteArray call; increaseCtr adds one after the base
        /// bookkeeping, and being a ushort it wraps from 65535 to 0 in the default unchecked
        /// context.
        /// </summary>
        internal ushort mCtr;
        /// <summary>
        /// Address granularity in bytes from the CONNECT reply: 1, 2 or 4 while connected, 0 once
        /// setConnectionState clears the connection; Upload and ShortUpload use it for padding and
        /// element width.
        /// </summary>
        protected int mAG;

        // private
        private readonly XCPType mType;
        /// <summary>
        /// Set only by the TCP/IP constructor; the CAN, SxI and USB constructors leave the port at
        /// 0 and the address null.
        /// </summary>
        private readonly int mPort;
        /// <summary>
        /// Resolved once in the TCP/IP constructor, either from a literal address or from the first
        /// IPv4 result of a DNS lookup.
        /// </summary>
        private readonly IPAddress mAddress;
		/// <summary>
		/// Both negotiated limits stay 0 until a CONNECT reply is applied and are set back to 0
		/// when the connection state is cleared.
		/// </summary>
		private ushort mMaxDTO = 0;
        /// <summary>
        /// Largest command packet; Unlock chunks the key and WriteDAQMultiple batches entries from
        /// this value.
        /// </summary>
        private byte mMaxCTO;
        /// <summary>
        /// Its MaxCTO and MaxDTO cap the values the slave offers, and its Timings array feeds
        /// getAliveCycleTime.
        /// </summary>
        private A2LXCP_PROTOCOL_LAYER mProtocolLayer;
		/// <summary>
		/// Header format passed to every toByteArray call: CTR_WORD for TCP/IP and taken from the
		/// SxI or USB description; the CAN constructor does not assign it.
		/// </summary>
		private XCP_HEADER_LEN mHeaderLen;
        private XCPFrame mLastResponse;
        /// <summary>
        /// Written by onErrorReceived and set back to OK by resetLastError; LastErrorText and
        /// LastErrorEnum both read it.
        /// </summary>
        private CmdResult mLastErrorResponse;

        
        /// <summary>
        /// Builds a network transport from a host string that may be a literal IP address or a host
        /// name; when neither gives an address it throws ArgumentException naming host and port.
        /// </summary>
        public XCPMasterBase(ConnectBehaviourType connectBehavior, XCPType type, string remoteAddress, int remotePort, A2LXCP_PROTOCOL_LAYER protocolLayer)
            : this(connectBehavior, protocolLayer)
        {
            // TCP/IP
            this.mType = type;
            // Network transports always use the CTR_WORD header, whatever the SxI or USB settings
            // would be.
            this.mHeaderLen = XCP_HEADER_LEN.CTR_WORD;
            this.mPort = remotePort;
            // A string that is not a literal address throws FormatException, which is swallowed so
            // the host-name lookup below can try it.
            try
            {
                this.mAddress = IPAddress.Parse(remoteAddress);
            }
            catch (FormatException) { }
            if (this.Address == null)
            {
                try
                {
                    // Only an IPv4 result is taken; IPv6-only results leave Address null, and any
                    // lookup exception is swallowed so the check below reports the unknown host.
                    foreach (IPAddress ip in Dns.GetHostAddresses(remoteAddress))
                    {
                        if (ip.AddressFamily == AddressFamily.InterNetwork)
                        {
                            this.mAddress = ip;
                            break;
                        }
                    }
                }
                catch { }
            }
            if (this.Address == null)
                throw new ArgumentException(string.Format("Unknown host {0}:{1}", remoteAddress, remotePort));
            // The label uses the resolved address, so a host name given by the caller appears as
            // its IPv4 address followed by the port.
            this.mConnectionInfo = string.Format("{0}:{1}", this.Address, remotePort);
        }
        /// <summary>
        /// The CAN label joins the provider name with the response identifier formatted by
        /// CANProvider.toCANIDString.
        /// </summary>
        public XCPMasterBase(ConnectBehaviourType connectBehavior, A2LXCP_ON_CAN xcpCAN, A2LXCP_PROTOCOL_LAYER protocolLayer, string canProviderName)
            : this(connectBehavior, protocolLayer)
        {
            this.mType = XCPType.CAN;
            this.mConnectionInfo = canProviderName + " " + CANProvider.toCANIDString(xcpCAN.CANIDResp);
        }
        /// <summary>
        /// Header format comes from the SxI description; the label names that description together
        /// with the COM port.
        /// </summary>
        public XCPMasterBase(ConnectBehaviourType connectBehavior, A2LXCP_ON_SxI xcpSxI, A2LXCP_PROTOCOL_LAYER protocolLayer, string comPort)
            : this(connectBehavior, protocolLayer)
        {
            this.mType = XCPType.SxI;
            this.mConnectionInfo = string.Format("{0} using ({1})", xcpSxI, comPort);
            this.mHeaderLen = xcpSxI.HeaderLen;
        }
        /// <summary>
        /// Header format and label both come from the USB description.
        /// </summary>
        public XCPMasterBase(ConnectBehaviourType connectBehavior, A2LXCP_ON_USB xcpUSB, A2LXCP_PROTOCOL_LAYER protocolLayer)
            : this(connectBehavior, protocolLayer)
        {
            this.mType = XCPType.USB;
            this.mConnectionInfo = xcpUSB.ToString();
            this.mHeaderLen = xcpUSB.HeaderLen;
        }

        // read-only properties
        public XCPType Type { get { return this.mType; } }
        public Int32 Port { get { return this.mPort; } }
        public IPAddress Address { get { return this.mAddress; } }
        public ushort[] Timings { get { return this.mProtocolLayer.Timings; } }
        /// <summary>
        /// Only setConnectionState writes MaxCTO and MaxDTO through the private setters.
        /// </summary>
        public byte MaxCTO { get { return mMaxCTO; } private set { mMaxCTO = value; } }
        public ushort MaxDTO { get { return mMaxDTO; } private set { mMaxDTO = value; } }

        // call context
        public XCPFrame LastResponse { get { return this.mLastResponse; } internal set { this.mLastResponse = value; } }
        public CmdResult LastErrorResponse { get { return this.mLastErrorResponse; } private set { this.mLastErrorResponse = value; } }

        // commmon interface
        public sealed override string LastErrorText { get { return LastErrorResponse.ToString(); } }
        public sealed override Enum LastErrorEnum { get { return (Enum)LastErrorResponse; } }
        /// <summary>
        /// Runs the base bookkeeping for the sent bits before advancing the counter that the next
        /// request header carries.
        /// </summary>
        protected internal sealed override void increaseCtr(int bitLength)
        {
            base.increaseCtr(bitLength);
            this.mCtr++;
        }
        /// <summary>
        /// Applies a CONNECT reply; any argument that is not a RespConnect, including null,
        /// switches to the disconnected state instead.
        /// </summary>
        public override void setConnectionState<T>(T respConnect)
        {
            var connectResp = respConnect as RespConnect;
            // The timestamp is updated in both branches, on connect and on disconnect alike.
            this.LastStateChange = DateTime.Now;
            if (connectResp != null)
            {
                this.SlaveConnected = true;
                // Conversion is needed when host and slave byte orders differ: a little-endian
                // host (true) and a reply with the BigEndian bit set (bit test false) give true !=
                // false, so ChangeEndianess becomes true.
                this.ChangeEndianess = BitConverter.IsLittleEndian != ((connectResp.CommModeBasic & CommModeBasic.BigEndian) == 0);
                if (ChangeEndianess)
                    respConnect.changeEndianness();
                // The 0x4 bit is tested before 0x2, so a mode byte with both bits (0x06) yields 4;
                // with neither bit the granularity is 1.
                this.mAG = ((byte)connectResp.CommModeBasic & 0x4) > 0 ? 4 : ((byte)connectResp.CommModeBasic & 0x2) > 0 ? 2 : 1;
                // The smaller of the layer limit and the slave's offer wins, but never below 8:
                // layer 1024 and slave 256 give 256, while both at 4 give 8.
                this.MaxDTO = Math.Max((ushort)8, Math.Min(this.mProtocolLayer.MaxDTO, connectResp.MaxDTO));
                this.MaxCTO = Math.Max((byte)8, Math.Min(this.mProtocolLayer.MaxCTO, connectResp.MaxCTO));    
                // All traffic counters restart at zero for each new connection.
                this.ErrorsReceived = FramesSent = FramesReceived = EventsReceived = ServicesReceived = default(ulong);
                return;
            }
            // Disconnected values: no granularity, zero packet limits and no byte swapping, so
            // later commands serialize in host order.
            this.SlaveConnected = false;
            this.mAG = 0;
            this.MaxCTO = 0;
            this.MaxDTO = 0;
            this.ChangeEndianess = false;
        }
        /// <summary>
        /// Counts the error and keeps its result for LastErrorText, LastErrorEnum and callers
        /// reading LastErrorResponse.
        /// </summary>
        public virtual void onErrorReceived(CmdResult result, CommandCode code)
        {
            this.ErrorsReceived++;
            LastErrorResponse = result;
        }
        public virtual void onEventReceived(XCPFrame xcpFrame)
        { this.EventsReceived++; }
        public virtual void onServiceReceived(XCPFrame xcpFrame)
        { this.ServicesReceived++; }
        public virtual void onDAQFrameReceived(XCPFrame xcpFrame) { }
        /// <summary>
        /// Derived classes overriding this keep LastReceivedTime current only if they call this
        /// base version.
        /// </summary>
        internal virtual void onResponseReceived(CommandCode cmdCode, RespBase response)
        {
            this.LastReceivedTime = bravelia.Helpers.TimeBase.ElapsedTicks;
        }
        /// <summary>
        /// Number of alignment bytes skipped at the start of upload data: AG 4 gives 3, AG 2 gives
        /// 1, and AG 1 or any other value gives 0.
        /// </summary>
        public static int getPaddingSize(int ag)
        {
            switch (ag)
            {
                case 4: return 3;
                case 2: return 1;
                default: return 0;
            }
        }
        /// <summary>
        /// Sum of the first two protocol-layer timing entries; throws if Timings holds fewer than
        /// two.
        /// </summary>
        public override int getAliveCycleTime()
        {
            return this.mProtocolLayer.Timings[0] + this.mProtocolLayer.Timings[1];
        }
        public sealed override void resetLastError()
        {
            LastErrorResponse = CmdResult.OK;
        }

        // public command interface
        public CmdResult Connect(ConnectMode mode, out RespConnect response)
        {
            // CONNECT is built without a payload and its reply goes to setConnectionState whatever
            // the result, so a reply that is not a RespConnect leaves the master disconnected.
            var cmd = new CmdConnect(mode);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, null);
            CmdResult result = CommKernel.Transceive<RespConnect>(this, request, out response, -1);
            this.setConnectionState<RespConnect>(response);
            return result;
        }
        /// <summary>
        /// Runs the base connect step first, then succeeds only when a normal-mode CONNECT returns
        /// OK; the reply is dropped once setConnectionState has used it.
        /// </summary>
        public sealed override bool internalConnect()
        {
            base.internalConnect();
            return CmdResult.OK == Connect(ConnectMode.Normal, out RespConnect _);
        }
        /// <summary>
        /// Success means GET_STATUS returned OK; the status reply itself is discarded.
        /// </summary>
        public sealed override bool internalGetStatus()
        {
            return CmdResult.OK == GetStatus(out RespGetStatus _);
        }
        /// <summary>
        /// DISCONNECT is sent only while connected, so the method returns true without traffic
        /// otherwise; after sending, the local state is cleared even if the exchange failed.
        /// </summary>
        public override bool Disconnect(int useTimeout = -1)
        {
            var result = CmdResult.OK;
            if (SlaveConnected)
            {
                var cmd = new CmdDisconnect();
                var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
                result = CommKernel.Transceive<RespBase>(this, request, out RespBase _, useTimeout);
                this.setConnectionState<IResponse>(null);
            }
            return result == CmdResult.OK;
        }
        public CmdResult GetStatus(out RespGetStatus response)
        {
            var cmd = new CmdBase(CommandCode.GetStatus);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetStatus>(this, request, out response, -1);
        }
        public CmdResult Synch()
        {
            var cmd = new CmdBase(CommandCode.Synch);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespError>(this, request, out RespError _, -1);
        }
        public CmdResult GetCommModeInfo(out RespGetCommModeInfo response)
        {
            var cmd = new CmdBase(CommandCode.GetCommModeInfo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetCommModeInfo>(this, request, out response, -1);
        }
        /// <summary>
        /// The reply bytes following the fixed response are handed back in respData, the same way
        /// GetSeed returns its seed.
        /// </summary>
        public CmdResult GetID(GetIDType idType, out RespGetID response, out byte[] respData)
        {
            var cmd = new CmdGetID(idType);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetID>(this, request, out response, out respData, -1, 0);
        }
        /// <summary>
        /// The session id is a ushort, so the command is converted to the slave's byte order before
        /// serializing; commands built only from byte fields skip this step.
        /// </summary>
        public CmdResult SetRequest(SetRequestMode mode, ushort sessionId)
        {
            var cmd = new CmdSetRequest(mode, sessionId);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult GetSeed(SeedModeType seedMode, ResourceType resource, out RespGetSeed response, out byte[] seed)
        {
            var cmd = new CmdGetSeed(seedMode, resource);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSeed>(this, request, out response, out seed, -1, 0);
        }
        /// <summary>
        /// Sends one chunk of the key and advances offset so the caller can repeat until offset
        /// reaches key.Length: a 10-byte key with MaxCTO 8 goes as 6 bytes (remaining 10), then 4
        /// bytes (remaining 4).
        /// </summary>
        public CmdResult Unlock(byte[] key, ref int offset, out RespUnlock response)
        {
            // A chunk is the rest of the key, limited to MaxCTO minus two bytes for the command
            // code and length field.
            byte length = (byte)Math.Min(key.Length - offset, MaxCTO - 2);
            var keyBytes = new byte[length];
            Buffer.BlockCopy(key, offset, keyBytes, 0, length);
            // The length field carries all key bytes still outstanding, counted before offset
            // advances, not just this chunk.
            var cmd = new CmdUnlock((byte)(key.Length - offset));
            offset += length;
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, keyBytes);
            return CommKernel.Transceive<RespUnlock>(this, request, out response, -1);
        }
        public CmdResult SetMTA(byte addressExtension, uint address)
        {
            var cmd = new CmdSetMTA(addressExtension, address);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// Zero elements are rejected with ERR_INVALID_ARGUMENT before anything is sent, and
        /// respData stays null.
        /// </summary>
        public CmdResult Upload(byte numberOfElements, out byte[] respData)
        {
            respData = null;
            if (numberOfElements == 0)
                return CmdResult.ERR_INVALID_ARGUMENT;
            var cmd = new CmdUpload(numberOfElements);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            CmdResult result = CommKernel.Transceive<RespBase>(this, request, out RespBase _, out respData, -1, numberOfElements);
            if (CmdResult.OK != result)
                return result;
            // With granularity above 1 the alignment bytes are dropped: AG 2 and 3 elements copy 6
            // bytes starting at respData[1].
            var paddingSize = getPaddingSize(mAG);
            if (paddingSize > 0)
            {
                var data = new byte[numberOfElements * this.mAG];
                Buffer.BlockCopy(respData, paddingSize, data, 0, data.Length);
                respData = data;
            }
            return result;
        }
        /// <summary>
        /// Reads from an explicit address in one exchange; it rejects zero elements and trims
        /// alignment bytes like Upload, but sends the address in the slave's byte order.
        /// </summary>
        public CmdResult ShortUpload(byte numberOfElements, byte addressExtension, uint address, out byte[] respData)
        {
            respData = null;
            if (numberOfElements == 0)
                return CmdResult.ERR_INVALID_ARGUMENT;
            var cmd = new CmdShortUpload(numberOfElements, addressExtension, address);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            CmdResult result = CommKernel.Transceive<RespBase>(this, request, out RespBase _, out respData, -1, 0);
            var paddingSize = getPaddingSize(mAG);
            // A failed exchange or granularity 1 returns the reply data as received.
            if (result != CmdResult.OK || paddingSize == 0)
                return result;
            var data = new byte[numberOfElements * this.mAG];
            Buffer.BlockCopy(respData, paddingSize, data, 0, data.Length);
            respData = data;
            return result;
        }
        /// <summary>
        /// ma and mx are ushort values, so the command is converted when byte orders differ.
        /// </summary>
        public CmdResult ModifyBits(byte s, ushort ma, ushort mx)
        {
            var cmd = new CmdModifyBits(s, ma, mx);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// The 32-bit block size needs conversion to the slave's byte order before sending.
        /// </summary>
        public CmdResult BuildChecksum(uint blockSize, out RespBuildChecksum response)
        {
            var cmd = new CmdBuildChecksum(blockSize);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBuildChecksum>(this, request, out response, -1);
        }
        /// <summary>
        /// Download, DownloadNext and DownloadMax all pass through WriteBytes; only the first two
        /// send an element count.
        /// </summary>
        public CmdResult Download(byte noOfDataElements, byte[] bytes)
        {
            return WriteBytes(CommandCode.Download, bytes, noOfDataElements);
        }
        public CmdResult DownloadNext(byte noOfDataElements, byte[] bytes)
        {
            return WriteBytes(CommandCode.DownloadNext, bytes, noOfDataElements);
        }
        public CmdResult DownloadMax(byte[] bytes)
        {
            return WriteBytes(CommandCode.DownloadMax, bytes);
        }
        /// <summary>
        /// The element count is taken from the length of bytes, which follow the address unchanged
        /// with no granularity adjustment.
        /// </summary>
        public CmdResult ShortDownload(byte[] bytes, byte addressExtension, uint address)
        {
            var cmd = new CmdShortDownload((byte)bytes.Length, addressExtension, address);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, bytes);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// Mode, segment and page are single bytes, so no byte-order conversion is applied.
        /// </summary>
        public CmdResult SetCalPage(CalPageMode mode, byte segmentNo, byte pageNo)
        {
            var cmd = new CmdSetCALPage(mode, segmentNo, pageNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult GetCalPage(CalPageMode mode, byte segmentNo, out RespGetCALPage response)
        {
            var cmd = new CmdGetCALPage(mode, segmentNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetCALPage>(this, request, out response, -1);
        }
        public CmdResult GetPAGProcessorInfo(out RespGetPAGProcessorInfo response)
        {
            var cmd = new CmdBase(CommandCode.GetPagProcessorInfo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetPAGProcessorInfo>(this, request, out response, -1);
        }
        /// <summary>
        /// The three segment-info methods use different CmdGetSegmentInfo constructors: mapping
        /// mode with index, basic address mode, or segment number alone; the first two share one
        /// reply type.
        /// </summary>
        public CmdResult GetSegmentInfoMapping(MappingInfoModeType mappingMode, byte segmentNo, byte mappingIndex, out RespGetSegmentInfoAddress response)
        {
            var cmd = new CmdGetSegmentInfo(mappingMode, segmentNo, mappingIndex);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSegmentInfoAddress>(this, request, out response, -1);
        }
        public CmdResult GetSegmentInfoAddress(BasicAddressModeType basicAddressMode, byte segmentNo, out RespGetSegmentInfoAddress response)
        {
            var cmd = new CmdGetSegmentInfo(basicAddressMode, segmentNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSegmentInfoAddress>(this, request, out response, -1);
        }
        public CmdResult GetSegmentInfo(byte segmentNo, out RespGetSegmentInfo response)
        {
            var cmd = new CmdGetSegmentInfo(segmentNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSegmentInfo>(this, request, out response, -1);
        }
        public CmdResult GetPageInfo(byte segmentNo, byte pageNo, out RespGetPageInfo response)
        {
            var cmd = new CmdGetPageInfo(segmentNo, pageNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetPageInfo>(this, request, out response, -1);
        }
        public CmdResult SetSegmentMode(SegmentMode mode, byte segmentNo)
        {
            var cmd = new CmdSetSegmentMode(mode, segmentNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult GetSegmentMode(byte segmentNo, out RespGetSegmentMode response)
        {
            var cmd = new CmdGetSegmentMode(segmentNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSegmentMode>(this, request, out response, -1);
        }
        public CmdResult CopyCalPage(byte srcSegmentNo, byte srcPageNo, byte dstSegmentNo, byte dstPageNo)
        {
            var cmd = new CmdCopyCalPage(srcSegmentNo, srcPageNo, dstSegmentNo, dstPageNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// The 16-bit list number makes byte-order conversion necessary before serializing.
        /// </summary>
        public CmdResult SetDAQPtr(UInt16 DAQListNo, byte ODTNo, byte ODTEntryNo)
        {
            var cmd = new CmdSetDAQPtr(DAQListNo, ODTNo, ODTEntryNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult WriteDAQ(byte bitOffset, byte elementSize, byte addressExtension, uint address)
        {
            var cmd = new CmdWriteDAQ(bitOffset, elementSize, addressExtension, address);
            if (ChangeEndianess) cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// Sends the entries in as many WRITE_DAQ_MULTIPLE commands as the packet size needs; an
        /// empty list sends nothing and returns OK.
        /// </summary>
        public CmdResult WriteDAQMultiple(IList<ODTEntry> entries)
        {
            // Each entry takes 8 bytes after a 2-byte command header: MaxCTO 8 gives 0 entries per
            // packet, MaxCTO 255 gives 31.
            int maxEntries = (MaxCTO - 2) / 8, position = 0;
            CmdResult result = CmdResult.OK;
            // With no room for even one entry the call fails up front instead of looping without
            // progress.
            if (maxEntries < 1 && entries.Count > 0)
                return CmdResult.ERR_INVALID_ARGUMENT;
            while (position < entries.Count)
            {
                var data = new List<byte>();
                // The batch size fits a byte because maxEntries is at most (255 - 2) / 8 = 31.
                var count = (byte)Math.Min(entries.Count - position, maxEntries);
                for (int i = 0; i < count; i++)
                {
                    var entry = entries[position + i];
                    // Entry layout: bit offset, size, four address bytes, address extension and
                    // one zero filler byte, 8 bytes in all.
                    data.Add(entry.BitOffset);
                    data.Add(entry.Size);
                    // BitConverter emits host order, so the address is pre-swapped when the
                    // slave's byte order differs.
                    data.AddRange(BitConverter.GetBytes(ChangeEndianess ? entry.Address.changeEndianess() : entry.Address));
                    data.Add((byte)entry.Measurement.AddressExtension);
                    data.Add(0);
                }
                var cmd = new CmdWriteDAQMultiple(count);
                var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, data.ToArray());
                // The first failing batch ends the call; batches sent before it are not undone.
                if ((result = CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1)) != CmdResult.OK)
                    return result;
                position += count;
            }
            return result;
        }
        /// <summary>
        /// List and event numbers are 16-bit, so the command is converted when byte orders differ.
        /// </summary>
        public CmdResult SetDAQListMode(DAQListMode mode, ushort daqListNo, ushort eventChannelNo, byte prescaler, byte priority)
        {
            var cmd = new CmdSetDAQListMode(mode, daqListNo, eventChannelNo, prescaler, priority);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// The reply is returned to the caller as RespStartStopDAQList.
        /// </summary>
        public CmdResult StartStopDAQList(StartStopMode mode, ushort dAQListNo, out RespStartStopDAQList response)
        {
            var cmd = new CmdStartStopDAQList(mode, dAQListNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespStartStopDAQList>(this, request, out response, -1);
        }
        /// <summary>
        /// The mode is a single byte, so no byte-order conversion is done.
        /// </summary>
        public CmdResult StartStopSynch(StartStopMode mode)
        {
            var cmd = new CmdStartStopSynch(mode);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult ReadDAQ(out RespReadDAQ response)
        {
            var cmd = new CmdBase(CommandCode.ReadDaq);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespReadDAQ>(this, request, out response, -1);
        }
        public CmdResult GetDAQClock(out RespGetDAQClock response)
        {
            var cmd = new CmdBase(CommandCode.GetDaqClock);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQClock>(this, request, out response, -1);
        }
        public CmdResult GetDAQProcessorInfo(out RespGetDAQProcessorInfo response)
        {
            var cmd = new CmdBase(CommandCode.GetDaqProcessorInfo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQProcessorInfo>(this, request, out response, -1);
        }
        public CmdResult GetDAQResolutionInfo(out RespGetDAQResolutionInfo response)
        {
            var cmd = new CmdBase(CommandCode.GetDaqResolutionInfo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQResolutionInfo>(this, request, out response, -1);
        }
        /// <summary>
        /// CmdList carries a command code and one 16-bit number; the list and event methods here
        /// reuse it and convert that number when byte orders differ.
        /// </summary>
        public CmdResult GetDAQListMode(ushort dAQListNo, out RespGetDAQListMode response)
        {
            var cmd = new CmdList(CommandCode.GetDaqListMode, dAQListNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQListMode>(this, request, out response, -1);
        }
        public CmdResult GetDAQEventInfo(ushort eventChannelNo, out RespGetDAQEventInfo response)
        {
            var cmd = new CmdList(CommandCode.GetDaqEventInfo, eventChannelNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQEventInfo>(this, request, out response, -1);
        }
        public CmdResult ClearDAQList(ushort dAQListNo)
        {
            var cmd = new CmdList(CommandCode.ClearDaqList, dAQListNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult GetDAQListInfo(ushort dAQListNo, out RespGetDAQListInfo response)
        {
            var cmd = new CmdList(CommandCode.GetDaqListInfo, dAQListNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQListInfo>(this, request, out response, -1);
        }
        public CmdResult FreeDAQ()
        {
            var cmd = new CmdBase(CommandCode.FreeDaq);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// The DAQ count is 16-bit, so the command is converted to the slave's byte order.
        /// </summary>
        public CmdResult AllocDAQ(ushort dAQCount)
        {
            var cmd = new CmdAllocateDAQ(dAQCount);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// The list number is 16-bit, so the command is converted before serializing.
        /// </summary>
        public CmdResult AllocODT(ushort dAQListNo, byte oDTCount)
        {
            var cmd = new CmdAllocateODT(dAQListNo, oDTCount);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult AllocODTEntry(ushort dAQListNo, byte oDTNo, byte oDTEntriesCount)
        {
            var cmd = new CmdAllocateODTEntry(dAQListNo, oDTNo, oDTEntriesCount);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult ProgramStart(out RespProgramStart response)
        {
            var cmd = new CmdBase(CommandCode.ProgramStart);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespProgramStart>(this, request, out response, -1);
        }
        public CmdResult ProgramClear(ProgramClearMode mode, uint clearRange)
        {
            var cmd = new CmdProgramClear(mode, clearRange);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// Shared sender for download and program data; cmdCode picks the command layout, and
        /// useTimeout is passed on to Transceive.
        /// </summary>
        protected CmdResult WriteBytes(CommandCode cmdCode, byte[] bytes, byte noOfDataElements = 0, int useTimeout = -1)
        {
            byte[] request;
            switch (cmdCode)
            {
                // The Max variants build a plain command with the data appended and no element
                // count.
                case CommandCode.ProgramMax:
                case CommandCode.DownloadMax:
                    {
                        var cmd = new CmdBase(cmdCode);
                        request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, bytes);
                        break;
                    }
                // These variants carry noOfDataElements in the command ahead of the data.
                case CommandCode.ProgramNext:
                case CommandCode.Program:
                case CommandCode.DownloadNext:
                case CommandCode.Download:
                    {
                        var cmd = new CmdDownload(cmdCode, noOfDataElements);
                        request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, bytes);
                        break;
                    }
                // Any other command code throws ArgumentException before anything is sent.
                default:
                    throw new ArgumentException("Command code not supported", nameof(cmdCode));
            }
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, useTimeout);
        }
        public CmdResult Program(byte noOfDataElements, byte[] bytes)
        {
            return WriteBytes(CommandCode.Program, bytes, noOfDataElements);
        }
        public CmdResult ProgramNext(byte noOfDataElements, byte[] bytes)
        {
            return WriteBytes(CommandCode.ProgramNext, bytes, noOfDataElements);
        }
        public CmdResult ProgramMax(byte[] bytes)
        {
            return WriteBytes(CommandCode.ProgramMax, bytes);
        }
        /// <summary>
        /// The local connection state is cleared after the exchange whatever its result.
        /// </summary>
        public CmdResult ProgramReset()
        {
            var cmd = new CmdBase(CommandCode.ProgramReset);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            CmdResult result = CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
            this.setConnectionState<IResponse>(null);
            return result;
        }
        public CmdResult GetPGMProcessorInfo(out RespGetPGMProcessorInfo response)
        {
            var cmd = new CmdBase(CommandCode.GetPgmProcessorInfo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetPGMProcessorInfo>(this, request, out response, -1);
        }
        /// <summary>
        /// This overload serves every mode except NameLength, which needs the other overload's
        /// reply type; calling it with NameLength throws ArgumentException.
        /// </summary>
        public CmdResult GetSectorInfo(GetSectorInfoMode mode, byte sectorNo, out RespGetSectorInfoModeAddressOrLen response)
        {
            if (mode == GetSectorInfoMode.NameLength)
                throw new ArgumentException("Wrong call", nameof(response));
            var cmd = new CmdGetSectorInfo(mode, sectorNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSectorInfoModeAddressOrLen>(this, request, out response, -1);
        }
        /// <summary>
        /// Only NameLength is accepted here; any other mode throws ArgumentException before
        /// sending.
        /// </summary>
        public CmdResult GetSectorInfo(GetSectorInfoMode mode, byte sectorNo, out RespGetSectorInfoModeSectorNameLen response)
        {
            if (mode != GetSectorInfoMode.NameLength)
                throw new ArgumentException("Wrong call", nameof(response));
            var cmd = new CmdGetSectorInfo(mode, sectorNo);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetSectorInfoModeSectorNameLen>(this, request, out response, -1);
        }
        /// <summary>
        /// The 16-bit code size needs conversion to the slave's byte order before sending.
        /// </summary>
        public CmdResult ProgramPrepare(ushort codeSize)
        {
            var cmd = new CmdProgramPrepare(codeSize);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        public CmdResult ProgramFormat(byte compressionMethod, byte encryptionMethod, byte programmingMethod, byte accessMethod)
        {
            var cmd = new CmdProgramFormat(compressionMethod, encryptionMethod, programmingMethod, accessMethod);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// Type and value are multi-byte fields, so the command is converted when byte orders
        /// differ.
        /// </summary>
        public CmdResult ProgramVerify(ProgramVerifyMode mode, ushort verificationType, uint verificationValue)
        {
            var cmd = new CmdProgramVerify(mode, verificationType, verificationValue);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
        /// <summary>
        /// The payload bytes are sent unchanged, so any byte-order handling is up to the caller;
        /// reply data comes back in respData.
        /// </summary>
        public CmdResult UserCmd(byte subCommand, byte[] bytes, out byte[] respData)
        {
            var cmd = new CmdUserTransCmd(CommandCode.UserCmd, subCommand);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, bytes);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, out respData, -1, 0);
        }
        // XCP 1.3
        public CmdResult DtoCtrProperties(DTOCtrModifier modifier, ushort eventChannelNo, ushort relatedEventChannelNo, DTOCtrMode mode, out RespDTOCtrResp response)
        {
            var cmd = new CmdDtoCtrProperties(modifier, eventChannelNo, relatedEventChannelNo, mode);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespDTOCtrResp>(this, request, out response, -1);
        }
        public CmdResult TimeCorrelationProperties(TimeCorrSetProps setProperties, TimeCorrGetPropsReq getPropertiesReq, ushort clusterID, out RespTimeCorrelation response)
        {
            var cmd = new CmdTimeCorrelationProperties(setProperties, getPropertiesReq, clusterID);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespTimeCorrelation>(this, request, out response, -1);
        }
        /// <summary>
        /// Like UserCmd, but the caller may pass a timeout, which goes straight to Transceive.
        /// </summary>
        public CmdResult TransportLayerCmd(byte subCommand, byte[] bytes, out byte[] respData, int useTimeout = -1)
        {
            var cmd = new CmdUserTransCmd(CommandCode.TransportCmd, subCommand);
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd, bytes);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, out respData, useTimeout, 0);
        }
        /// <summary>
        /// Reads the identifier assigned to a DAQ list through a transport-layer subcommand; until
        /// a long enough reply arrives, isFixed stays false and respCANID stays uint.MaxValue.
        /// </summary>
        public CmdResult GetDAQID(ushort daqListNo, out bool isFixed, out uint respCANID)
        {
            isFixed = false;
            respCANID = uint.MaxValue;
            var data = BitConverter.GetBytes(ChangeEndianess ? daqListNo.changeEndianess() : daqListNo);
            CmdResult result = TransportLayerCmd((byte)TransportLayerCmds.GetDaqId, data, out byte[] respData);
            // A reply shorter than 8 bytes returns the exchange result unchanged, so OK can come
            // back with the default outputs.
            if (result != CmdResult.OK || respData.Length < 8)
                return result;
            // Byte 1 equal to 1 marks the identifier as fixed; bytes 4 to 7 hold the identifier in
            // slave byte order.
            isFixed = respData[1] == 1;
            respCANID = BitConverter.ToUInt32(respData, 4);
            if (ChangeEndianess)
                respCANID = respCANID.changeEndianess();
            return CmdResult.OK;
        }
        /// <summary>
        /// Payload is the list number followed by the 32-bit identifier, each converted to the
        /// slave's byte order; the reply data is dropped.
        /// </summary>
        public CmdResult SetDAQID(ushort daqListNo, uint CANID)
        {
            var data = new List<byte>();
            data.AddRange(BitConverter.GetBytes(ChangeEndianess ? daqListNo.changeEndianess() : daqListNo));
            data.AddRange(BitConverter.GetBytes(ChangeEndianess ? CANID.changeEndianess() : CANID));
            return TransportLayerCmd((byte)TransportLayerCmds.SetDaqId, data.ToArray(), out byte[] respData);
        }
        /// <summary>
        /// The cluster id is always sent little-endian whatever the host or slave order, followed
        /// by the counter; the call passes timeout 0 and ignores reply data.
        /// </summary>
        public CmdResult GetDAQClockMulitcast(ushort clusterID, byte counter)
        {
            var data = new List<byte>();
            data.AddRange(BitConverter.GetBytes(BitConverter.IsLittleEndian ? clusterID : clusterID.changeEndianess()));
            data.Add(counter);
            return TransportLayerCmd((byte)TransportLayerCmds.GetDAQClockMulticast, data.ToArray(), out byte[] respData, 0);
        }
        /// <summary>
        /// The list number is 16-bit, so the command is converted when byte orders differ.
        /// </summary>
        public CmdResult GetDAQListUSBEndpoint(ushort dAQListNo, out RespGetDAQListUSBEndpoint response)
        {
            var cmd = new CmdGetDAQListUSBEndpoint(dAQListNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespGetDAQListUSBEndpoint>(this, request, out response, -1);
        }
        public CmdResult SetDAQListUSBEndpoint(ushort dAQListNo, byte endPointNo)
        {
            var cmd = new CmdSetDAQListUSBEndpoint(dAQListNo, endPointNo);
            if (ChangeEndianess)
                cmd.changeEndianness();
            var request = XCPFrame.toByteArray(mHeaderLen, mCtr, cmd);
            return CommKernel.Transceive<RespBase>(this, request, out RespBase _, -1);
        }
    }
}
