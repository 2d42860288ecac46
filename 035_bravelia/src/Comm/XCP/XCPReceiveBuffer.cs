/*
 * Rebuilds XCP packets from a stream of received bytes. Each packet is a header whose first byte
 * or word gives the payload length, then the payload, then an optional checksum. Without a FRAMING
 * node, incoming bytes go straight into FrameData and are parsed from there. With framing, a small
 * state machine strips SYNC and ESC bytes and feeds the rest into FrameData one at a time, trying
 * to parse after each byte. A lock on FrameData keeps reset and getFrameFromData from running at
 * the same time, and at most one frame is returned per call.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using bravelia.ASAP2;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;
using bravelia.Logging;

namespace bravelia.Comm.XCP
{
    public sealed class XCPReceiveBuffer
    {
        static readonly ILog LOG = LogManager.GetLogger(typeof(XCPReceiveBuffer));

        /// <summary>
        /// Header size for the format: 1 byte for BYTE, 2 bytes for WORD, FILL_BYTE and CTR_BYTE,
        /// and 4 bytes for FILL_WORD and CTR_WORD.
        /// </summary>
        readonly int BytesBeforeData;
        /// <summary>
        /// HeaderLen + 1
        /// </summary>
        readonly int MessageMinSize;
        /// <summary>
        /// 0 when there is no checksum. The ChecksumSxI value is used directly as the byte count,
        /// matching the 1 or 2 bytes that SxIProvider appends.
        /// </summary>
        readonly int ChecksumLen;

        readonly XCP_HEADER_LEN FrameFormat;
        readonly XCP_ALIGNMENT Alignment;

        /// <summary>
        /// FrameData holds the unescaped bytes of the packet being assembled. RawBuffer keeps
        /// framed input not yet consumed, so bytes after a completed frame wait for the next call.
        /// </summary>
        readonly List<byte> FrameData = new List<byte>();
        readonly List<byte> RawBuffer = new List<byte>();

        readonly ChecksumSxI cSxI;
        readonly ChecksumType cType;

        readonly A2LXCP_FRAMING m_Framing;

        /// <summary>
        /// Padding bytes still to skip at the front of FrameData before the next packet. It is
        /// nonzero only after a frame under 16, 32 or 64 bit alignment.
        /// </summary>
        int alignment;
        /// <summary>
        /// WAIT_FOR_SYNC drops bytes until a SYNC. WAIT_FOR_COUNTER_OR_ESC collects packet bytes.
        /// SYNC_BUT_FIRST_CHECK follows an ESC and accepts only SYNC or ESC as the next, literal,
        /// byte.
        /// </summary>
        enum SEARCH_STATE : sbyte { WAIT_FOR_SYNC, SYNC_BUT_FIRST_CHECK, WAIT_FOR_COUNTER_OR_ESC };

        SEARCH_STATE searchState = SEARCH_STATE.WAIT_FOR_SYNC;

        /// <summary>
        /// Once set it is never cleared, even by reset, so only the first checksum error of this
        /// instance is logged.
        /// </summary>
        bool logChecksumError;

        /// <summary>
        /// No checksum and no framing here, so parsing always takes the path that appends bytes
        /// directly.
        /// </summary>
        public XCPReceiveBuffer(XCP_HEADER_LEN frameFmt = XCP_HEADER_LEN.CTR_WORD, XCP_ALIGNMENT alignment = XCP_ALIGNMENT._8_BIT)
        {
            FrameFormat = frameFmt;
            Alignment = alignment;
            BytesBeforeData = getBytesBeforeData(FrameFormat);
            MessageMinSize = BytesBeforeData + 1; // frame header + counter or error code
        }

        public XCPReceiveBuffer(A2LXCP_ON_SxI sxI)
        {
            FrameFormat = sxI.HeaderLen;
            // SxI always uses 8-bit alignment, so no padding is ever skipped for serial links.
            Alignment = XCP_ALIGNMENT._8_BIT;

            cSxI = sxI.Checksum;
            m_Framing = sxI.getNode<A2LXCP_FRAMING>(false);

            BytesBeforeData = getBytesBeforeData(FrameFormat);
            MessageMinSize = BytesBeforeData + 1; // frame header + counter or error code
            // The checksum length is added to the minimum size. For example, CTR_WORD with a word
            // checksum needs at least 4 + 1 + 2 = 7 bytes.
            if (cSxI > 0)
            {
                ChecksumLen = (int)cSxI;
                MessageMinSize += ChecksumLen;

                cType = cSxI == ChecksumSxI.CHECKSUM_BYTE ? ChecksumType.ADD_11 : ChecksumType.ADD_12;
            }
        }

        public void reset()
        {
            lock (FrameData)
            {
                FrameData.Clear();
                RawBuffer.Clear();
                alignment = 0;
                searchState = SEARCH_STATE.WAIT_FOR_SYNC;
            }
        }

        bool getFrameFromBytes(XCPType type, string source, out XCPFrame frame)
        {
            frame = null;

            try
            {
                // alignment: ignore padding bytes at the end
                // message should at least have X bytes
                if (FrameData.Count < MessageMinSize + alignment)
                    return false;

                int length = FrameData.Count - alignment;
                byte[] data = new byte[length];

                FrameData.CopyTo(alignment, data, 0, length);

                // The first byte, or the first two bytes for word formats, after the padding hold
                // the packet length, little-endian on the wire.
                ushort msgLen = data[0];
                // CTR_BYTE and FILL_BYTE have a 2-byte header but only a 1-byte length, so they
                // are read like BYTE.
                if (FrameFormat != XCP_HEADER_LEN.BYTE && FrameFormat != XCP_HEADER_LEN.CTR_BYTE && FrameFormat != XCP_HEADER_LEN.FILL_BYTE)
                {
                    msgLen = BitConverter.ToUInt16(data, 0);
                    if (!BitConverter.IsLittleEndian)
                        msgLen = msgLen.changeEndianess();
                }

                // Total bytes to consume. For example, CTR_WORD with length 3 and a word checksum
                // gives 3 + 4 + 2 = 9.
                int frameLength = msgLen + BytesBeforeData + ChecksumLen;
                // Only a length of 0 can fall below the minimum. The whole buffer is then dropped
                // so reading can start over.
                if (frameLength < MessageMinSize)
                {
                    FrameData.Clear();
                    return false;
                }

                if (data.Length < frameLength)
                    return false;

                // The padding and the frame are removed before the checksum test, so a frame with
                // a bad checksum is discarded and not parsed again.
                FrameData.RemoveRange(0, alignment + frameLength);
                alignment = 0;

                // checksum
                if (ChecksumLen > 0 && !checksumValid(data, frameLength))
                {
                    string log = $"Unexpected ({cSxI}) checksum for {BitConverter.ToString(data, 0, frameLength)}!";

                    if (!logChecksumError)
                    {
                        logChecksumError = true;
                        LOG.Error(log);
                    }

                    return false;
                }

                var frameData = data;
                // The checksum bytes are cut off so that XCPFrame gets only the header and
                // payload.
                if (ChecksumLen > 0)
                {
                    int frameSize = frameLength - ChecksumLen;
                    frameData = new byte[frameSize];
                    Buffer.BlockCopy(data, 0, frameData, 0, frameSize);
                }

                //this array might have padding bytes at the end
                frame = new XCPFrame(type, source, frameData, false, FrameFormat);

                switch (Alignment)
                {
                    case XCP_ALIGNMENT._16_BIT:
                    case XCP_ALIGNMENT._32_BIT:
                    case XCP_ALIGNMENT._64_BIT:
                        // The gap between frameLength rounded up by alignUp and frameLength itself
                        // becomes the padding to skip before the next packet.
                        alignment = frameLength.alignUp((int)Alignment) - frameLength;
                        break;
                }

                return true;
            }
            catch (Exception e)
            {
                // Any unexpected error clears all buffered bytes and the search state instead of
                // leaving a partial packet behind.
                reset();
                LOG.Error($"caught receive buffer exception", e);
                return false;
            }
        }

        public bool getFrameFromData(XCPType type, string source, IEnumerable<byte> data, out XCPFrame frame)
        {
            lock (FrameData)
            {
                // Without framing, the new bytes are appended and parsing runs once. Remaining
                // complete packets stay buffered for later calls, which may pass null data to
                // drain them.
                if (m_Framing == null) // no multiple sync characters without framing
                {
                    if (data != null)
                        FrameData.AddRange(data);

                    return getFrameFromBytes(type, source, out frame);
                }

                frame = null;
                int processed = 0;

                if (data != null)
                    RawBuffer.AddRange(data);

                // The loop stops after the first complete frame. Counting processed bytes lets the
                // bytes after it stay in RawBuffer.
                foreach (byte b in RawBuffer)
                {
                    processed++;
                    switch (searchState)
                    {
                        case SEARCH_STATE.WAIT_FOR_SYNC:
                            if (b == m_Framing.SYNC)
                                searchState = SEARCH_STATE.WAIT_FOR_COUNTER_OR_ESC;
                            // The SYNC byte itself is never stored in the packet.
                            continue; //no check by fall-through

                        case SEARCH_STATE.SYNC_BUT_FIRST_CHECK:
                            if (b == m_Framing.SYNC || b == m_Framing.ESC)
                                searchState = SEARCH_STATE.WAIT_FOR_COUNTER_OR_ESC;
                            else
                            {
                                // An ESC followed by anything other than SYNC or ESC is invalid,
                                // so the partial packet is dropped and the search waits for a new
                                // SYNC.
                                searchState = SEARCH_STATE.WAIT_FOR_SYNC;
                                FrameData.Clear();
                                continue;
                            }
                            break;

                        case SEARCH_STATE.WAIT_FOR_COUNTER_OR_ESC:
                            if (b == m_Framing.ESC)
                            {
                                searchState = SEARCH_STATE.SYNC_BUT_FIRST_CHECK;
                                continue;
                            }
                            break;
                    }

                    // Parsing is tried after every stored byte, so a frame is returned exactly
                    // when its last byte arrives.
                    FrameData.Add(b);
                    if (getFrameFromBytes(type, source, out frame))
                    {
                        searchState = SEARCH_STATE.WAIT_FOR_SYNC;
                        break;
                    }
                    else if (FrameData.Count == 0)
                        searchState = SEARCH_STATE.WAIT_FOR_SYNC;
                }

                RawBuffer.RemoveRange(0, processed);
                return frame != null;
            }
        }

        static int getBytesBeforeData(XCP_HEADER_LEN frameFmt)
        {
            switch (frameFmt)
            {
                case XCP_HEADER_LEN.BYTE:
                    return 1;
                case XCP_HEADER_LEN.WORD:
                case XCP_HEADER_LEN.FILL_BYTE:
                case XCP_HEADER_LEN.CTR_BYTE:
                    return 2;
                case XCP_HEADER_LEN.FILL_WORD:
                case XCP_HEADER_LEN.CTR_WORD:
                    return 4;
            }

            // Any other format throws here, so an unsupported header length fails already in the
            // constructor.
            throw new NotSupportedException(frameFmt.ToString());
        }

        /// <summary>
        /// The checksum is computed over the bytes before it. A byte checksum is compared with the
        /// last byte. A word checksum is read little-endian from the last two bytes. Any other
        /// setting counts as valid.
        /// </summary>
        bool checksumValid(byte[] data, int frameLen)
        {
            int len = frameLen - ChecksumLen;
            switch (cSxI)
            {
                case ChecksumSxI.CHECKSUM_BYTE:
                    return data[frameLen - 1] == (byte)Checksum.buildChecksum(cType, data, 0, len, out _);

                case ChecksumSxI.CHECKSUM_WORD:
                    var u = BitConverter.ToUInt16(data, frameLen - 2);
                    if (!BitConverter.IsLittleEndian)
                        u = u.changeEndianess();
                    return u == (ushort)Checksum.buildChecksum(cType, data, 0, len, out _);

                default: return true;
            }
        }
    }
}
