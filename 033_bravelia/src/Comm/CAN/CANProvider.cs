/*
 * Base for CAN hardware drivers. Derived classes supply device access through isAvailable, send
 * and the OnReceive hook, while this class records the bus id on open and counts traffic for
 * busload. ReceiveThread drains received frames in batches, logs each one to CANFrameQueue and
 * passes the batch through a locked list and an event to NotifyThread. NotifyThread then calls the
 * handlers registered for the frame's ID or for any ID. Static helpers convert payload lengths to
 * DLC codes and back, format and sort IDs, and move the extended flag between bit 31 and bit 29.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Diagnostics;

using bravelia.ASAP2If;
using bravelia.Helpers;

namespace bravelia.Comm.CAN
{
    public abstract class CANProvider : FrameProvider<CANFrame, CANEventArgs>, ICANProvider
    {
        protected CANConfiguration mConfig;
        /// <summary>
        /// Last computed rates, returned unchanged between recomputations so callers polling more
        /// often than once a second still get a value.
        /// </summary>
        private double mLastBusloadValueBit;
        private int mLastBusloadValueMsg;
        /// <summary>
        /// Guards the bit and message counters, which senders and the receive loop increment while
        /// getBusload reads and resets them.
        /// </summary>
        private readonly object mBusloadLock = new object();

        // masks
        public const uint CAN_STD_ID_MASK = 0x7FF; //2047
        /// <summary>
        /// Extended IDs use 29 bits, and bit 31 (CAN_EXT_FLAG) marks an ID as extended.
        /// </summary>
        public const uint CAN_EXT_ID_MASK = 0x1FFFFFFF; //536870911
        /// <summary>
        /// Bit 31 plus the 29 ID bits. sendMsg applies it, so bits 29 and 30 never reach send.
        /// </summary>
        public const uint CAN_ID_LIBRARY_VALID_MASK = CAN_EXT_FLAG | CAN_EXT_ID_MASK; //2684354559
        public const uint CAN_EXT_FLAG = 0x80000000;
        public const uint CAN_FD_XCP15_FLAG = 0x40000000;
        public const uint CAN_ID_XCP15_VALID_MASK = CAN_EXT_FLAG | CAN_FD_XCP15_FLAG | CAN_EXT_ID_MASK; //3758096383

        // DLC
        public const int MAX_DLC = 8;
        /// <summary>
        /// Largest CAN-FD payload in bytes (64), not a DLC code; its DLC is 15.
        /// </summary>
        public const int MAX_FD_DLC = MAX_DLC * 8;

        protected CANProvider() : base(MediaType.CAN)
        {
        }

        /// <returns>true = hardware device available, false = not available</returns>
        public abstract bool isAvailable();
        /// <returns>true = success, false = failed</returns>
        public virtual bool open(CANConfiguration config)
        {
            // The config is stored by reference, so the BusId written next also shows up in the
            // caller's instance.
            mConfig = config;
            // Channel is zero-based, so channel 0 gets the suffix 1 after the assembly name and
            // mType.
            mConfig.BusId = string.Format("{0}/{1}{2}", GetType().Assembly.GetName()?.Name, mType, config.Channel + 1);
            return true;
        }

        /// <returns>number of bytes sent, -1 on error</returns>
        public abstract int send(uint canID, byte[] data, FrameType type = FrameType.FD | FrameType.BRS);
        /// <returns>number of bytes sent, -1 on error</returns>
        public int send(uint canID, byte[] data, bool sendAsCAN20 = false)
        {
            // CAN20B is zero, so true sends with no flags and false sends FD with bit rate
            // switching.
            return send(canID, data, sendAsCAN20 ? FrameType.CAN20B : FrameType.CAN20B | FrameType.BRS | FrameType.FD);
        }


        #region Busload
        /// <summary>
        /// Reachable only through ICANProvider. Rates are recomputed at most once per elapsed
        /// second, and the previous values are returned in between. For example, 250000 bits
        /// counted over 2 s gives 125000 bit/s.
        /// </summary>
        void ICANProvider.getBusload(out double bitsPerSec, out int msgPerSec)
        {
            bitsPerSec = 0;
            msgPerSec = 0;
            if (!mIsActivated || mBitsTransferred == 0) return;
            // The first query after traffic starts only starts the measuring window and reports
            // zero.
            if (mLastBusloadQuery == -1)
            {
                mLastBusloadQuery = TimeBase.ElapsedTicks;
                return;
            }
            long now = TimeBase.ElapsedTicks;
            double elapsed = (double)(now - mLastBusloadQuery) / Stopwatch.Frequency;
            if (elapsed > 1)
            {
                lock (mBusloadLock)
                {
                    mLastBusloadValueBit = mBitsTransferred / elapsed;
                    mLastBusloadValueMsg = (int)Math.Round(mMsgTransferred / elapsed);
                    // Reset inside the lock so no increment lands between reading and clearing the
                    // counters.
                    mMsgTransferred = mBitsTransferred = 0;
                }
                mLastBusloadQuery = now;
            }
            bitsPerSec = mLastBusloadValueBit;
            msgPerSec = mLastBusloadValueMsg;
        }

        /// <summary>
        /// Called by derived send code after a frame goes out. It counts the frame for busload,
        /// logs it and returns the payload length, which matches send's bytes-sent result.
        /// </summary>
        protected int hasSent(CANFrame frame)
        {
            lock (mBusloadLock)
            {
                ++mMsgTransferred;
                mBitsTransferred += frame.getRawFrameLength();
            }
            CANFrameQueue.Instance.enqueueFrame(frame, this);
            return frame.Data.Length;
        }
        #endregion

        #region Multiplexer
        /// <summary>
        /// Pads the payload to getSendMsgLen with fillbyte. It returns the unpadded length only if
        /// send reports the whole padded frame, otherwise 0. For example, 10 bytes with maxDLC 0 go
        /// out as 12 bytes and the call returns 10.
        /// </summary>
        public int sendMsg(uint canID, byte[] data, bool sendAsCAN20, int maxDLC = 0, byte fillbyte = 0)
        {
            byte[] padded = data;
            int msglen = getSendMsgLen(data.Length, maxDLC);
            // If maxDLC is smaller than the data, msglen is below data.Length and the data goes
            // out unpadded.
            if (msglen > data.Length) // fill up
            {
                padded = Enumerable.Repeat(fillbyte, msglen).ToArray();
                Buffer.BlockCopy(data, 0, padded, 0, data.Length);
            }
            return padded.Length == send(canID & CAN_ID_LIBRARY_VALID_MASK, padded, sendAsCAN20 ? FrameType.CAN20B : FrameType.FD | FrameType.BRS) ? data.Length : 0;
        }
        #endregion

        /// <summary>
        /// Reads bytes little-endian, with data[0] as the least significant byte, so {0x01, 0x02}
        /// gives 0x0201. Bytes past the eighth shift out, and an empty array gives 0.
        /// </summary>
        public static ulong getDataFromArray(byte[] data)
        {
            ulong result = 0;
            for (int i = data.Length - 1; i >= 0; i--)
            {
                result |= data[i];
                if (i > 0) result <<= 8;
            }
            return result;
        }

        /// <summary>
        /// For example, 0x80000123 formats as 123(X), while standard IDs get no suffix.
        /// </summary>
        public static string toCANIDString(uint canID) => string.Format("{0:X}{1}", canID & CAN_EXT_ID_MASK, (canID & CAN_EXT_FLAG) > 0 ? "(X)" : string.Empty);

        public static string toCANIDPairString(uint canID1, uint canID2) => toCANIDString(canID1) + "/" + toCANIDString(canID2);

        /// <summary>
        /// Orders by the ID with bit 31 removed, then puts a standard ID before an extended one
        /// with the same number (false sorts before true). Bit 30 stays in the compared value.
        /// </summary>
        public static int CANIDSort(uint a, uint b)
        {
            uint mA = a & 0x7FFFFFFF;
            uint mB = b & 0x7FFFFFFF;
            bool isExtendedA = (a & CAN_EXT_FLAG) != 0;
            bool isExtendedB = (b & CAN_EXT_FLAG) != 0;
            // lower id is more important so it moves to the front of the sorted list
            int comp = mA.CompareTo(mB);
            if (comp == 0) comp = isExtendedA.CompareTo(isExtendedB);
            return comp;
        }

        /// <summary>
        /// for lengths > 8, get next possible can-fd dlc-value: 9 (12bytes), 10 (16bytes), 11 (20 bytes), 12 (24 bytes), 13 (32 bytes), 14 (48 bytes) and 15 (64 bytes)
        /// </summary>
        public static byte lengthToDLC(int length)
        {
            // Lengths 0 to 8 are their own DLC, and larger lengths round up, e.g. 17 gives 11 (20
            // bytes). Lengths above 64 throw.
            byte dlc = (byte)length;
            if (dlc > MAX_DLC)
            {
                if (length <= 12) dlc = 9;
                else if (length <= 16) dlc = 10;
                else if (length <= 20) dlc = 11;
                else if (length <= 24) dlc = 12;
                else if (length <= 32) dlc = 13;
                else if (length <= 48) dlc = 14;
                else if (length <= MAX_FD_DLC) dlc = 15;
                else throw new NotSupportedException(string.Format("Length {0} is not allowed in a CAN frame.", length));
            }
            return dlc;
        }

        /// <summary>
        /// Inverse of lengthToDLC: 0 to 8 are unchanged, 9 to 15 give 12 to 64 bytes, and 16 or
        /// more throws.
        /// </summary>
        public static byte dlcToLength(byte dlc)
        {
            if (dlc <= MAX_DLC) return dlc;
            switch (dlc)
            {
                case 15: return MAX_FD_DLC;
                case 14: return 48;
                case 13: return 32;
                case 12: return 24;
                case 11: return 20;
                case 10: return 16;
                case 9: return 12;
                default: throw new NotSupportedException(string.Format("Invalid DLC {0} for a CAN Frame", dlc));
            }
        }

        /// <summary>
        /// Returns a frame size in bytes, not a DLC. A positive maxDLC wins even when it is shorter
        /// than the payload. Otherwise lengths above 8 round up to the next CAN-FD size (25 gives
        /// 32), and anything above 48 becomes 64 without throwing.
        /// </summary>
        public static int getSendMsgLen(int payloadSize, int maxDLC = 0)
        {
            if (maxDLC > 0) return maxDLC; // padded with filling byte before
            int msgSize = payloadSize;
            if (payloadSize > MAX_DLC)
            {
                // map length to next valid dlc value for CAN-FD
                if (payloadSize > 48) msgSize = MAX_FD_DLC;
                else if (payloadSize > 32) msgSize = 48;
                else if (payloadSize > 24) msgSize = 32;
                else if (payloadSize > 20) msgSize = 24;
                else if (payloadSize > 16) msgSize = 20;
                else if (payloadSize > 12) msgSize = 16;
                else msgSize = 12;
            }
            return msgSize;
        }

        /// <summary>
        /// Moves the extended flag from bit 31 to bit 29 and clears bit 31, so 0x80000123 becomes
        /// 0x20000123.
        /// </summary>
        public static uint ToNICANId(uint id)
        {
            var niID = ((id & CAN_EXT_FLAG) > 0) ? id | (1 << 29) : id;
            return niID & ~CAN_EXT_FLAG;
        }

        /// <summary>
        /// Bit 29 sets bit 31, then the mask clears bit 29 and keeps bit 30, so 0x20000123 becomes
        /// 0x80000123.
        /// </summary>
        public static uint FromNICANId(uint id)
        {
            var libID = ((id & (1 << 29)) > 0) ? id | CAN_EXT_FLAG : id;
            return libID & CAN_ID_XCP15_VALID_MASK;
        }

        /// <summary>
        /// Standard IDs must fit 11 bits, so 0x800 fails. Extended IDs must fit 29 bits once the
        /// flag is removed, so any ID with bit 29 or 30 set is rejected.
        /// </summary>
        public static bool IsCANIdValid(uint id)
        {
            bool bIsExtended = ((CAN_EXT_FLAG & id) > 0);
            if (!bIsExtended)
            {
                return id <= CAN_STD_ID_MASK;
            }
            else
            {
                return (id & ~CAN_EXT_FLAG) <= CAN_EXT_ID_MASK;
            }
        }

        public IEnumerable<object> GetAvilableHardware() => GetAvailableHardware(MediaType.CAN);
        
        #region Overrides
        /// <summary>
        /// Throws unless a derived class overrides it, and GetAvilableHardware relies on it.
        /// </summary>
        public virtual IEnumerable<object> GetAvailableHardware(MediaType type) { throw new NotSupportedException(); }

        public override string ToString() => mConfig?.BusId ?? GetType().Assembly.GetName()?.Name;

        /// <summary>
        /// Stop runs before Close, and base.Dispose comes last.
        /// </summary>
        public override void Dispose()
        {
            Stop();
            Close();
            base.Dispose();
        }
        #endregion

        /// <summary>
        /// Drains OnReceive until it returns non-zero or a null frame, then hands the whole batch
        /// to NotifyThread, so handlers never run on this thread.
        /// </summary>
        protected internal override sealed void ReceiveThread()
        {
            WaitHandle[] events = new WaitHandle[] { mCancelEvent, mRxEvent };
            var frames = new List<CANFrame>();
            while (true)
            {
                frames.Clear();
                while (true)
                {
                    if (OnReceive(out CANFrame frame) != 0 || frame == null)
                    {
                        break;
                    }
                    frames.Add(frame);
                    CANFrameQueue.Instance.enqueueFrame(frame, this);
                    // Master frames are left out of the busload counters here.
                    if (!frame.IsMasterFrame)
                    {
                        lock (mBusloadLock)
                        {
                            ++mMsgTransferred;
                            mBitsTransferred += frame.getRawFrameLength();
                        }
                    }
                }
                if (frames.Count == 0)
                {
                    // Waits up to 1 ms. Index 0 (cancel) ends the loop, while the receive event
                    // (1) or a timeout (WaitHandle.WaitTimeout, 258) polls again.
                    if (WaitHandle.WaitAny(events, 1) != 0)
                    {
                        continue;
                    }
                    break;
                }
                // Adding and signalling under one lock pairs with NotifyThread clearing and
                // resetting under the same lock, so frames are never left queued with the event
                // reset.
                lock (mNotifyFramesList)
                {
                    mNotifyFramesList.AddRange(frames);
                    mNotifyEvent.Set();
                }
            }
        }

        /// <summary>
        /// Runs until cancel (index 0) is signalled; WaitAny returns the lowest signalled index, so
        /// cancel wins when both events are set.
        /// </summary>
        protected internal sealed override void NotifyThread()
        {
            var frames = new List<CANFrame>();
            WaitHandle[] events = new WaitHandle[] { mCancelEvent, mNotifyEvent };
            int result;
            while ((result = WaitHandle.WaitAny(events)) > 0)
            {
                if (result == 1)
                {
                    lock (mNotifyFramesList)
                    {
                        frames.Clear();
                        frames.AddRange(mNotifyFramesList);
                        mNotifyEvent.Reset();
                        mNotifyFramesList.Clear();
                    }

                    lock (mNotifyHandlerDict)
                    {
                        if (mNotifyHandlerDict.Count > 0)
                        {
                            // notify handler for 'anyId' first
                            mNotifyHandlerDict.TryGetValue(uint.MaxValue, out List<EventHandler<CANEventArgs>> anyIdList);

                            for (int i = 0; i < frames.Count; i++)
                            {
                                var frame = frames[i];
                                var args = new CANEventArgs(frame);
                                // For each frame, the handlers for its exact ID run before the
                                // any-ID handlers.
                                if (mNotifyHandlerDict.TryGetValue(frame.ID, out List<EventHandler<CANEventArgs>> notifyHandlerList))
                                {
                                    foreach (var h in notifyHandlerList)
                                    {
                                        // Exceptions are swallowed so one failing handler neither
                                        // skips the rest nor ends this thread.
                                        try { h(this, args); }
                                        catch { /* ignored */}
                                    }
                                }
                                if (anyIdList != null)
                                {
                                    foreach (var h in anyIdList) 
                                    {
                                        try { h(this, args); }
                                        catch { /* ignored */}
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Configuration error that carries the hardware id alongside its message.
    /// </summary>
    public class CANConfigException : ApplicationException
    {
        public readonly string HardwareId;

        public CANConfigException(string hardwareId, string message) : base(message) => this.HardwareId = hardwareId;
    }


}
