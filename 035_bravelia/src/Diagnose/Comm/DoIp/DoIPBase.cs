/*
 * Holds the DoIP transport logic shared by derived endpoints: a list of Communicators, UDP
 * broadcast or IPv6 multicast sockets, frame parsing and request/reply matching. Incoming bytes go
 * from the socket callback receive to tryAcquire, which cuts complete frames out of a
 * Communicator's buffer. Each frame then goes to OnResponseReceived, which derived classes
 * override to dispatch it. sendAndWait resets a Communicator's ResponseEvent, sends, and blocks
 * until ResponseEvent.OnReceived reports Ok or Nack or the timeout passes. The most recent
 * negative acknowledgement codes are kept per instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using bravelia.ASAP2;
using bravelia.Helpers;
using bravelia.Comm;
using System.Windows.Forms;

#pragma warning disable 1591 

namespace bravelia.Diagnose.Comm.DoIp
{
    #region "DoIPBase"

    public abstract partial class DoIPBase : IDisposable
    {
        #region "Fields"

        /// <summary>
        /// IPv6 all-nodes link-local multicast group; IPv6 uses it wherever IPv4 uses a broadcast
        /// address.
        /// </summary>
        static readonly IPAddress mMulticastAdr = IPAddress.Parse("FF02::1");
        public const ushort DefaultPort = 13400, DefaultTLSPort = 3496;
        protected internal readonly ProtocolVersion mVersion;
        protected internal TcpListener mListener;
        protected internal List<Communicator> mComms;
        /// <summary>
        /// Static, so setting Timeout changes the value for every instance.
        /// </summary>
        static int mTimeout = 200;
        NackCode mLastNackCode;
        DiagMsgNackCode mLastDiagMsgNackCode;
        bool mReflectDiagMessageOnAcknowledge;
        #endregion

        #region "Properties"

        public static int Timeout 
        { 
            get { return mTimeout; } 
            set { mTimeout = value; }
        }

        public NackCode LastNackCode
        {
            get { return mLastNackCode; }
            set { mLastNackCode = value; }
        }

        public DiagMsgNackCode LastDiagNackCode
        {
            get { return mLastDiagMsgNackCode; }
            set { mLastDiagMsgNackCode = value; }
        }

        public bool ReflectDiagMessageOnAcknowledge
        {
            get { return mReflectDiagMessageOnAcknowledge; }
            set { mReflectDiagMessageOnAcknowledge = value; }
        }

        #endregion

        #region "Public"

        public DoIPBase(ProtocolVersion version)
        {
            mComms = new List<Communicator>();
            mLastNackCode = NackCode.None;
            mLastDiagMsgNackCode = DiagMsgNackCode.None;
            mVersion = version;
        }

        /// <summary>
        /// The UDP socket may share its port with other sockets and may send broadcasts. For IPv6
        /// it also joins the multicast group, is limited to IPv6 traffic and does not loop back its
        /// own multicast sends.
        /// </summary>
        protected internal static Socket createBroadcastSocket(AddressFamily addressFamily)
        {
            Socket socket = new Socket(addressFamily, SocketType.Dgram, ProtocolType.Udp);
            socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, true);
            if (addressFamily == AddressFamily.InterNetworkV6)
            {
                socket.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.MulticastLoopback, false);
                socket.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, true);
                socket.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.AddMembership, new IPv6MulticastOption(mMulticastAdr));
            }
            return socket;
        }

        /// <summary>
        /// For IPv4 the configured setting is parsed and returned as a whole address, without
        /// combining it with any local address.
        /// </summary>
        protected internal static IPAddress getBroadcastIp(AddressFamily addressFamily)
        {
            if (addressFamily == AddressFamily.InterNetworkV6)
                return mMulticastAdr;
            else
                return IPAddress.Parse(bravelia.ASAP2.Properties.Settings.Default.DoIPV4BroadcastMask);
        }

        protected internal static IPAddress getBroadcastIp(IPEndPoint endPoint)
        {
            if (endPoint.AddressFamily == AddressFamily.InterNetworkV6)
                return mMulticastAdr;

            byte[] adr = endPoint.Address.GetAddressBytes();
            var mask = bravelia.ASAP2.Properties.Settings.Default.DoIPV4BroadcastMask.Split('.').Select(x => byte.Parse(x)).ToArray();
            for (int i = 0; i < adr.Length; i++)
                adr[i] |= mask[i];
            return new IPAddress(adr);
        }

        protected internal virtual void OnNackReceived(NackCode nack)
        {
        }

        /// <summary>
        /// Stores the first payload byte of a generic or diagnostic negative acknowledgement; an
        /// empty payload is stored as 0xFF. Overrides that skip this base call leave LastNackCode
        /// and LastDiagNackCode unchanged.
        /// </summary>
        public virtual void OnResponseReceived(Communicator comm, EndPoint sender, BaseFrame frame)
        {
            switch (frame.Type)
            {
                case DoIPType.Nack:
                    mLastNackCode = frame.Data.Length == 0 ? (NackCode)0xFF : (NackCode)frame.Data[0];
                    break;
                case DoIPType.DiagnosticMessageNack:
                    mLastDiagMsgNackCode = frame.Data.Length == 0 ? (DiagMsgNackCode)0xFF : (DiagMsgNackCode)frame.Data[0];
                    break;
            }
        }

        /// <summary>
        /// Cuts at most one frame from comm.buffer at mReadPos. The 8-byte header is the protocol
        /// version, its bitwise inverse, a 2-byte payload type and a 4-byte payload length.
        /// Returning false ends the caller's parsing loop.
        /// </summary>
        protected internal static bool tryAcquire(Communicator comm, EndPoint sender, out BaseFrame frame)
        {
            frame = null;
            // Fewer than 8 buffered bytes cannot hold a header, so the bytes are kept for the next
            // receive to complete.
            if (comm.mWritePos - comm.mReadPos < 8)
                return false;
            var offsetAdr = comm.mReadPos;

            byte protVers = comm.buffer[offsetAdr];
            // Version 2 requires the next byte to be 0xFD. A version outside 1 to 3 or a wrong
            // inverse means the data is out of step, so every buffered byte is discarded instead
            // of searching for the next header.
            if ((protVers < 0x01 || protVers > 0x03) || comm.buffer[offsetAdr + 1] != (byte)~protVers)
            {
                comm.mReadPos = comm.mWritePos = 0;
                return false;
            }
            var offset = comm.mReadPos + 2;
            var payloadType = (DoIPType)(ushort)comm.buffer.arrayToNum(ref offset, 2);
            var payLen = (uint)comm.buffer.arrayToNum(ref offset, 4);

            // At this point offset is mReadPos + 8. A payload that has not fully arrived leaves
            // both positions unchanged until more bytes come in.
            if (payLen > comm.mWritePos - offset)
                return false;

            // Address fields are taken off the front of the payload. Activation requests and
            // alive-check responses carry one 2-byte address; the other listed types carry two. A
            // payload too short for its addresses drops all buffered data.
            switch ((ushort)payloadType)
            {
                case (ushort)DoIPType.RoutingActivationRequest:
                case (ushort)DoIPType.AliveCheckResponse:
                    if (payLen < 2)
                    {
                        comm.mReadPos = comm.mWritePos = 0;
                        return false;
                    }
                    var physAdr = (ushort)comm.buffer.arrayToNum(ref offset, 2);
                    frame = new SrcFrame((ProtocolVersion)protVers, payloadType, physAdr, comm.Socket.SocketType, sender);
                    payLen -= 2;
                    break;
                case (ushort)DoIPType.RoutingActivationResponse:
                case (ushort)DoIPType.DiagnosticMessage:
                case (ushort)DoIPType.DiagnosticMessageAck:
                case (ushort)DoIPType.DiagnosticMessageNack:
                    if (payLen < 4)
                    {
                        comm.mReadPos = comm.mWritePos = 0;
                        return false;
                    }
                    physAdr = (ushort)comm.buffer.arrayToNum(ref offset, 2);
                    var phys2Adr = (ushort)comm.buffer.arrayToNum(ref offset, 2);
                    frame = new SrcDstFrame((ProtocolVersion)protVers, payloadType, physAdr, phys2Adr, comm.Socket.SocketType, sender);
                    payLen -= 4;
                    break;
                case (ushort)DoIPType.AliveCheckRequest:
                default:
                    frame = new BaseFrame((ProtocolVersion)protVers, payloadType, comm.Socket.SocketType, sender);
                    break;
            }
            // The payload bytes left after the addresses become frame.Data. When the buffer is
            // fully consumed, both positions return to 0, so the next read starts at the front of
            // the buffer.
            frame.Data = new byte[payLen];
            if (frame.Data.Length > 0)
                Buffer.BlockCopy(comm.buffer, offset, frame.Data, 0, frame.Data.Length);
            offset += frame.Data.Length;
            comm.mReadPos = offset;
            if (comm.mReadPos >= comm.mWritePos)
                comm.mReadPos = comm.mWritePos = 0;
            // A frame whose sender equals this socket's local endpoint is consumed but reported as
            // false. The caller then skips it, and any bytes after it wait for the next receive.
            return !sender.Equals(comm.Socket.LocalEndPoint);
        }

        /// <summary>
        /// Ends the pending read and advances mWritePos by the byte count. It then collects every
        /// complete frame and restarts receiving before it dispatches them, so new data can arrive
        /// while the handlers run.
        /// </summary>
        protected internal void receive(IAsyncResult ar)
        {
            var comm = (Communicator)ar.AsyncState;
            bool restarted = false;
            try
            {
                List<BaseFrame> frames = new List<BaseFrame>();
                int rxBytes = (comm.Socket.SocketType == SocketType.Dgram ?
                    comm.Socket.EndReceiveFrom(ar, ref comm.mRemoteEP) :
                    comm.Socket.EndReceive(ar));
                var sender = (comm.Socket.SocketType == SocketType.Dgram ? comm.mRemoteEP : comm.Socket.RemoteEndPoint);
                // A zero-byte result starts no new receive, so reading on this Communicator stops.
                if (rxBytes > 0)
                {
                    comm.mWritePos += rxBytes;
                    while (true)
                    {
                        BaseFrame frame;
                        if (!tryAcquire(comm, sender, out frame))
                            break;
                        frames.Add(frame);
                    }
                    comm.beginReceive(receive);
                    restarted = true;
                }
                foreach (var x in frames)
                {
                    if (comm.mLogTo)
                        DoIPFrameQueue.Instance.enqueueFrame(x);
                    OnResponseReceived(comm, sender, x);
                }
            }
            catch
            {
                // A failure before the restart drops the buffered data and tries one fresh
                // receive; if that also throws, reading stops without notice. Exceptions after the
                // restart, including those from OnResponseReceived, are swallowed, and the
                // remaining frames of that batch are not dispatched.
                if (!restarted)
                {
                    comm.mReadPos = comm.mWritePos = 0;
                    try
                    {
                        comm.beginReceive(receive);
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Restart clears the previous response before sending, so an earlier reply cannot end this
        /// wait. The result is SendFailed, Timeout, or the State stored by
        /// ResponseEvent.OnReceived.
        /// </summary>
        protected internal static ResponseState sendAndWait<T>(Communicator comm, BaseFrame frame, int timeout, EndPoint remoteEp,  out T response)
            where T : RespBase, new()
        {
            response = null;
            comm.Event.Restart(frame);
            if (comm.mLogTo)
                DoIPFrameQueue.Instance.enqueueFrame(frame);
            if (!comm.sendTo(frame, remoteEp))
                return ResponseState.SendFailed;
            if (comm.Event.Ev.WaitOne(timeout))
            {
                // The event is set only for Ok or Nack, so one of those is returned here. response
                // is filled only for the listed reply types; for any other type, such as a Nack,
                // it stays null.
                switch (comm.Event.Response.Type)
                {               
                    case DoIPType.VehicleIdResponse:
                    case DoIPType.RoutingActivationResponse:
                    case DoIPType.AliveCheckResponse:
                    case DoIPType.EntityStatusResponse:
                    case DoIPType.DiagnosticPowerModeResponse:
                    case DoIPType.DiagnosticMessage:
                        response = new T { Frame = comm.Event.Response };
                        break;
                }
                return comm.Event.State;
            }
            return ResponseState.Timeout;
        }

        public virtual void Dispose()
        {
            foreach (var x in mComms)
                x.Dispose();
        }

        #endregion
    }

    #endregion
}

#pragma warning restore 1591
