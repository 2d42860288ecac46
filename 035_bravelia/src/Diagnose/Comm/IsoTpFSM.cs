/*
 * Drives one ISO-TP segmented transfer in both directions. The constructor picks a single frame or
 * a first frame from the payload size. getNextFrame hands out the next outgoing frame (single,
 * first, consecutive or flow control) and advances State. onReceived parses incoming frames,
 * gathers their payload in ReceivedData and also advances State. Both directions share State, the
 * sequence number and the block counter, and the state tells which call is due next: PendingSnd
 * and PendingSndFC call for getNextFrame, while PendingRcv and PendingRcvFC wait for received
 * frames. onReceivedFR removes a leading header before the same parsing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using bravelia.Comm.CAN;
using bravelia.Helpers;

namespace bravelia.Diagnose.Comm {
    public sealed class IsoTpFSM {
        /// <summary>
        /// Counts the frames left in the current block. When sending it is reloaded from the peer's
        /// block size; when receiving it is reloaded from our own mBlockSize.
        /// </summary>
        private int mBlockCounter;
        private bool mAwaitResponse;
        private int mDataBytes;
        /// <summary>
        /// Shared by both directions. Sending starts at 1 after the first frame; receiving is reset
        /// to 0 by a first frame and incremented before each check. Only the low nibble goes on the
        /// wire.
        /// </summary>
        private byte mSequenceNo;
        internal FrameType CurrentFrameType {
            get {
                return mFrameType; }
            private set {
                mFrameType = value; }
        }
        /// <summary>
        /// Separation time the peer asked for in its last flow-control frame, in microseconds as
        /// converted by stMinToMicroseconds.
        /// </summary>
        public int RequestSTMin;

        private byte mFrameSize;

        /// <summary>
        /// Block size from the peer's flow-control frame; with 0, all consecutive frames go out
        /// without waiting for another flow-control frame.
        /// </summary>
        private byte mRequestBlockSize;

        /// <summary>
        /// Our own block size and separation time, sent unchanged in our flow-control frames and
        /// used to count incoming blocks.
        /// </summary>
        private byte mBlockSize;

        private byte mSTMin;

        internal readonly List<byte> SendData;
        internal readonly List<byte> ReceivedData;

        internal MsgState State {
            get {
                return mMsgState; }
            set {
                mMsgState = value; }
        }

        private FrameType mFrameType;
        private MsgState mMsgState = MsgState.PendingSnd;
        internal int DataPos {
            get {
                return mDataPos; }
            private set {
                mDataPos = value; }
        }

        private int mDataPos;


        public IsoTpFSM(List<byte> dataToSend, bool awaitResponse, byte frameSize, byte blockSize, byte stMin) {
            ReceivedData = new List<byte> ( );
            SendData = dataToSend;
            mAwaitResponse = awaitResponse;
            mFrameSize = frameSize;
            mBlockSize = blockSize;
            mSTMin = stMin;
            // Frames of up to 8 bytes lose one byte to the PCI, and larger frames lose two because
            // the length needs its own byte: frameSize 8 gives 7, frameSize 64 gives 62.
            int bytes = mFrameSize <= 8 ? mFrameSize - 1 : mFrameSize - 2; // max. single frame payload
            CurrentFrameType = dataToSend.Count <= bytes ? FrameType.SF : FrameType.FF;
        }

        /// <summary>
        /// Converts a raw STmin byte. 0 to 127 are milliseconds (0x0A gives 10000), 0xF1 to 0xF9
        /// are 100 to 900 microseconds (0xF3 gives 300), and any other value gives 0.
        /// </summary>
        static int stMinToMicroseconds(byte e) {
            if (e <= 127)
                return (1000) * e;
            if (e >= 0xF1 && e <= 0xF9)
                return (e & 0xF) * 100;
            return 0;
        }

        /// <summary>
        /// Builds the next outgoing frame into f, as PCI bytes followed by payload and not padded
        /// to the frame size, and returns the new State. f stays null when State is neither
        /// PendingSnd nor PendingSndFC. Payload is taken from SendData at DataPos, which advances
        /// by the bytes copied.
        /// </summary>
        internal MsgState getNextFrame(out List<byte> f) {
            f = null;
            int remainingBytes = 0;
            var msgState = State;
            // Determine which data to return - based on message state
            switch (msgState) {
                case MsgState.PendingSnd:
                    switch (CurrentFrameType) {
                        case FrameType.SF:
                            remainingBytes = SendData.Count;
                            f = new List<byte> ( );
                            // A length too large for the 4-bit nibble (possible only with larger
                            // frames) gets a zero nibble, and the length goes in the next byte.
                            if (SendData.Count > 7) // escaped length in second byte
                            {
                                f.Add((byte)UDSCANPCIType.SF);
                                f.Add((byte)SendData.Count);
                            } else
                                f.Add((byte)((byte)UDSCANPCIType.SF | (SendData.Count & 0xF)));
                            State = mAwaitResponse ? MsgState.PendingRcv : MsgState.Success;
                            break;
                        case FrameType.FF:
                            f = new List<byte> ( );
                            // Lengths beyond the 12-bit field use the escaped form: PCI byte, a
                            // zero byte, then the length in four bytes, leaving frameSize - 6
                            // bytes for payload.
                            if (SendData.Count > 4095) {
                                f.Add((byte)UDSCANPCIType.FFEscape);
                                f.Add(0);
                                f.AddRange(((long)SendData.Count).numToArray(4));
                                remainingBytes = mFrameSize - 2 - 4;
                            } else {
                                // size is a 12-bit value
                                f.Add((byte)((byte)UDSCANPCIType.FF | (SendData.Count >> 8 & 0xF)));
                                f.Add((byte)(SendData.Count & 0xFF));
                                // Example: 100 bytes in 8-byte frames puts 0x0 in the first byte's
                                // nibble and 0x64 in the second byte. Six payload bytes follow,
                                // leaving 94 for consecutive frames.
                                remainingBytes = mFrameSize - 2;
                            }

                            State = MsgState.PendingRcvFC;
                            CurrentFrameType = FrameType.CF;
                            // Moves the sequence number to 1 for the first consecutive frame.
                            mSequenceNo++;
                            break;
                        case FrameType.CF:
                            // Each consecutive frame carries up to frameSize - 1 bytes: 94 bytes
                            // left with 8-byte frames makes 14 frames, the last one carrying 3.
                            remainingBytes = Math.Min(SendData.Count - DataPos, mFrameSize - 1);
                            f = new List<byte> {
                                (byte)((byte)UDSCANPCIType.CF | (mSequenceNo & 0xF))
                            };
                            mSequenceNo++;

                            // The frame holding the last byte ends the send. Otherwise each frame
                            // counts down the block, and when a nonzero block size is used up the
                            // counter is reloaded and State waits for the next flow-control frame.
                            // With block size 0 the counter drops below zero and never stops the
                            // send.
                            if (SendData.Count == DataPos + remainingBytes)
                                State = mAwaitResponse ? MsgState.PendingRcv : MsgState.Success;
                            // block complete, wait for next flow control frame?
                            else if (--mBlockCounter == 0 && mRequestBlockSize > 0) {
                                mBlockCounter = mRequestBlockSize;
                                State = MsgState.PendingRcvFC;
                            }

                            break;
                    }
                    break;
                case MsgState.PendingSndFC:
                    // Flow-control frame with status clear-to-send (0x30), advertising our block
                    // size and STmin; consecutive frames are expected next.
                    f = new List<byte> { 0x30, mBlockSize, mSTMin };
                    State = MsgState.PendingRcv;
                    break;
            }

            // Only the send paths set remainingBytes, so a flow-control frame carries no payload.
            if (remainingBytes > 0) {
                f.AddRange(SendData.GetRange(DataPos, remainingBytes));
                DataPos = DataPos + remainingBytes;
            }

            return State;
        }

        public MsgState onReceived(CANFrame frame) {
            return onReceived(frame.Data);
        }

        /// <summary>
        /// Needs at least 8 bytes. Drops the first 4, reads two 16-bit values from the next 4, and
        /// parses the remaining bytes as an ISO-TP frame.
        /// </summary>
        public MsgState onReceivedFR(byte[] data) {
            if (data == null || data.Length < 8)
                return State;
            var a = new byte[data.Length - 4];
            Array.Copy(data, 4, a, 0, a.Length);

            ushort sa = BitConverter.ToUInt16(a, 0);
            if (BitConverter.IsLittleEndian) sa = sa.changeEndianess();

            ushort ta = BitConverter.ToUInt16(a, 2);
            if (BitConverter.IsLittleEndian) ta = ta.changeEndianess();

            return onReceived(a.Skip(4).ToArray());
        }

            /// <summary>
            /// Dispatches on the high nibble of the first byte, appends the frame's payload to
            /// ReceivedData and returns the new State. Empty or too-short input leaves State
            /// unchanged.
            /// </summary>
            public MsgState onReceived(byte[] data) {
              if ( data == null || data.Length == 0 )
                return State;
              int i = 0 ;
              int dataLen = 0 ;
              var frameType  = (FrameType)((byte)( data [ i ] & 0xF0) );
              switch ( frameType ) {
              case FrameType.SF:
                dataLen = data[i++] & 0x0F;
                // A zero length nibble means the length is in the next byte.
                if (dataLen == 0) {
                  if (data.Length < 2)
                    return State;
                  dataLen = (data[i++]);
                }
                // Nothing is stored and State is left as it was, so the caller keeps waiting for
                // the real answer.
                if (data.Length > 3 && data[1] == 0x7F && data[3] == 0x78) { // check for NRC 0x78 ( response pending)
                  dataLen = 0;
                  break;
                }
                State = MsgState.Success;
                break;
              case FrameType.FF: // first frame
                if ( data.Length < 2 )
                  return State;
                // 12-bit length from the low nibble of the first byte and the whole second byte.
                // Zero signals a 4-byte escaped length, and arrayToNum moves i past it.
                int firstFrameBytes = ((data[ i++] & 0xF) << 8) + data[ i++];
                if ( firstFrameBytes == 0 ) {
                  if ( data.Length < i + 4 )
                    return State;
                  long escapedBytes = ( long ) data.arrayToNum ( ref i, 4 );
                  if ( escapedBytes < 0 || escapedBytes > int.MaxValue )
                    return State;
                  firstFrameBytes = ( int ) escapedBytes;
                }
                // Reset for a new message, so the first consecutive frame must carry sequence
                // number 1. PendingSndFC makes getNextFrame answer with a flow-control frame next.
                mSequenceNo = 0;
                mDataBytes = firstFrameBytes;
                ReceivedData.Clear ( );
                dataLen = data.Length - i;
                State = MsgState.PendingSndFC;
                mBlockCounter = mBlockSize;
                break;
              case FrameType.CF: // consecutive frame
                // Incremented before the check and compared modulo 16 because only the low nibble
                // is transmitted, so 0 follows 15.
                ++mSequenceNo;
                var sn = data[i++] & 0xF;
                if ( mSequenceNo % 16 != sn ) {
                  State = MsgState.ErrUnexpectedSequenceNo;
                  break;
                }
                dataLen = data.Length - i;
                // Once the announced total is reached, dataLen is cut to what is still missing,
                // which drops padding bytes. Example: total 20 with 18 held and 7 payload bytes
                // takes only 2.
                if ( mDataBytes <= ReceivedData.Count + dataLen ) {
                  State = MsgState.Success;
                  dataLen = mDataBytes - ReceivedData.Count;
                  break;
                } else if ( mBlockSize > 0 ) {
                  --mBlockCounter;
                  if ( mBlockCounter == 0 ) {
                    State = MsgState.PendingSndFC;
                    mBlockCounter = mBlockSize;
                  }
                }
                break;
              case FrameType.FC: // flow control
                // Flow control is accepted only while a send is waiting for it.
                if ( State != MsgState.PendingRcvFC ) {
                  State = MsgState.ErrReceivedUnexpectedFCFrame;
                  break;
                }
                if ( data.Length < 3 )
                  return State;
                // Flow statuses other than Overflow and ClearToSend leave State at PendingRcvFC,
                // so the sender keeps waiting. Block size and STmin are stored in every case that
                // reaches this point.
                switch ( ( FlowStatus ) ( byte ) ( data[ i++] & 0xF ) ) {
                case FlowStatus.Overflow:
                  State = MsgState.ErrFlowControlOverflow;
                  break;
                case FlowStatus.ClearToSend:
                  State = MsgState.PendingSnd;
                  break;
                }
                mRequestBlockSize = data[i++];
                mBlockCounter = mRequestBlockSize;
                RequestSTMin = stMinToMicroseconds(data[i++]);
                break;
              }
              // Payload starts after the PCI bytes already consumed through i.
              if ( dataLen > 0 )
                ReceivedData.AddRange ( data.Skip ( i ).Take ( dataLen ) );
              return State;
            }
    }
}
