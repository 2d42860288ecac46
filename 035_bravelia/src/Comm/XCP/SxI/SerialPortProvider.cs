/*
 * Serial transport for XCP on SxI. open creates the port from the A2L settings and starts a
 * background task that polls the port and raises the received bytes through the base class. A
 * reader/writer lock guards the port: open and close take the write lock to replace or dispose it,
 * while the read loop, send, reset and isAvailable take the read lock. These can overlap with each
 * other but never with a swap. A manual reset event tells the read loop to stop, and both open and
 * close wait for the old loop before taking the write lock.
 */
using System;
using System.IO.Ports;
using System.Threading;
using System.Threading.Tasks;
using bravelia.ASAP2.XCP;

namespace bravelia.Comm.XCP.SxI
{
    public sealed class SerialPortProvider : SxIProvider
    {
        SerialPort m_sPort;

        readonly ReaderWriterLockSlim m_rwLock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion);
        readonly Handshake Handshake;
        /// <summary>
        /// Used both as the port's read/write timeout and as the longest time send waits for the
        /// output buffer to drain, in milliseconds.
        /// </summary>
        readonly int Timeout;

        /// <summary>
        /// When set, the read loop leaves at its next check. open resets it just before starting a
        /// new loop.
        /// </summary>
        readonly ManualResetEvent _shutdownEvent = new ManualResetEvent(false);

        Task _readTask;

        public SerialPortProvider(string port, A2LXCP_ON_SxI sxI, Handshake handshake, int timeout = 100) : base(port, sxI)
        {
            Handshake = handshake;
            Timeout = timeout;
        }

        public override void close()
        {
            try
            {
                // The loop takes the read lock on each pass. If the write lock were taken before
                // Wait, a loop blocked on EnterReadLock could never finish, and Wait would block
                // for good.
                _shutdownEvent.Set();
                _readTask?.Wait();
                _readTask?.Dispose();
                _readTask = null;
                m_rwLock.EnterWriteLock();
                m_sPort?.Dispose();
                m_sPort = null;
            }
            finally
            {
                m_rwLock.ExitWriteLock();
            }
        }

        public override bool isAvailable()
        {
            try
            {
                m_rwLock.EnterReadLock();
                return m_sPort?.IsOpen ?? false;
            }
            catch
            {
                return false;
            }
            finally
            {
                m_rwLock.ExitReadLock();
            }
        }

        public override bool open()
        {
            try
            {
                // Any earlier read loop must finish before the write lock is taken.
                _shutdownEvent.Set();
                _readTask?.Wait();
                _readTask?.Dispose();
                _readTask = null;
                m_rwLock.EnterWriteLock();
                m_sPort?.Dispose();
                m_sPort = createSerialPort(SxI, Port, Timeout, Handshake);
                // Without this reset, the new loop would see the event still set from the stop
                // step above and exit at once.
                _shutdownEvent.Reset();
                _readTask = Task.Factory.StartNew(readPort);
                return true;
            }
            catch
            {
                m_sPort?.Dispose();
                m_sPort = null;
                return false;
            }
            finally
            {
                m_rwLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// The base Dispose calls close, which still needs the event, so the event is disposed only
        /// after that.
        /// </summary>
        public override void Dispose()
        {
            base.Dispose();
            _shutdownEvent?.Dispose();
        }

        /// <summary>
        /// Drops partly assembled frames in the receive buffer and discards pending bytes in the
        /// driver's input and output buffers. Any exception is ignored.
        /// </summary>
        public override void reset()
        {
            try
            {
                m_rwLock.EnterReadLock();
                base.reset();
                m_sPort?.DiscardInBuffer();
                m_sPort?.DiscardOutBuffer();
            }
            catch { }
            finally
            {
                m_rwLock.ExitReadLock();
            }
        }

        /// <summary>
        /// Each pass drains whatever the port reports as available into a 64 KiB buffer that is
        /// reused. The exact byte count is copied into a new array before it is raised, so handlers
        /// never see the reused buffer. Exceptions end the pass quietly, and bytes already read are
        /// still delivered. A pass with no data sleeps 1 ms to avoid spinning.
        /// </summary>
        void read()
        {
            byte[] buffer = new byte[65536];
            while (!_shutdownEvent.WaitOne(0))
            {
                int readed = 0;
                try
                {
                    m_rwLock.EnterReadLock();
                    while (readed < buffer.Length && m_sPort.BytesToRead > 0)
                    {
                        int rlen = m_sPort.Read(buffer, readed, buffer.Length - readed);
                        readed += rlen;
                    }
                }
                catch { }
                finally
                {
                    m_rwLock.ExitReadLock();
                }

                if (readed > 0)
                {
                    var newData = new byte[readed];
                    Buffer.BlockCopy(buffer, 0, newData, 0, readed);
                    onSxIReceived(newData);
                }
                else
                    Thread.Sleep(1);
            }
        }

        /// <summary>
        /// Waits until earlier output has left the driver buffer, for at most Timeout ms. With the
        /// default 100, bytes still queued after 100 ms make it return 0 without writing. It also
        /// returns 0 for a closed port or any exception, and otherwise the full length.
        /// </summary>
        public override int send(byte[] data)
        {
            try // serial port might have been closed during transmit
            {
                m_rwLock.EnterReadLock();
                if (m_sPort.IsOpen)
                {
                    var timeout = Environment.TickCount + Timeout;
                    while (m_sPort.BytesToWrite > 0)
                    {
                        if (Environment.TickCount >= timeout)
                            return 0;

                        Thread.Sleep(1);
                    }

                    m_sPort.Write(data, 0, data.Length);

                    return data.Length;
                }
            }
            catch { }
            finally
            {
                m_rwLock.ExitReadLock();
            }

            return 0;
        }

        /// <summary>
        /// Without a DuplexMode node the port uses no parity and one stop bit. With one, parity 0
        /// maps to None, EVEN to Even and any other value to Odd, and any stop bit value other than
        /// ONE_STOP_BIT maps to Two. Data bits are fixed at 8. The port is opened and cleared of
        /// stale bytes before it is returned, and open failures propagate to the caller.
        /// </summary>
        public static SerialPort createSerialPort(A2LXCP_ON_SxI sxi, string comPort, int timeout, Handshake handshake)
        {
            Parity parity = Parity.None;
            StopBits stopBits = StopBits.One;

            if (sxi.DuplexMode != null)
            {
                parity = sxi.DuplexMode.Parity == 0 ? Parity.None :
                   sxi.DuplexMode.Parity == ParityType.EVEN ? Parity.Even : Parity.Odd;

                stopBits = sxi.DuplexMode.StopBits == StopBitsType.ONE_STOP_BIT ? StopBits.One : StopBits.Two;
            }

            var sPort = new SerialPort(comPort, (int)sxi.Baudrate, parity, 8, stopBits)
            {
                ReadBufferSize = 65536,
                WriteBufferSize = 65536,
                ReadTimeout = timeout,
                WriteTimeout = timeout,
                Handshake = handshake
            };

            sPort.Open();
            sPort.DiscardInBuffer();
            sPort.DiscardOutBuffer();

            return sPort;
        }

        void readPort()
        {
            read();
        }
    }
}
