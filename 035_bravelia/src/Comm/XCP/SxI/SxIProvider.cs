/*
 * Abstract base for XCP on SxI transports. It holds the A2L SxI settings, the optional FRAMING
 * node and a receive buffer built from the same settings. sendMsg appends the checksum, adds SYNC
 * and ESC bytes when framing is set, and then calls the subclass's send. Incoming bytes reach
 * listeners through onSxIReceived and are turned into frames by the receive buffer.
 */
using System;
using System.Collections.Generic;
using bravelia.ASAP2;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;

namespace bravelia.Comm.XCP.SxI
{
    public abstract class SxIProvider : ISxIProvider, IDisposable
    {
        public event EventHandler<SxIEventArgs> SxIDataReceived;
        readonly string m_port;
        readonly A2LXCP_FRAMING framing;
        protected readonly XCPReceiveBuffer rxBuffer;
        public readonly A2LXCP_ON_SxI SxI;

        protected SxIProvider(string port, A2LXCP_ON_SxI sxI)
        {
            SxI = sxI;
            m_port = port;
            // Null when the A2L has no FRAMING node. Then messages are sent without SYNC or
            // escaping, and XCPReceiveBuffer reads the same setting on its side.
            framing = sxI.getNode<A2LXCP_FRAMING>(false);
            rxBuffer = new XCPReceiveBuffer(sxI);
        }

        public string Port => m_port;

        public abstract bool isAvailable();

        public virtual void reset()
        {
            rxBuffer.reset();
        }

        bool ISxIProvider.getFrameFromData(XCPType type, string source, byte[] data, out XCPFrame frame)
        {
            return rxBuffer.getFrameFromData(type, source, data, out frame);
        }

        public abstract bool open();

        /// <summary>
        /// Sends XCP frame.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        int ISxIProvider.sendMsg(byte[] data)
        {
            // The checksum is added before escaping, so checksum bytes equal to SYNC or ESC are
            // escaped as well.
            var frameData = xcpFraming(data);

            if (framing == null)
                return send(frameData.ToArray());

            // The message starts with one SYNC byte. Every later byte equal to SYNC or ESC is
            // preceded by ESC, so a payload of [SYNC, 5] goes out as [SYNC, ESC, SYNC, 5].
            var finalData = new List<byte> { framing.SYNC };
            foreach (var x in frameData)
            {
                if (x == framing.SYNC || x == framing.ESC)
                    finalData.Add(framing.ESC);
                finalData.Add(x);
            }

            byte[] msgBytes = finalData.ToArray();
            // With framing, a partly sent message returns 0. Otherwise it returns the caller's
            // payload length, not the longer framed length. The path without framing returns
            // send's own count, which includes checksum bytes.
            if (send(msgBytes) != msgBytes.Length)
                return 0;
            return data.Length;
        }

        /// <summary>
        /// CHECKSUM_BYTE adds one ADD_11 byte and CHECKSUM_WORD adds two ADD_12 bytes. Any other
        /// setting adds nothing.
        /// </summary>
        List<byte> xcpFraming(byte[] data)
        {
            // add checksum bytes
            List<byte> frameData = new List<byte>(data);

            switch (SxI.Checksum)
            {
                case ChecksumSxI.CHECKSUM_BYTE:
                    byte cs = (byte)Checksum.buildChecksum(ChecksumType.ADD_11, data, 0, data.Length, out _);
                    frameData.Add(cs);
                    break;

                case ChecksumSxI.CHECKSUM_WORD:
                    ushort cs2 = (ushort)Checksum.buildChecksum(ChecksumType.ADD_12, data, 0, data.Length, out _);
                    // BitConverter uses the machine's byte order, so swapping first on big-endian
                    // machines makes the word go out little-endian.
                    if (!BitConverter.IsLittleEndian)
                        cs2 = cs2.changeEndianess();

                    frameData.AddRange(BitConverter.GetBytes(cs2));
                    break;
            }

            return frameData;
        }

        /// <summary>
        /// Tries to send data.
        /// </summary>
        /// <param name="data"></param>
        /// <returns>The number of bytes send. 0 in case of error.</returns>
        public abstract int send(byte[] data);

        public abstract void close();

        /// <summary>
        /// Called by subclasses from their receive path, for example the read loop of
        /// SerialPortProvider, so handlers run on that thread.
        /// </summary>
        protected internal void onSxIReceived(byte[] buffer)
        {
            SxIDataReceived?.Invoke(this, new SxIEventArgs(buffer));
        }

        public virtual void Dispose()
        {
            close();
        }
    }
}
