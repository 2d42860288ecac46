/*
 * Wraps one TCP or UDP socket with a 64 KiB receive buffer, read and write positions into that
 * buffer, and a ResponseEvent that hands replies to a waiting sender. The constructor configures
 * the socket and then starts an asynchronous receive with the caller's callback. DoIPBase.receive
 * calls beginReceive again after each read to keep the socket reading. Stream reads append after
 * mWritePos, so a frame split across reads can build up in the buffer.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using bravelia.ASAP2;
using bravelia.Helpers;


#pragma warning disable 1591 

namespace bravelia.Diagnose.Comm.DoIp
{
    #region "Communicator"

    public abstract partial class DoIPBase
    {
        public sealed class Communicator : IDisposable
        {
            Socket mSocket;
            public readonly EndPoint TcpRemoteEP;
            /// <summary>
            /// Received data lives here; the bytes between mReadPos and mWritePos have arrived but
            /// are not yet parsed into frames.
            /// </summary>
            internal readonly byte[] buffer;
            internal int mReadPos;
            internal int mWritePos;
            /// <summary>
            /// Receives the datagram sender from BeginReceiveFrom/EndReceiveFrom; it is reset to
            /// the wildcard address before each UDP receive.
            /// </summary>
            internal EndPoint mRemoteEP;
            internal readonly bool mLogTo;
            public readonly ResponseEvent Event;

            #region "Properties"

            public Socket Socket
            {
                get { return mSocket; }
                internal set { mSocket = value; }
            }

            #endregion

            #region "Other"

            public Communicator(Socket socket, AsyncCallback receive, IPEndPoint localEP = null, bool logTo = false)
            {
                mLogTo = logTo;
                Socket = socket;
                Event = new ResponseEvent();
                buffer = new byte[65536];
                Socket.ReceiveBufferSize = Socket.SendBufferSize = 65536;
                switch (Socket.SocketType)
                {
                    case SocketType.Stream:
                        Socket.NoDelay = true;
                        // The peer address is copied at construction, so TcpRemoteEP stays
                        // readable even after sendTo has cleared Socket.
                        var endPoint = ((IPEndPoint)socket.RemoteEndPoint);
                        TcpRemoteEP = new IPEndPoint(endPoint.Address, endPoint.Port);
                        break;
                    case SocketType.Dgram:
                        if (localEP != null)
                            Socket.Bind(localEP);
                        break;
                }
                beginReceive(receive);
            }

            internal void beginReceive(AsyncCallback receive)
            {
                // Datagram reads always fill the buffer from offset 0. Stream reads continue at
                // mWritePos, into the space left in the buffer.
                if (Socket.SocketType == SocketType.Dgram)
                {
                    IPAddress any = Socket.AddressFamily == AddressFamily.InterNetwork ? IPAddress.Any : IPAddress.IPv6Any;
                    mRemoteEP = new IPEndPoint(any, 0);
                    Socket.BeginReceiveFrom(buffer, 0, buffer.Length, SocketFlags.None, ref mRemoteEP, receive, this);
                }
                else
                    Socket.BeginReceive(buffer, mWritePos, buffer.Length - mWritePos, SocketFlags.None, receive, this);
            }

            /// <summary>
            /// Returns true only when every serialized byte was sent. On any exception the socket
            /// is disposed and Socket set to null, so later calls through this Communicator fail.
            /// </summary>
            public bool sendTo(BaseFrame frame, EndPoint ep)
            {
                try
                {
                    var bytes = frame.ToArray();
                    return Socket.SendTo(bytes, ep) == bytes.Length;
                }
                catch
                {
                    Socket?.Dispose();
                    Socket = null;
                }
                return false;
            }

            public void Dispose()
            {
                Socket?.Dispose();
                Event.Dispose();
            }

            #endregion
        }
    }

    #endregion
}

#pragma warning restore 1591
