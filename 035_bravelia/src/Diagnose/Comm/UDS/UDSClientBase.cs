using System;
using System.Collections.Generic;
using System.Text;
using bravelia.Comm;
using bravelia.Helpers;
using bravelia.Logging;
using bravelia.ASAP2;
using bravelia.Comm.CAN;
using bravelia.Diagnose.Comm.DoIp;

namespace bravelia.Diagnose.Comm.UDS
{
    /// <summary>
    /// Diagnostic client that runs over either IsoTp on CAN or DoIP, chosen by the constructor
    /// used. Every service returns the transport state and hands out a typed response, or null when
    /// nothing was parsed.
    /// </summary>
    public abstract class UDSClientBase : IDisposable
    {
        #region Private

        #region Constants

        /// <summary>
        /// Byte 0 of a negative reply. A positive reply echoes the request SID with this mask set,
        /// so 0x22 is answered by 0x62.
        /// </summary>
        public const byte NEG_RESPONSE_VALUE = 0x7f;
        public const byte POS_RESPONSE_MASK = 0x40;

        #endregion

        #region Fields

        /// <summary>
        /// Returns the current diagnostic session
        /// </summary>
        private byte _currentDiagSession;

        /// <summary>
        /// Held here because the DoIP path has no IsoTp to store them. executeService passes
        /// P2Client to DiagnoseRequest as the timeout in ms.
        /// </summary>
        private uint _p2Client;
        private uint _p3Client;

        /// <summary>
        /// Both are set only by the CAN constructor and stay null on DoIP. executeService picks the
        /// transport by testing _isoTp for null.
        /// </summary>
        private readonly ICANProvider _canProvider;
        private readonly IsoTp _isoTp;

        /// <summary>
        /// Tells when last command is executed, thus TesterPresent is needed
        /// </summary>
        internal protected int mLastHandledMessage;

        #endregion

        #region Methods

        /// <summary>
        /// Initializes a request with given parameters
        /// </summary>
        /// <param name="awaitResponse">If true the service has a response, otherwise the positive response is suppressed</param>
        /// <param name="service">ID of the service</param>
        /// <param name="subFunction">Sub-function (if the service has any)</param>
        /// <param name="data">Additional data to send</param>
        private static List<byte> initOutMsg(bool awaitResponse, SID service, byte subFunction, byte[] data = null)
        {
            // Bit 7 of the sub-function is the suppress-positive-response flag. For example,
            // TesterPresent with awaitResponse false sends 0x3E 0x80.
            List<byte> res = new List<byte> { (byte)service, awaitResponse ? subFunction : (byte)(subFunction | 0x80) };
            if (data != null) 
                res.AddRange(data);
            return res;
        }

        /// <summary>
        /// Validates the response and transcode it into the requested response class
        /// </summary>
        private static MsgState checkResp<T>(MsgState state, out T response, List<byte> request, List<byte> responseData) where T : RespBase, new()
        {
            response = default(T);
            try
            {
                // Transport errors pass through unchanged. A null reply list means no response was
                // requested, and response then stays null.
                if (state != MsgState.Idle || responseData == null) 
                    return state;
                // A negative reply must name the requested SID in byte 1. A positive reply must
                // carry the request SID | 0x40 in byte 0.
                if ((responseData[0] == 0x7f && responseData[1] != request[0]) || (responseData[0] != 0x7f && responseData[0] != (byte)(request[0] | 0x40)))
                    return MsgState.ErrUnexpectedRSID;
                response = new T();
                int index = 0;
                // Parsing starts at byte 0, so the response class reads the SID itself.
                response.Initialize(responseData, ref index);
                return state;
            }
            catch 
            { 
                // An empty or too-short reply makes the indexing above throw, which ends up here.
                // Parse failures from Initialize land here too.
                return MsgState.ErrGeneric;
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Frames for rspId are routed into IsoTp, which reassembles them for sendRequest.
        /// </summary>
        private void _canProvider_OnRxFrame(Object sender, bravelia.Comm.CAN.CANEventArgs e) => _isoTp.onReceived(e.Frame);

        #endregion

        #endregion

        #region Logging

        private static readonly ILog Log;

        #endregion

        #region Constructors

        static UDSClientBase()
        {
            Log = LogManager.GetLogger(typeof(UDSClientBase));
        }

        /// <summary>
        /// CAN transport. Only frames with rspId are delivered, and requests go out on cmdId.
        /// </summary>
        public UDSClientBase(ICANProvider canProvider, uint cmdId, uint rspId, bool useCANFD = false, uint p2Client = 50, uint p3Client = 50, bool useFillByte = true, byte fillByte = 0xFF)
        {
            // The client assumes the ECU starts in the default session (1).
            _currentDiagSession = 1;
            _p2Client = p2Client;
            _p3Client = p3Client;
            _canProvider = canProvider;
            // The handler is registered with the provider here and removed again in Dispose.
            _canProvider.RegisterClient(rspId, _canProvider_OnRxFrame);
            _isoTp = new IsoTp(cmdId, rspId, useCANFD, p2Client, p3Client, useFillByte, fillByte);
        }

        /// <summary>
        /// DoIP transport. _isoTp and _canProvider stay null, so the CAN-only properties below need
        /// the CAN constructor.
        /// </summary>
        public UDSClientBase(DoIPClient doIPClient, uint p2Client = 50, uint p3Client = 50)
        {
            _currentDiagSession = 1;
            _p2Client = p2Client;
            _p3Client = p3Client;
            DoIPClient = doIPClient;
        }

        #endregion

        #region Properties

        /// <summary>
        /// These forward straight to IsoTp, so they are usable only on a client built with the CAN
        /// constructor.
        /// </summary>
        public uint CmdId { get => _isoTp.CmdId; set => _isoTp.CmdId = value; }
        public uint RspId { get => _isoTp.RspId; set => _isoTp.RspId = value; }
        public long MaxMsgLen { get => _isoTp.MaxMsgLen; }
        public bool UseCANFD { get => _isoTp.Type == IsoTpType.CANFD; }

        /// <summary>
        /// Timeout (ms) that server should send a response after request has been received
        /// </summary>
        public uint P2Client
        {
            get => _p2Client;
            set
            {
                _p2Client = value;
                // On DoIP there is no IsoTp, and the value only feeds the DiagnoseRequest timeout.
                if (_isoTp != null)
                    _isoTp.P2Client = value;
            }
        }

        /// <summary>
        /// Minimum timeout (ms) between requests
        /// </summary>
        public uint P3Client
        {
            get => _p3Client;
            set
            {
                _p3Client = value;
                if (_isoTp != null)
                    _isoTp.P3Client = value;
            }
        }

        /// <summary>
        /// Padding data length for uds messages (uds allows max. 7 byte user data length -> fill rest up to 8 Byte)
        /// </summary>
        public bool UseFillByte { get => _isoTp.UseFillByte; set => _isoTp.UseFillByte = value; }
        public byte FillByte { get => _isoTp.FillByte; set => _isoTp.FillByte = value; }

        /// <summary>
        /// Returns the current diagnostic session
        /// </summary>
        public byte CurrentDiagSession
        {
            get => _currentDiagSession;
            private set
            {
                _currentDiagSession = value;
            }
        }

        public readonly DoIPClient DoIPClient;

        #endregion

        #region Public
        public virtual void Dispose()
        {
            // Unregistering first stops new frames from reaching the IsoTp instance that is
            // disposed below.
            _canProvider?.UnregisterClient(_canProvider_OnRxFrame);
            DoIPClient?.Dispose();
            _isoTp?.Dispose();
        }

        /// <summary>
        /// Returns the smallest of 1, 2, 4 or 8 bytes that holds the value. For example 0xFF gives
        /// 1, 0x1234 gives 2, 0x12345 gives 4 (never 3), and zero or a negative value gives 1.
        /// </summary>
        private static byte numToByteLength(long value) => (byte)(value > 0xFFFFFFFF ? 8 : value > 0xFFFF ? 4 : value > 0xFF ? 2 : 1);

        public override string ToString()
        {
            string key = typeof(UDSClient).Name;
            // For DoIP it shows the endpoint and the source/target addresses in hex. Otherwise it
            // shows the CAN ID pair.
            string keye = DoIPClient != null ? $"DoIP {DoIPClient.RemoteEp} ({DoIPClient.SrcAdr:X}/{DoIPClient.DstAdr:X})" : CANProvider.toCANIDPairString(CmdId, RspId);
            return key + " on " + keye;
        }

        #region Sessions and Security

        /// <summary>
        /// DiagnosticSessionControl - invokes a diagnostic session (remark: functional request can't be handled with current comm modul!)
        /// </summary>
        public MsgState DiagnosticSessionControl(out RespSession response, DiagnosticSessionType sf, bool awaitResponse = true) => executeService(out response, SID.DiagnosticSessionControl, (byte)sf, null, awaitResponse);

        /// <summary>
        ///  ECU Reset
        /// </summary>
        /// <param name="response"></param>
        /// <param name="sf"></param>
        /// <param name="awaitResponse"></param>
        /// <returns></returns>
        public MsgState EcuReset(out RespReset response, ResetType sf, bool awaitResponse = true) => executeService(out response, SID.ECUReset, (byte)sf, null, awaitResponse);

        /// <summary>
        /// SecurityAccessRequestSeed - Requests a seed on server to generate a key for later server unlock via <seealso cref="SecurityAccessSendKey(out RespSecurityAccess, byte, byte[], bool)"/>
        /// </summary>
        /// <param name="response"></param>
        /// <param name="securityAccessType">Service 27 sub-function must be an odd number.</param>
        /// <param name="securityAccessDataRecord"></param>
        /// <returns></returns>
        public MsgState SecurityAccessRequestSeed(out RespSecurityAccess response, byte securityAccessType, byte[] securityAccessDataRecord = null) => executeService(out response, SID.SecurityAccess, securityAccessType, securityAccessDataRecord);

        /// <summary>
        /// SecurityAccessSendKey - Sends security key for server unlock (has to be preceded by <seealso cref="SecurityAccessRequestSeed(out RespSecurityAccess, byte, byte[])"/>)
        /// </summary>
        /// <param name="response"></param>
        /// <param name="securityAccessType">Service 27 sub-function must be an even number.</param>
        /// <param name="securityKey"></param>
        /// <param name="awaitResponse"></param>
        /// <returns></returns>
        public MsgState SecurityAccessSendKey(out RespSecurityAccess response, byte securityAccessType, byte[] securityKey, bool awaitResponse = true) => executeService(out response, SID.SecurityAccess, securityAccessType, securityKey, awaitResponse);

        #endregion

        #region Communication Control

        public MsgState CommunicationControl(out RespSFBase response, CommunicationControlType sf, byte communicationType, ushort nodeId, bool awaitResponse = true)
        {
            var data = new List<byte>();
            data.Add(communicationType);
            // The 2-byte node id is sent only for the two enhanced-address-info sub-functions and
            // is ignored for the others.
            if (sf == CommunicationControlType.EnableRxAndTxWithEnhancedAddrInfo || sf == CommunicationControlType.TxOnlyWithEnhancedAddrInfo)
                data.AddRange(((long)nodeId).numToArray(2));
            return executeService(out response, SID.CommunicationControl, (byte)sf, data.ToArray(), awaitResponse);
        }

        #endregion

        #region Tester Present

        /// <summary>
        /// Sub-function 0 is used. With awaitResponse false the ECU is asked not to answer.
        /// </summary>
        public MsgState TesterPresent(out RespSFBase response, bool awaitResponse = true) => executeService(out response, SID.TesterPresent, 0, null, awaitResponse);
        #endregion

        #region Access Timing Parameter
        public MsgState AccessTimingSercice(out RespTimingParameter response, TimingParameterAccessType sf, byte[] data, bool awaitResponse = true) => executeService(out response, SID.AccessTimingParameter, (byte)sf, data, awaitResponse);

        #endregion

        #region Secured Data Transmission

        public MsgState SecuredDataTransmission(out RespBase response, byte[] data) => executeService(out response, SID.SecuredDataTransmission, data);
        #endregion

        #region ControlDTCSetting

        /// <summary>
        /// The ControlDTCSetting service is used by the client to:
        /// - stop the updating of 'DTC status bits' within the server
        /// - restart the updating of the 'DTC status bits' within the server after the server's update of 'DTC-Status' has been stopped.
        /// - cause a non-volatile memory shutdown of the ECU (if supported).
        /// 
        /// For powertrain OBD systems it is mandatory that the server (e.g. ECU) performs a positive response message
        /// before entering a mode in which normal communication may be interrupted (e.g. memory copy, memory tests, etc).
        /// This positive response is sent at the old baud rate and memory is accessible using the old baud rate. After this
        /// positive response is sent, the DescriptionServer is allowed to change into a mode where the communication may be
        /// intermittent or may be changed from default baud rates as defined by ISO/KWP2000 external document.
        /// 
        /// The client does not know how long the ECU (server) is interrupted from receiving new requests after a positive
        /// response has been sent. The client may restart communication to ECUs any time where normal communication
        /// cannot be maintained by waiting P3max after the last positive or last negative response has been sent by the ECU.
        /// </summary>
        /// <param name="response"></param>
        /// <param name="sf"></param>
        /// <param name="awaitResponse"></param>
        /// <returns></returns>
        public MsgState ControlDTCSetting(out RespControlDTCSetting response, DTCSettingType sf, bool awaitResponse = true) => executeService(out response, SID.ControlDTCSetting, (byte)sf, null, awaitResponse);
        #endregion

        #region Response On Event

        public MsgState ResponseOnEvent(out RespResponseOnEvent response, ResponseOnEventType sf, byte eventWindowTime, byte[] data = null, bool awaitResponse = true)
        {
            // eventWindowTime is always the first data byte, and any event data follows it.
            var lst = new List<byte> { eventWindowTime };
            if (data != null) lst.AddRange(data);
            return executeService(out response, SID.ResponseOnEvent, (byte)sf, lst.ToArray(), awaitResponse);
        }
        #endregion

        #region Link Control

        public MsgState LinkControl(out RespLinkControl response, LinkControlType sf, byte[] data = null, bool awaitResponse = true) => executeService(out response, SID.LinkControl, (byte)sf, data, awaitResponse);

        #endregion

        #region Read Data By Identifier

        public MsgState ReadDataByIdentifier(out RespData response, ushort[] identifiers)
        {
            var lst = new List<byte>();
            // Each identifier becomes 2 bytes in order. An empty array sends the bare SID, and a
            // null array throws in the loop.
            foreach (var i in identifiers)
                lst.AddRange(((long)i).numToArray(2));
            return executeService(out response, SID.ReadDataByIdentifier, lst.ToArray());
        }

        #endregion

        #region Read Memory By Address

        /// <summary>
        /// This service allows the client to read data from the server memory by address.
        /// </summary>
        /// <returns></returns>
        public MsgState ReadMemoryByAddress(out RespData response, long address, long size)
        {
            var addrLen = numToByteLength(address);
            var sizeLen = numToByteLength(size);
            // One byte of the reply is taken by the response SID, so at most MaxMsgLen - 1 data
            // bytes fit.
            if (_isoTp != null && size > MaxMsgLen - 1)
                throw new ArgumentException($"Parameter must be <= {MaxMsgLen - 1}", nameof(size));
            // The high nibble is the size length and the low nibble the address length. For
            // example, address 0x80000000 with size 0x100 gives 0x24. The nibbles never overlap,
            // so + matches |.
            var lst = new List<byte> { (byte)((sizeLen << 4) + addrLen) };
            lst.AddRange(address.numToArray(addrLen));
            lst.AddRange(size.numToArray(sizeLen));
            return executeService(out response, SID.ReadMemoryByAddress, lst.ToArray());
        }

        #endregion

        #region Read Scaling Data By Identifier

        /// <summary>
        /// This service allows client to read from the server scaling information coded as an 
        /// unsigned number of 8 bits by an identifier.
        /// </summary>
        /// <returns></returns>
        public MsgState ReadScalingDataByIdentifier(out RespData response, ushort identifier)
        {
            var lst = new List<byte>();
            lst.AddRange(((long)identifier).numToArray(2));
            return executeService(out response, SID.ReadScalingDataByIdentifier, lst.ToArray());
        }

        #endregion

        #region Read Data By Periodic Identifier

        /// <summary>
        /// This service allows the client to request the server to transmit data identifier
        /// values with a specified periodic rate. The service primitive is generic in this 
        /// respect and is able to schedule the transmission of data records. The data 
        /// records which can be scheduled each ECU manufacturer defines these.
        /// </summary>
        /// <param name="response"></param>
        /// <param name="sf"></param>
        /// <param name="identifierIds"></param>
        /// <returns></returns>
        public MsgState ReadDataByPeriodicIdentifier(out RespData response, TransmissionModeType sf, byte[] identifierIds = null)
        {
            var lst = new List<byte> { (byte)sf };
            if (identifierIds != null)
                lst.AddRange(identifierIds);
            return executeService(out response, SID.ReadDataByPeriodicIdentifier, lst.ToArray());
        }

        #endregion

        #region Dynamically Define Data Identifier

        /// <summary>
        /// This service allows a client to dynamically define in a server a data identifier 
        /// that can be read at a later time via the ReadDataByIdentifier service. A data 
        /// identifier can either define a set of data identifiers values, which upon request
        /// are concatenated and transmitted as a positive response to the ReadDataByIdentifier
        /// service, or a data identifier can define a memory address, which upon request is 
        /// accessed and transmitted as a positive response to the ReadDataByIdentifier service.
        /// </summary>
        /// <returns></returns>
        public MsgState DynamicallyDefineDataIdentifierById(out RespDynamicallyDefine response, ushort dynId, SrcDataIdentifier[] src, bool awaitResponse = true)
        {
            // Accepts 0xF200 through 0xF3FF inclusive.
            if (dynId < 0xf200 || dynId > 0xf3ff)
                throw new ArgumentException("Parameter must be > 0xf200 and < 0xf3ff!", nameof(dynId));
            var lst = new List<byte>();
            lst.AddRange(((long)dynId).numToArray(2));
            foreach (var d in src)
                lst.AddRange(d.toArray());
            // Sub-function 0x01 defines the identifier from other data identifiers.
            return executeService(out response, SID.DynamicallyDefineDataIdentifier, 0x01, lst.ToArray(), awaitResponse);
        }
        public MsgState DynamicallyDefineDataIdentifierByAdr(out RespDynamicallyDefine response, ushort dynId, byte srcAdrLen, byte srcSizeLen, SrcDataMemory[] src, bool awaitResponse = true)
        {
            if (dynId < 0xf200 || dynId > 0xf3ff)
                throw new ArgumentException("Parameter must be > 0xf200 and < 0xf3ff!", nameof(dynId));
            // Both lengths share one format byte as nibbles, so each must fit in 4 bits.
            if (srcSizeLen > 0x0f)
                throw new ArgumentException("Parameter must be <= 0x0f!", nameof(srcSizeLen));
            if (srcAdrLen > 0x0f)
                throw new ArgumentException("Parameter must be <= 0x0f!", nameof(srcAdrLen));
            var lst = new List<byte>();
            lst.AddRange(((long)dynId).numToArray(2));
            lst.Add((byte)((srcSizeLen << 4) | srcAdrLen));
            foreach (var d in src)
                lst.AddRange(d.toArray(srcAdrLen, srcSizeLen));
            // Sub-function 0x02 defines the identifier from memory addresses. Every entry is
            // encoded with the same address and size lengths as the format byte.
            return executeService(out response, SID.DynamicallyDefineDataIdentifier, 0x02, lst.ToArray(), awaitResponse);
        }

        public MsgState DynamicallyClearDataIdentifier(out RespDynamicallyDefine response, ushort dynId, bool awaitResponse = true)
        {
            var lst = new List<byte>();
            lst.AddRange(((long)dynId).numToArray(2));
            // Sub-function 0x03 clears the dynamic identifier. No range check is made here.
            return executeService(out response, SID.DynamicallyDefineDataIdentifier, 0x03, lst.ToArray(), awaitResponse);
        }

        #endregion

        #region Write Data By Identifier

        /// <summary>
        /// This service allows the client to write information into the server.
        /// </summary>
        /// <returns></returns>
        public MsgState WriteDataByIdentifier(out RespIdentfier response, ushort identifier, byte[] data)
        {
            var lst = new List<byte>();
            lst.AddRange(((long)identifier).numToArray(2));
            // data is appended without a null check, so null throws from AddRange.
            lst.AddRange(data);
            return executeService(out response, SID.WriteDataByIdentifier, lst.ToArray());
        }

        #endregion

        #region Write Memory By Address

        /// <summary>
        /// This service allows the client to write information into the server at one or more 
        /// contiguous memory location(s) by address.
        /// </summary>
        public MsgState WriteMemoryByAddress(out RespWriteMemoryByAddress response, long address, long size, byte[] data)
        {
            var addrLen = numToByteLength(address);
            var sizeLen = numToByteLength(size);
            if (_isoTp != null && size > MaxMsgLen - 1)
                throw new ArgumentException($"Parameter must be <= {MaxMsgLen - 1}", nameof(size));
            // The format byte is built the same way as in ReadMemoryByAddress. The size bytes are
            // followed by the payload.
            var lst = new List<byte> { (byte)((sizeLen << 4) | addrLen) };
            lst.AddRange(address.numToArray(addrLen));
            lst.AddRange(size.numToArray(sizeLen));
            lst.AddRange(data);
            return executeService(out response, SID.WriteMemoryByAddress, lst.ToArray());
        }

        #endregion

        #region Clear Diagnostic Information

        /// <summary>
        /// Clears one (specific group of DTCs) or all DTCs (Group of DTC = 0xFFFFFF) that are supported by the server.
        /// </summary>
        /// <returns></returns>
        public MsgState ClearDiagnosticInformation(out RespBase response, uint groupOfDTC = 0xFFFFFF)
            => executeService(out response, SID.ClearDiagnosticInformation, ((long)groupOfDTC).numToArray(3));

        #endregion
        #region Read DTC Information
        public MsgState ReadDTCInformationCount(out RespDTCCount response, ReportDTCType sf, DTCStatusMaskType statusMask, ushort severityMask = 0)
        {
            // Only the four count-reporting sub-functions are accepted, and any other throws
            // before anything is sent.
            if (sf != ReportDTCType.ReportNumberOfDTCByStatusMask && sf != ReportDTCType.ReportNumberOfDTCBySeverityMaskRecord
                && sf != ReportDTCType.ReportNumberOfEmissionsOBDDTCByStatusMask && sf != ReportDTCType.ReportNumberOfMirrorMemoryDTCByStatusMask)
                throw new ArgumentException("wrong function call");
            var lst = new List<byte> { (byte)statusMask };
            // The severity mask is appended only when it is nonzero, so a zero mask sends just the
            // status mask.
            if (severityMask > 0) lst.AddRange(((long)severityMask).numToArray(2));
            return executeService(out response, SID.ReadDTCInformation, (byte)sf, lst.ToArray(), true);
        }

        public MsgState ReadDTCInformationRecords(out RespDTCRecords response, ReportDTCType sf, DTCStatusMaskType statusMask = 0)
        {
            var lst = new List<byte>();
            switch (sf)
            {
                // These three take a status mask byte. They then share the send path of the types
                // that carry no payload.
                case ReportDTCType.ReportDTCByStatusMask:
                case ReportDTCType.ReportMirrorMemoryDTCByStatusMask:
                case ReportDTCType.ReportEmissionsOBDDTCByStatusMask:
                    lst.Add((byte)statusMask);
                    goto case ReportDTCType.ReportSupportedDTC;
                case ReportDTCType.ReportSupportedDTC:
                case ReportDTCType.ReportFirstTestFailedDTC:
                case ReportDTCType.ReportFirstConfirmedDTC:
                case ReportDTCType.ReportMostRecentTestFailedDTC:
                case ReportDTCType.ReportMostRecentConfirmedDTC:
                case ReportDTCType.ReportDTCWithPermanentStatus:
                    return executeService(out response, SID.ReadDTCInformation, (byte)sf, lst.ToArray(), true);
                default:
                    throw new ArgumentException("wrong function call");
            }
        }

        public MsgState ReadDTCInformation(out RespSFBase response, ReportDTCType sf, uint groupOfDTC = 0, byte snapshotRecordNumber = 0, bool awaitResponse = true)
        {
            var lst = new List<byte>();
            // Snapshot identification carries no data after the sub-function.
            if (sf == ReportDTCType.ReportDTCSnapshotIdentification)
            { }
            else if (sf == ReportDTCType.ReportDTCSnapshotRecordByDTCNumber)
            {
                // This is a 3-byte DTC followed by the snapshot record number.
                lst.AddRange(((long)groupOfDTC).numToArray(3));
                lst.Add(snapshotRecordNumber);
            }
            else
                throw new ArgumentException("wrong function call");
            return executeService(out response, SID.ReadDTCInformation, (byte)sf, lst.ToArray(), awaitResponse);
        }

        #endregion

        #region Input Output Control By Identifier
        public MsgState InputOutputControlByIdentifier(out RespIdentfier response, ushort identifier)
            => executeService(out response, SID.InputOutputControlByIdentifier, ((long)identifier).numToArray(2));
        #endregion

        #region Request Download

        public MsgState RequestDownload(out RespRequestUpDownload response, long address, long size, byte adrAndLenFmt = 0, byte compressionMethod = 0, byte encryptionMethod = 0)
            => requestUpDwnload(out response, SID.RequestDownload, address, size, adrAndLenFmt, compressionMethod, encryptionMethod);

        #endregion

        #region Request Upload

        public MsgState RequestUpload(out RespRequestUpDownload response, long address, long size, byte adrAndLenFmt = 0, byte compressionMethod = 0, byte encryptionMethod = 0)
            => requestUpDwnload(out response, SID.RequestUpload, address, size, adrAndLenFmt, compressionMethod, encryptionMethod);

        private MsgState requestUpDwnload(out RespRequestUpDownload response, SID sid, long address, long size, byte adrAndLenFmt, byte compressionMethod, byte encryptionMethod)
        {
            if (sid != SID.RequestUpload && sid != SID.RequestDownload)
                throw new ArgumentException("Wrong service id", nameof(sid));
            if (compressionMethod > 0x0f)
                throw new ArgumentException("Parameter must be <= 0x0f!", nameof(compressionMethod));
            if (encryptionMethod > 0x0f)
                throw new ArgumentException("Parameter must be <= 0x0f!", nameof(encryptionMethod));
            // A zero format byte is derived from the values. For example, address 0x80000 with
            // size 0x2000 gives (2 << 4) | 4 = 0x24. A caller-supplied format is used as given,
            // even if the values do not fit it.
            if (adrAndLenFmt == 0)
                adrAndLenFmt = (byte)((numToByteLength(size) << 4) | numToByteLength(address));
            var lst = new List<byte>();
            // dataFormatIdentifier: compression in the high nibble, encryption in the low nibble,
            // so both must be at most 0x0F.
            lst.Add((byte)((compressionMethod << 4) | encryptionMethod));
            lst.Add(adrAndLenFmt);
            // The address uses the low nibble of the format as its byte count, and the size uses
            // the high nibble.
            lst.AddRange(address.numToArray(adrAndLenFmt & 0x0f));
            lst.AddRange(size.numToArray(adrAndLenFmt >> 4));
            return executeService(out response, sid, lst.ToArray());
        }

        #endregion

        #region Transfer Data

        public MsgState TransferData(out RespTransferData response, byte blockSequenceCounter, byte[] dataToDownload = null)
        {
            // The block sequence counter is always the first data byte, and it may be followed by
            // no data.
            var lst = new List<byte> { blockSequenceCounter };
            if (dataToDownload != null)
                lst.AddRange(dataToDownload);
            return executeService(out response, SID.TransferData, lst.ToArray());
        }
        #endregion

        #region Request Transfer Exit

        public MsgState RequestTransferExit(out RespData response, byte[] data = null) => executeService(out response, SID.RequestTransferExit, data);

        #endregion

        #region Request File Transfer

        public MsgState RequestFileTransfer(out RespBase response, ModeOfOperationType sf, string filePathAndName)
        {
            var lst = new List<byte> { (byte)sf };
            // The 2-byte length is the character count of the path. ASCII gives one byte per
            // character, so it matches the bytes that follow.
            lst.AddRange(((long)filePathAndName.Length).numToArray(2));
            lst.AddRange(Encoding.ASCII.GetBytes(filePathAndName));
            return executeService(out response, SID.RequestFileTransfer, lst.ToArray());
        }

        #endregion

        #region Routine Control

        public MsgState RoutineControl(out RespRoutineControl response, RoutineControlType sf, ushort routineIdentifier, byte[] routineControlOptionRecord = null, bool awaitResponse = true)
        {
            var lst = new List<byte>();
            lst.AddRange(((long)routineIdentifier).numToArray(2));
            if (routineControlOptionRecord != null)
                lst.AddRange(routineControlOptionRecord);
            return executeService(out response, SID.RoutineControl, (byte)sf, lst.ToArray(), awaitResponse);
        }

        public MsgState RoutineControl(out RespRoutineControl response, RoutineControlType sf, RoutineIdentifierType routineIdentifier, byte[] routineControlOptionRecord = null, bool awaitResponse = true)
            => RoutineControl(out response, sf, (ushort)routineIdentifier, routineControlOptionRecord, awaitResponse);

        #endregion

        #region ExecuteService

        /// <summary>
        /// This service executes methods defined by a service enum and cast the response to the given type
        /// </summary>
        public MsgState executeService<T>(out T response, SID service, byte subFunction, byte[] data = null, bool awaitResponse = true) where T : RespSFBase, new()
        {
            // The reply list exists only when a response is awaited. Without it, checkResp leaves
            // response null and session tracking is skipped.
            var lst = initOutMsg(awaitResponse, service, subFunction, data);
            List<byte> lst2 = awaitResponse ? new List<byte>() : null;
            // IsoTp present means CAN. Otherwise DoIP is used with P2Client as the timeout.
            var i = _isoTp != null
                ? _isoTp.sendRequest(_canProvider, lst, lst2, true)
                : DoIPClient.DiagnoseRequest((int)P2Client, lst, lst2);
            // A transport error is kept. Otherwise the reply's SID is checked and the reply is
            // parsed.
            i = checkResp<T>(i, out response, lst, lst2);
            // Runs only after parsing, so the session changes only when a reply actually came
            // back.
            handleSessionChanges(i, response, subFunction);
            return i;
        }

        /// <summary>
        /// This service executes methods defined by a service enum and cast the response to the given type
        /// </summary>
        public MsgState executeService<T>(out T response, SID service, byte[] data = null) where T : RespBase, new()
        {
            // There is no sub-function byte, so no suppress flag can be set, and a reply is always
            // collected.
            var lst = new List<byte> { (byte)service };
            var lst2 = new List<byte>();
            if (data != null)
                lst.AddRange(data);
            var i = _isoTp != null
                ? _isoTp.sendRequest(_canProvider, lst, lst2, true)
                : DoIPClient.DiagnoseRequest((int)P2Client, lst, lst2);
            i = checkResp(i, out response, lst, lst2);
            // The first data byte stands in for the sub-function. It matters only if
            // DiagnosticSessionControl is sent through this overload, where it becomes the new
            // session.
            handleSessionChanges(i, response, data == null ? (byte)0xff : data[0]);
            return i;
        }

        private void handleSessionChanges(MsgState state, RespBase response, byte subFunction)
        {
            // Nothing is recorded for transport errors or when no reply was parsed.
            if (state != MsgState.Idle || response == null)
                return;
            // Stamped on every parsed reply, including a negative one. TickCount wraps, so elapsed
            // time should be taken by subtraction.
            mLastHandledMessage = Environment.TickCount;
            if (response.ServiceID != SID.DiagnosticSessionControl && response.ServiceID != SID.ECUReset)
                return;

            // The tracked session changes only when ErrorCode is 0.
            if (response.ErrorCode == 0)
                switch (response.ServiceID)
                {
                    case SID.DiagnosticSessionControl:
                        // The requested sub-function becomes the current session. For example,
                        // 0x03 is recorded as 3.
                        CurrentDiagSession = subFunction;
                        var resp = (RespSession)response;
                        Log.Debug($"{response.ServiceID} P2SevrerMax={resp.P2ServerMax} P2ExServerMax={resp.P2ExServerMax}");
                        break;
                    case SID.ECUReset:
                        // A successful reset puts the ECU back into the default session.
                        CurrentDiagSession = 1;
                        break;
                }
        }

        #endregion

        #endregion
    }
}
