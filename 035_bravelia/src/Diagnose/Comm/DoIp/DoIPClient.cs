/*
 * Implements the tester side of DoIP (ISO 13400) over UDP and TCP. Each DoIPClient owns one UDP
 * and one TCP Communicator to a single entity on port 13400. It sends requests as BaseFrame,
 * SrcFrame or SrcDstFrame byte arrays and gets replies through OnResponseReceived, which hands
 * them to waiting callers as RespBase subclasses. Static members keep a table of usable local
 * network addresses, refreshed on system network changes, and run vehicle discovery:
 * StartListenToEntityAnnouncement must be called before any VehicleIdRequest, and each newly
 * announced entity gets its own DoIPClient whose status and power mode are queried before
 * EntityAnnounced is raised. Sent and discovered frames are also logged to DoIPFrameQueue, and
 * diagnostic payloads to UDSFrameQueue.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Text;

using bravelia.Comm;
using bravelia.Helpers;

namespace bravelia.Diagnose.Comm.DoIp
{
    /// <summary>
    /// Instances are independent connections, while the static state (Interfaces, Entities and the
    /// announcement listener) is shared by all of them and guarded by locks on Interfaces, Entities
    /// and oDiscoverySync.
    /// </summary>
    public sealed class DoIPClient : DoIPBase
    {
        public const ushort DefaultTesterAdr = 0x0E80; // 3712
        public const ushort DefaultEntityAdr = 0x1000; // 4096

        /// <summary>
        /// The enum values double as indexes into mComms: buildClient adds the UDP communicator
        /// first (index 0) and the TCP one second (index 1), so reordering either breaks getComm.
        /// </summary>
        private enum comms { UDP, TCP }

        /// <summary>
        /// Single process-wide listener for vehicle announcements and identification replies; it is
        /// replaced or cleared only while oDiscoverySync is held.
        /// </summary>
        private static Communicator mEntityAnnouncementComm;
        private static readonly object oDiscoverySync;

        public readonly IPEndPoint RemoteEp;
        public readonly IPAddress LocalIp;
        public readonly ushort SrcAdr;
        private ushort mDstAdr;
        public readonly Activation ActivationType;
        /// <summary>
        /// Keyed by a display string of the form "interface name - IPv4 or IPv6 - (address)", and
        /// the SortedDictionary keeps entries in key order. updateInterfaceInfos rebuilds it in
        /// full each time.
        /// </summary>
        public static readonly IDictionary<string, Tuple<IPAddress, NetworkInterface>> Interfaces;
        /// <summary>
        /// Discovered entities keyed by VehicleIdResponse.Key; filled by entityDiscoveryReceive and
        /// emptied by StopListenToEntityAnnouncement.
        /// </summary>
        public static readonly IDictionary<string, EntityData> Entities;

        /// <summary>
        /// Unlike SrcAdr, the target address can change after construction; DiagnoseRequest reads
        /// it on each call, both for the outgoing frame and for logging the reply.
        /// </summary>
        public ushort DstAdr { get => mDstAdr;
            set => mDstAdr = value;
        }

        /// <summary>
        /// Runs once before first use of the type: it fills Interfaces immediately, then keeps it
        /// current by rebuilding it whenever the OS reports an address or availability change.
        /// </summary>
        static DoIPClient()
        {
            oDiscoverySync = new object();
            Interfaces = new SortedDictionary<string, Tuple<IPAddress, NetworkInterface>>();
            Entities = new Dictionary<string, EntityData>();

            updateInterfaceInfos();
            NetworkChange.NetworkAvailabilityChanged += NetworkChange_NetworkAvailabilityChanged;
            NetworkChange.NetworkAddressChanged += NetworkChange_NetworkAddressChanged;
        }

        /// <summary>
        /// The remote port is fixed to 13400 whatever the caller passes. Sockets are created right
        /// away by buildClient, but no routing activation is sent here.
        /// </summary>
        public DoIPClient(IPAddress remoteIp, IPAddress localIp,
            Activation activationType = Activation.Default,
            ushort srcAdr = DefaultTesterAdr,
            ushort dstAdr = DefaultEntityAdr,
            ProtocolVersion version = ProtocolVersion.ISO_13400_2019) : base(version)
        {
            LocalIp = localIp;
            ActivationType = activationType;
            SrcAdr = srcAdr;
            DstAdr = dstAdr;
            RemoteEp = new IPEndPoint(remoteIp, 13400);

            buildClient(localIp);
        }

        /// <summary>
        /// Raised with a null sender after every rebuild of Interfaces, including the one in the
        /// static constructor.
        /// </summary>
        public static event EventHandler NetworkInterfaceChanged;

        /// <summary>
        /// Raised from the listener's receive callback, with the announcement Communicator as
        /// sender. It fires only for entities not seen before, and only after their client was
        /// built and queried.
        /// </summary>
        public static event EventHandler<AnnoncementEventArgs> EntityAnnounced;

        private static void NetworkChange_NetworkAddressChanged(object sender, EventArgs e)
            => updateInterfaceInfos();

        private static void NetworkChange_NetworkAvailabilityChanged(object sender, NetworkAvailabilityEventArgs e)
            => updateInterfaceInfos();

        /// <summary>
        /// Collects addresses usable as local endpoints: interfaces that are up and not loopback,
        /// unicast addresses whose duplicate address detection state is Preferred, and IPv4 or IPv6
        /// only. Each address maps to its interface.
        /// </summary>
        private static IDictionary<IPAddress, NetworkInterface> getIps()
        {
            Dictionary<IPAddress, NetworkInterface> ips = new Dictionary<IPAddress, NetworkInterface>();

            foreach (NetworkInterface niface in NetworkInterface.GetAllNetworkInterfaces())
            {
                if (niface.OperationalStatus == OperationalStatus.Up &&
                    niface.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                {
                    IPInterfaceProperties ipInterface = niface.GetIPProperties();

                    if (ipInterface != null)
                    {
                        foreach (UnicastIPAddressInformation ip in ipInterface.UnicastAddresses)
                        {
                            if (ip.DuplicateAddressDetectionState == DuplicateAddressDetectionState.Preferred)
                            {
                                AddressFamily af = ip.Address.AddressFamily;
                                if (af == AddressFamily.InterNetwork || af == AddressFamily.InterNetworkV6)
                                    ips.Add(ip.Address, niface);
                            }
                        }
                    }
                }
            }
            return ips;
        }

        /// <summary>
        /// Clears and refills Interfaces under its lock, so readers that also lock it never see a
        /// half-built table. The event is raised after the lock is released.
        /// </summary>
        private static void updateInterfaceInfos()
        {
            lock (Interfaces)
            {
                Interfaces.Clear();
                foreach (KeyValuePair<IPAddress, NetworkInterface> kv in getIps())
                {
                    // Anything that is not IPv4 is labelled IPv6, which matches getIps letting
                    // only those two families through.
                    string ipType = kv.Key.AddressFamily == AddressFamily.InterNetwork ? "IPv4" : "IPv6";
                    Interfaces[$"{kv.Value.Name} - {ipType} - ({kv.Key})"] =
                        new Tuple<IPAddress, NetworkInterface>(kv.Key, kv.Value);
                }
            }
            NetworkInterfaceChanged?.Invoke(null, EventArgs.Empty);
        }

        /// <summary>
        /// The UDP socket takes the remote address family and is bound to the given local address
        /// with port 0, so the OS picks the port; the TCP socket is built for RemoteEp. The order
        /// of the two Add calls fixes the comms indexes.
        /// </summary>
        private void buildClient(IPAddress adr)
        {
            Socket udpSocket = new Socket(RemoteEp.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
            mComms.Add(new Communicator(udpSocket, receive, new IPEndPoint(adr, 0), true));
            TcpSocketWithTimeout tcpSocket = new TcpSocketWithTimeout(RemoteEp, 200, 32, true);
            mComms.Add(new Communicator(tcpSocket, receive, null, true));
        }

        /// <summary>
        /// Returns the communicator for the given transport, first rebuilding a missing socket: a
        /// new TCP socket to TcpRemoteEP, the receive callback re-registered, then routing
        /// activation. If activation does not answer Ok with RoutingActivated, or anything throws,
        /// the socket is disposed and left null, so callers must check comm.Socket.
        /// </summary>
        private Communicator getComm(comms e)
        {
            Communicator comm = mComms[(int)e];
            if (comm.Socket == null)
            {
                try
                {
                    comm.Socket = new TcpSocketWithTimeout(comm.TcpRemoteEP, 200, 32, true);
                    comm.setReceiveCallback(receive);

                    // RoutingActivation calls getComm(TCP) itself; by then Socket has just been
                    // set, so that inner call returns at once instead of recursing.
                    if (RoutingActivation(out RoutingActivationResponse response,
                            ActivationType) != ResponseState.Ok ||
                        response.ActivationResult != ActivationCode.RoutingActivated)
                    {
                        comm.Socket?.Dispose();
                        comm.Socket = null;
                    }
                }
                catch
                {
                    comm.Socket?.Dispose();
                    comm.Socket = null;
                }
            }
            return comm;
        }

        /// <summary>
        /// Dispatches frames after the base class has handled them. Replies that a caller waits for
        /// are passed on through comm.Event with the matching ResponseState, while diagnostic
        /// messages and alive checks are answered here directly.
        /// </summary>
        public override void OnResponseReceived(Communicator comm, EndPoint sender, BaseFrame frame)
        {
            base.OnResponseReceived(comm, sender, frame);

            switch (frame.Type)
            {
                case DoIPType.DiagnosticMessageAck:
                    comm.Event.OnReceived(ResponseState.Ack, frame);
                    break;
                case DoIPType.DiagnosticMessageNack:
                    comm.Event.OnReceived(ResponseState.Nack, frame);
                    break;
                case DoIPType.EntityStatusResponse:
                case DoIPType.DiagnosticPowerModeResponse:
                    comm.Event.OnReceived(ResponseState.Ok, frame);
                    break;
                // The ack payload starts with the code byte 0, and the received data follows when
                // ReflectDiagMessageOnAcknowledge is set. Source and target are swapped, so a
                // message from 0x1000 to 0x0E80 is acknowledged from 0x0E80 to 0x1000.
                case DoIPType.DiagnosticMessage:
                    SrcDstFrame dfrm = (SrcDstFrame)frame;
                    List<byte> data = new List<byte>
                    {
                        0
                    };
                    if (ReflectDiagMessageOnAcknowledge)
                        data.AddRange(frame.Data);
                    SrcDstFrame ack = new SrcDstFrame(mVersion, DoIPType.DiagnosticMessageAck, dfrm.DstAdr, dfrm.SrcAdr,
                        comm.Socket.SocketType, comm.Socket.LocalEndPoint, data.ToArray(), true);
                    comm.Socket.Send(ack.ToArray());
                    DoIPFrameQueue.Instance.enqueueFrame(ack);
                    comm.Event.OnReceived(ResponseState.Ok, frame);
                    break;
                case DoIPType.VehicleIdResponse:
                    VehicleIdResponse response = new VehicleIdResponse
                    {
                        Frame = frame
                    };
                    break;
                case DoIPType.RoutingActivationResponse:
                    SrcDstFrame sdfrm = (SrcDstFrame)frame;
                    comm.Event.OnReceived(ResponseState.Ok, frame);
                    break;
                // The alive check response carries only this client's SrcAdr and is sent to
                // RemoteEp, not to the endpoint the request came from.
                case DoIPType.AliveCheckRequest:
                    SrcFrame check = new SrcFrame(mVersion, DoIPType.AliveCheckResponse, SrcAdr,
                        comm.Socket.SocketType, sender, null, true);
                    comm.sendTo(check, RemoteEp);
                    DoIPFrameQueue.Instance.enqueueFrame(check);
                    break;
                case DoIPType.RoutingActivationRequest:
                    break;
            }
        }

        /// <summary>
        /// Like getComm, it rebuilds a missing socket and activates routing, but it reports failure
        /// as a result: Nack when activation is not Ok, Timeout when building or activating throws.
        /// Unlike getComm, it does not check the ActivationResult code.
        /// </summary>
        private ResponseState sendWithReconnect<TResponse>(Communicator comm, BaseFrame frame, int timeout,
            EndPoint remoteEP, out TResponse response) where TResponse : RespBase, new()
        {
            response = default(TResponse);
            if (comm.Socket == null)
            {
                // try reconnect
                try
                {
                    comm.Socket = new TcpSocketWithTimeout(comm.TcpRemoteEP, 200, 32, true);
                    comm.setReceiveCallback(receive);
                    if (RoutingActivation(out RoutingActivationResponse rar, ActivationType) != ResponseState.Ok)
                    {
                        return ResponseState.Nack;
                    }
                }
                catch
                {
                    return ResponseState.Timeout;
                }
            }

            return sendAndWait(comm, frame, timeout, remoteEP, out response);
        }

        /// <summary>
        /// Static receive callback for the announcement listener. It ends the pending UDP receive,
        /// splits the bytes into frames with tryAcquire, re-arms the receive, and then handles each
        /// frame. Any exception is swallowed, including one from a socket disposed by
        /// StopListenToEntityAnnouncement.
        /// </summary>
        private static void entityDiscoveryReceive(IAsyncResult e)
        {
            try
            {
                Communicator comm = (Communicator)e.AsyncState;
                // The wildcard endpoint must match the socket's address family; EndReceiveFrom
                // replaces it with the actual sender.
                EndPoint ip = new IPEndPoint(comm.Socket.AddressFamily == AddressFamily.InterNetwork ?
                    IPAddress.Any : IPAddress.IPv6Any, 0);
                int bytesRead = comm.Socket.EndReceiveFrom(e, ref ip);
                List<BaseFrame> frames = new List<BaseFrame>();
                // The receive is re-armed only when bytes arrived, and the finally keeps listening
                // even if frame parsing throws.
                if (bytesRead > 0)
                {
                    comm.BytesReceived += bytesRead;
                    try
                    {
                        while (tryAcquire(comm, ip, out BaseFrame frame))
                        {
                            frames.Add(frame);
                        }
                    }
                    finally
                    {
                        comm.setReceiveCallback(entityDiscoveryReceive); // continue receive
                    }
                }
                foreach (BaseFrame frame in frames)
                {
                    DoIPFrameQueue.Instance.enqueueFrame(frame);
                    if (frame.Type == DoIPType.VehicleIdResponse)
                    {
                        VehicleIdResponse response = new VehicleIdResponse { Frame = frame };
                        lock (Entities)
                        {
                            // A known entity only gets its identification data refreshed; no event
                            // is raised for it again.
                            if (Entities.TryGetValue(response.Key, out EntityData data))
                            {
                                // already present, update
                                data.VehicleId = response;
                            }
                            else
                            {
                                data = new EntityData(response);
                                AnnoncementEventArgs anneoncement = new AnnoncementEventArgs(data);

                                // get client info, gets more detailed info
                                lock (Interfaces)
                                {
                                    try
                                    {
                                        IPAddress localEp = ((IPEndPoint)comm.Socket.LocalEndPoint).Address;
                                        // Each new client gets its own tester address, the default
                                        // plus the current entity count: with two entities stored,
                                        // the third is created with 0x0E80 + 2 = 0x0E82. Holding
                                        // the Interfaces lock keeps updateInterfaceInfos from
                                        // rebuilding the table while the client is set up.
                                        data.Client = new DoIPClient(((IPEndPoint)ip).Address, localEp,
                                            Activation.Default, (ushort)(DefaultTesterAdr + Entities.Count));
                                        // Both queries run synchronously over the new client's UDP
                                        // socket before the entity is stored, so this callback
                                        // blocks until they finish.
                                        data.Client.EntityStatus(out data.EntityStatus);
                                        data.Client.DiagnosticPowerMode(out data.PowerMode);
                                        Entities[data.VehicleId.Key] = data;
                                    }
                                    catch
                                    {
                                        // If constructing or querying throws, the entity is not
                                        // stored, no event is raised, and the next frame is
                                        // processed.
                                        continue; // invalid
                                    }
                                }
                                EntityAnnounced?.Invoke(comm, anneoncement);
                            }
                        }
                    }
                }
            }
            catch
            {
                // no data or aborted
            }
        }

        /// <summary>
        /// Replaces any earlier listener with a broadcast socket bound to localIp and the given
        /// port. The local address also sets the address family and, later, the broadcast target of
        /// VehicleIdRequest.
        /// </summary>
        public static void StartListenToEntityAnnouncement(IPAddress localIp, ushort port = 13400)
        {
            lock (oDiscoverySync)
            {
                mEntityAnnouncementComm?.Dispose();
                mEntityAnnouncementComm = new Communicator(createBroadcastSocket(localIp.AddressFamily),
                    entityDiscoveryReceive, new IPEndPoint(localIp, port), true);
            }
        }

        /// <summary>
        /// Also disposes every discovered EntityData and empties Entities, so a later start
        /// rediscovers from scratch and raises EntityAnnounced again.
        /// </summary>
        public static void StopListenToEntityAnnouncement()
        {
            lock (oDiscoverySync)
            {
                mEntityAnnouncementComm?.Dispose();
                mEntityAnnouncementComm = null;
                lock(Entities)
                { 
                    foreach(EntityData data in Entities.Values)
                        data.Dispose();
                    Entities.Clear(); 
                }
            }
        }

        /// <summary>
        /// Broadcasts one vehicle identification request from the listener socket, so replies
        /// arrive at entityDiscoveryReceive. Throws InvalidOperationException when no listener was
        /// started.
        /// </summary>
        private static void sendVehicleIdRequest(ProtocolVersion version,
            ushort remotPort, string vin = null, byte[] eid = null)
        {
            lock (oDiscoverySync)
            {
                if (mEntityAnnouncementComm == null)
                {
                    throw new InvalidOperationException("Missing prior call to StartListenToEntityAnnouncement");
                }
                // A non-empty VIN wins over an EID; with neither, a plain request with an empty
                // payload is sent. The VIN goes out as its ASCII bytes and the EID as given.
                DoIPType type = string.IsNullOrEmpty(vin) ? (eid != null ?
                    DoIPType.VehicleIdRequestEID : DoIPType.VehicleIdRequest) : DoIPType.VehicleIdRequestVIN;
                List<byte> vinList = new List<byte>();
                switch (type)
                {
                    case DoIPType.VehicleIdRequestEID:
                        vinList.AddRange(eid);
                        break;
                    case DoIPType.VehicleIdRequestVIN:
                        vinList.AddRange(Encoding.ASCII.GetBytes(vin));
                        break;
                }
                Communicator comm = mEntityAnnouncementComm;
                BaseFrame frame = new BaseFrame(version, type, comm.Socket.SocketType,
                    comm.Socket.LocalEndPoint, vinList.ToArray(), true);
                DoIPFrameQueue.Instance.enqueueFrame(frame);
                // The destination is the broadcast address derived from the listener's local
                // endpoint, at remotPort.
                comm.sendTo(frame, new IPEndPoint(getBroadcastIp((IPEndPoint)comm.Socket.LocalEndPoint), remotPort));
            }
        }

        /// <summary>
        /// send vehicle id request message via udp
        /// </summary>
        public static void VehicleIdRequest(ProtocolVersion version,
            ushort remotePort = 13400)
            => sendVehicleIdRequest(version, remotePort);

        /// <summary>
        /// send vehicle id request message via udp
        /// </summary>
        public static void VehicleIdRequest(ProtocolVersion version, string VIN,
            ushort remotePort = 13400)
            => sendVehicleIdRequest(version, remotePort, VIN);

        /// <summary>
        /// send vehicle id request message via udp
        /// </summary>
        public static void VehicleIdRequest(ProtocolVersion version, byte[] EID,
            ushort remotePort = 13400)
            => sendVehicleIdRequest(version, remotePort, null, EID);

        /// <summary>
        /// Sends an entity status request over the UDP communicator to RemoteEp and waits for the
        /// EntityStatusResponse. A timeout of 0 or less falls back to the inherited Timeout.
        /// </summary>
        public ResponseState EntityStatus(out EntityStatusResponse response, int timeout = 0)
        {
            Communicator comm = getComm(comms.UDP);
            BaseFrame frame = new BaseFrame(mVersion, DoIPType.EntityStatusRequest,
                comm.Socket.SocketType, comm.Socket.LocalEndPoint, null, true);
            return sendAndWait<EntityStatusResponse>(comm,
                frame, timeout > 0 ? timeout : Timeout, RemoteEp, out response);
        }

        /// <summary>
        /// Same flow as EntityStatus, for the diagnostic power mode.
        /// </summary>
        public ResponseState DiagnosticPowerMode(out DiagnosticPowerModeResponse response, int timeout = 0)
        {
            Communicator comm = getComm(comms.UDP);
            BaseFrame frame = new BaseFrame(mVersion, DoIPType.DiagnosticPowerModeRequest,
                comm.Socket.SocketType, comm.Socket.LocalEndPoint, null, true);
            return sendAndWait<DiagnosticPowerModeResponse>(comm,
                frame, timeout > 0 ? timeout : Timeout, RemoteEp, out response);
        }

        /// <summary>
        /// The payload is 9 bytes: the activation type, then each reserved value as 4 bytes.
        /// SrcFrame prefixes the 2-byte source address, so the header length field is 11.
        /// </summary>
        public ResponseState RoutingActivation(out RoutingActivationResponse response,
            Activation type = Activation.Default, uint reservedByIso = 0, uint reservedByOEM = 0, int timeout = 0)
        {
            List<byte> data = new List<byte>();
            data.Add((byte)type);
            data.AddRange(((long)reservedByIso).numToArray(4));
            data.AddRange(((long)reservedByOEM).numToArray(4));
            Communicator comm = getComm(comms.TCP);
            SrcFrame frame = new SrcFrame(mVersion, DoIPType.RoutingActivationRequest, SrcAdr,
                comm.Socket.SocketType, comm.Socket.LocalEndPoint, data.ToArray(), true);
            return sendAndWait<RoutingActivationResponse>(comm,
                frame, timeout > 0 ? timeout : Timeout, RemoteEp, out response);
        }

        /// <summary>
        /// Logs the request to the UDS queue before anything is sent, then returns ErrTimeout at
        /// once if the TCP socket could not be rebuilt and activated.
        /// </summary>
        public MsgState DiagnoseRequest(int p2Client, List<byte> reqData, List<byte> resData)
        {
            UDS.UDSFrameQueue.Instance.enqueueFrame(new UDS.UDSFrame(SrcAdr, reqData.ToArray(), true));

            Communicator comm = getComm(comms.TCP);
            if (comm.Socket == null)
            {
                return MsgState.ErrTimeout;
            }

            SrcDstFrame frame = new SrcDstFrame(mVersion, DoIPType.DiagnosticMessage, SrcAdr, DstAdr,
            comm.Socket.SocketType, comm.Socket.LocalEndPoint, reqData.ToArray(), true);
            ResponseState state = sendWithReconnect(comm, frame, p2Client, RemoteEp, out DiagnosticMessage response);
            // Only Ok counts as success and copies the reply data into resData. Ack and Nack both
            // map to ErrGeneric, and any state not listed throws NotSupportedException.
            switch (state)
            {
                case ResponseState.Ok:
                    byte[] data = response.Frame.Data;
                    UDS.UDSFrameQueue.Instance.enqueueFrame(new UDS.UDSFrame(DstAdr, data, false));
                    resData.AddRange(data);
                    return MsgState.Success;
                case ResponseState.Nack:
                case ResponseState.Ack:
                    return MsgState.ErrGeneric;
                case ResponseState.Timeout:
                    return MsgState.ErrTimeout;
                case ResponseState.SendFailed:
                    return MsgState.ErrSendRequest;
                default:
                    throw new NotSupportedException(state.ToString());
            }
        }
    }

    /// <summary>
    /// Generic DoIP frame: version, payload type, transport and sender endpoint, plus the payload
    /// bytes.
    /// </summary>
    public class BaseFrame : Frame
    {
        public readonly EndPoint Sender;
        private ProtocolVersion mVersion;
        private DoIPType mType;
        private SocketType mSocketType;

        public ProtocolVersion Version { get => mVersion; internal set => mVersion = value; }
        public DoIPType Type { get => mType; internal set => mType = value; }
        public SocketType SocketType { get => mSocketType; internal set => mSocketType = value; }
        /// <summary>
        /// Type 0 and a diagnostic message negative acknowledgement count as errors.
        /// </summary>
        public bool IsError => (ushort)Type == 0 || Type == DoIPType.DiagnosticMessageNack;

        public BaseFrame(ProtocolVersion version, DoIPType type, SocketType socketType,
            EndPoint sender, byte[] data = null, bool isMasterFrame = false)
            : base(isMasterFrame)
        {
            Version = version;
            Sender = sender;
            SocketType = socketType;
            Type = type;
            // A null payload becomes an empty array, so Data.Length and ToArray work for requests
            // without a payload.
            Data = data ?? new byte[] { };
        }

        /// <summary>
        /// Builds the 8-byte generic header: version, its bitwise inverse, the payload type in 2
        /// bytes and the given payload length in 4 bytes. Subclasses pass a length that includes
        /// their address bytes.
        /// </summary>
        protected internal IList<byte> buildHeader(int dataLength)
        {
            List<byte> data = new List<byte>
            {
                (byte)Version,
                (byte)~(byte)Version
            };
            data.AddRange(((long)(ushort)Type).numToArray(2));
            data.AddRange(((long)dataLength).numToArray(4));
            return data.ToArray();
        }

        public virtual byte[] ToArray()
        {
            List<byte> data = new List<byte>(buildHeader(Data.Length));
            data.AddRange(Data);
            return data.ToArray();
        }

        public override string ToString()
        {
            return $"{Version} {Type} {BitConverter.ToString(Data)}";
        }

        /// <summary>
        /// Fills a nine-field template: timestamp, sender with UDP or TCP, version, type, source
        /// and target address in hex (empty when the frame has none), data length, hex data and
        /// ASCII data.
        /// </summary>
        private string formatFrame(string template, char delimiter)
        {
            return string.Format(template,
                getTimeStr(0),
                $"{Sender} ({(SocketType == SocketType.Dgram ? "UDP" : "TCP")})",
                Version.ToString(),
                Type.ToString(),
                (this as SrcFrame)?.SrcAdr.ToString("X") ?? string.Empty,
                (this as SrcDstFrame)?.DstAdr.ToString("X") ?? string.Empty,
                Data.Length.ToString(),
                getDataStr(),
                getDataASCIIStr(delimiter)
            );
        }

        /// <summary>
        /// Fields are separated by semicolons, and every field except the timestamp and the length
        /// is quoted.
        /// </summary>
        public override string toCSV()
            => formatFrame(@"{0};""{1}"";""{2}"";""{3}"";""{4}"";""{5}"";{6};""{7}"";""{8}""", '"');

        public override string toClipboard()
            => formatFrame("{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}\t{8}", '\t');

    }

    public class SrcFrame : BaseFrame
    {
        public readonly ushort SrcAdr;

        public SrcFrame(ProtocolVersion version, DoIPType type, ushort srcAdr,
            SocketType socketType, EndPoint sender, byte[] data = null, bool isMasterFrame = false)
            : base(version, type, socketType, sender, data, isMasterFrame)
        {
            SrcAdr = srcAdr;
        }

        /// <summary>
        /// The header length counts the 2 address bytes, so 3 data bytes give 5.
        /// </summary>
        public override byte[] ToArray()
        {
            List<byte> data = new List<byte>(buildHeader(Data.Length + 2));
            data.AddRange(((long)SrcAdr).numToArray(2));
            data.AddRange(Data);
            return data.ToArray();
        }

        public override string ToString()
        {
            return $"{Version} {Type} Src:{SrcAdr:X} {BitConverter.ToString(Data)}";
        }
    }

    public class SrcDstFrame : SrcFrame
    {
        public readonly ushort DstAdr;

        public SrcDstFrame(ProtocolVersion version, DoIPType type, ushort srcAdr, ushort dstAdr,
            SocketType socketType, EndPoint sender, byte[] data = null, bool isMasterFrame = false)
            : base(version, type, srcAdr, socketType, sender, data, isMasterFrame)
        {
            DstAdr = dstAdr;
        }

        /// <summary>
        /// Source then target address come before the data, so 3 data bytes give a header length of
        /// 7.
        /// </summary>
        public override byte[] ToArray()
        {
            List<byte> data = new List<byte>(buildHeader(Data.Length + 4));
            data.AddRange(((long)SrcAdr).numToArray(2));
            data.AddRange(((long)DstAdr).numToArray(2));
            data.AddRange(Data);
            return data.ToArray();
        }

        public override string ToString()
        {
            return $"{Type} Src:{SrcAdr:X} Dst:{DstAdr:X} {BitConverter.ToString(Data)}";
        }
    }

    /// <summary>
    /// Frame is set by the waiting code when the reply arrives, and the derived classes read their
    /// fields from Frame.Data.
    /// </summary>
    public class RespBase
    {
        private BaseFrame mFrame;
        public BaseFrame Frame { get => mFrame; internal set => mFrame = value; }
    }

    public sealed class RoutingActivationResponse : RespBase
    {
        public ActivationCode ActivationResult => (ActivationCode)Frame.Data[0];
    }

    /// <summary>
    /// Reads fixed offsets with no length checks: node type, max sockets, open sockets, then the
    /// 4-byte max data size from offset 3. A full reply therefore needs at least 7 data bytes.
    /// </summary>
    public sealed class EntityStatusResponse : RespBase
    {
        public NodeType NodeType => (NodeType)Frame.Data[0];
        public byte MaxSockets => Frame.Data[1];
        public byte OpenSockets => Frame.Data[2];
        public uint MaxDataSize
        {
            get
            {
                int pos = 3;
                return (uint)Frame.Data.arrayToNum(ref pos, 4);
            }
        }
    }

    public sealed class DiagnosticPowerModeResponse : RespBase
    {
        public PowerMode PowerMode => (PowerMode)Frame.Data[0];
    }

    /// <summary>
    /// Decodes a vehicle identification reply by fixed offsets: VIN in bytes 0-16, logical address
    /// 17-18, EID 19-24, GID 25-30, further action 31, sync status 32. Each accessor checks the
    /// length and returns an empty value, 0 or Unknown when its bytes are missing.
    /// </summary>
    public sealed class VehicleIdResponse : RespBase
    {
        public string VIN => (17 <= Frame.Data.Length) ?
            Encoding.ASCII.GetString(Frame.Data, 0, 17) : string.Empty;

        public ushort LogicalAdr
        {
            get
            {
                int pos = 17;
                return (ushort)(pos + 2 <= Frame.Data.Length ? Frame.Data.arrayToNum(ref pos, 2) : 0);
            }
        }

        public byte[] EID
        {
            get
            {
                int start = 19;
                if (start + 6 <= Frame.Data.Length)
                {
                    byte[] eid = new byte[6];
                    Buffer.BlockCopy(Frame.Data, start, eid, 0, eid.Length);
                    return eid;
                }
                return new byte[] { };
            }
        }

        public byte[] GID
        {
            get
            {
                int start = 25;
                if (start + 6 <= Frame.Data.Length)
                {
                    byte[] gid = new byte[6];
                    Buffer.BlockCopy(Frame.Data, start, gid, 0, gid.Length);
                    return gid;
                }
                return new byte[] { };
            }
        }

        /// <summary>
        /// Index 31 needs at least 32 bytes, so a 32-byte payload gives a further action but an
        /// Unknown sync status.
        /// </summary>
        public ActionType FurtherAction => (31 >= Frame.Data.Length) ?
            ActionType.Unknown : (ActionType)Frame.Data[31];

        public SynchStatus SynchronizationStatus => (32 >= Frame.Data.Length) ?
            SynchStatus.Unknown : (SynchStatus)Frame.Data[32];

        /// <summary>
        /// The sender endpoint text directly followed by the decimal logical address, with no
        /// separator; this is the key used for Entities.
        /// </summary>
        public string Key => Frame.Sender.ToString() + LogicalAdr.ToString();
    }

}
