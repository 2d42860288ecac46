// Stand-in for NetComm's Host (a TCP server whose clients are known by a name), as the displays program (027
// MelriZa) uses it for the external knob box over Ethernet. Real TCP: the host listens on the given port on every
// local address; every message either way is a 4-byte little-endian length followed by that many bytes; a
// client's first message is its name (ASCII), after which it is one of Users and OnConnection is raised. Events
// are raised on the thread that called StartConnection when it has a synchronization context (a form's thread),
// else on the connection's own thread.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace NetComm
{
    public delegate void DataReceivedEventHandler(string From, byte[] Data);
    public delegate void DataTransferredEventHandler(string To, string Description, byte[] Data);
    public delegate void ConnectionEventHandler(string From);
    public delegate void ErrEncounterEventHandler(Exception Exception);

    public class Host
    {
        private readonly int port;
        private TcpListener listener;
        private SynchronizationContext context;
        private readonly Dictionary<string, TcpClient> clients = new Dictionary<string, TcpClient>();
        private readonly object gate = new object();

        public Host(int port) { this.port = port; }

        public int SendBufferSize { get; set; } = 8192;
        public int ReceiveBufferSize { get; set; } = 8192;

        public event DataReceivedEventHandler DataReceived;
        public event DataTransferredEventHandler DataTransferred;
        public event ConnectionEventHandler OnConnection;
        public event ConnectionEventHandler LostConnection;
        public event ErrEncounterEventHandler ErrEncounter;

        /// <summary>The names of the connected clients.</summary>
        public List<string> Users { get { lock (gate) return clients.Keys.ToList(); } }

        /// <summary>The port the host listens on (the given one, or the one taken when 0 was given).</summary>
        public int Port => listener == null ? port : ((IPEndPoint)listener.LocalEndpoint).Port;

        public static byte[] Convert2Ascii(string text) { return Encoding.ASCII.GetBytes(text ?? ""); }
        public static string Convert2String(byte[] data) { return Encoding.ASCII.GetString(data ?? new byte[0]); }

        public void StartConnection()
        {
            context = SynchronizationContext.Current;
            listener = new TcpListener(IPAddress.Any, port);
            listener.Start();
            var t = new Thread(AcceptLoop) { IsBackground = true, Name = "NetComm.Host" };
            t.Start();
        }

        /// <summary>Stops listening and drops every client.</summary>
        public void CloseConnection(object reason)
        {
            try { listener?.Stop(); } catch (Exception) { }
            listener = null;
            foreach (string user in Users) DisconnectUser(user);
        }

        public void DisconnectUser(string name)
        {
            TcpClient c;
            lock (gate) { if (!clients.TryGetValue(name, out c)) return; clients.Remove(name); }
            try { c.Close(); } catch (Exception) { }
        }

        public void SendData(string to, byte[] data)
        {
            TcpClient c;
            lock (gate) { if (!clients.TryGetValue(to, out c)) throw new ArgumentException("No client named " + to); }
            try
            {
                NetworkStream s = c.GetStream();
                lock (c) { s.Write(BitConverter.GetBytes(data.Length), 0, 4); s.Write(data, 0, data.Length); s.Flush(); }
                Raise(() => DataTransferred?.Invoke(to, "", data));
            }
            catch (Exception ex) { Raise(() => ErrEncounter?.Invoke(ex)); }
        }

        private void Raise(Action a)
        {
            if (context != null) context.Post(_ => a(), null);
            else a();
        }

        private void AcceptLoop()
        {
            TcpListener l = listener;
            while (l != null)
            {
                TcpClient c;
                try { c = l.AcceptTcpClient(); }
                catch (Exception) { return; }
                var t = new Thread(() => ClientLoop(c)) { IsBackground = true, Name = "NetComm.Client" };
                t.Start();
            }
        }

        private static byte[] ReadMessage(Stream s)
        {
            byte[] head = ReadExactly(s, 4);
            if (head == null) return null;
            int n = BitConverter.ToInt32(head, 0);
            return n < 0 ? null : ReadExactly(s, n);
        }

        private static byte[] ReadExactly(Stream s, int n)
        {
            var buf = new byte[n];
            int got = 0;
            while (got < n)
            {
                int r = s.Read(buf, got, n - got);
                if (r <= 0) return null;
                got += r;
            }
            return buf;
        }

        private void ClientLoop(TcpClient c)
        {
            string name = null;
            try
            {
                NetworkStream s = c.GetStream();
                byte[] first = ReadMessage(s);
                if (first == null) { c.Close(); return; }
                name = Convert2String(first);
                lock (gate) clients[name] = c;
                Raise(() => OnConnection?.Invoke(name));
                while (true)
                {
                    byte[] msg = ReadMessage(s);
                    if (msg == null) break;
                    string from = name;
                    Raise(() => DataReceived?.Invoke(from, msg));
                }
            }
            catch (Exception ex) { Raise(() => ErrEncounter?.Invoke(ex)); }
            if (name != null)
            {
                bool wasThere;
                lock (gate) { wasThere = clients.TryGetValue(name, out TcpClient known) && known == c; if (wasThere) clients.Remove(name); }
                string lost = name;
                Raise(() => LostConnection?.Invoke(lost));
            }
            try { c.Close(); } catch (Exception) { }
        }
    }
}
