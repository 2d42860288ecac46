using System;
using System.Linq;
using System.Text;
using bravelia.ASAP2.XCP;
using System.Runtime.InteropServices;
using bravelia.Helpers;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// Represents XCP Frame.
    /// </summary>
    /// <seealso cref="Frame" />
    public sealed class XCPFrame : Frame
    {
        #region Frame Byte Indexes

        /// <summary>
        /// Offsets apply to Data after the transport header has been stripped. Byte 0 holds the
        /// command or response PID, and byte 1 the event or error code.
        /// </summary>
        public const int ResponseIndex = 0;
        public const int CmdIndex = 0;
        public const int EventCodeIndex = 1;

        #endregion

        #region Private Fields

        /// <summary>
        /// When source is empty, Address shows only the transport type.
        /// </summary>
        private string source = string.Empty;

        private readonly XCPType type;
        private readonly XCP_HEADER_LEN headerType;
        private ushort len;
        private ushort ctr;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="XCPFrame"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="source">The source.</param>
        /// <param name="data">The data.</param>
        /// <param name="isMasterFrame">if set to <c>true</c> [is master frame].</param>
        /// <param name="frameFmt">The frame header type.</param>
        public XCPFrame(XCPType type, string source, byte[] data, bool isMasterFrame, XCP_HEADER_LEN frameFmt) 
            : base(isMasterFrame)
        {
            this.type = type;
            this.source = source;
            this.headerType = frameFmt;

            // A header format with underlying value 0 keeps the data unchanged, just like NotSet.
            if (HeaderType == 0)
            {
                Data = data;
                Len = (ushort)data.Length;
                return;
            }

            // Remove Header Len and Ctr if present
            var offset = getHeaderLengthInByte(HeaderType);

            switch (HeaderType)
            {
                case XCP_HEADER_LEN.NotSet:
                    Data = data;
                    Len = (ushort)data.Length;
                    return;
                case XCP_HEADER_LEN.BYTE:
                case XCP_HEADER_LEN.FILL_BYTE:
                    Len = data[0];
                    break;
                case XCP_HEADER_LEN.CTR_BYTE:
                    Len = data[0];
                    Ctr = data[1];
                    break;
                case XCP_HEADER_LEN.WORD:
                case XCP_HEADER_LEN.FILL_WORD:
                    // Header words are treated as little-endian on the wire and swapped only on
                    // big-endian hosts.
                    Len = BitConverter.ToUInt16(data, 0);
                    if (!BitConverter.IsLittleEndian)
                        Len = Len.changeEndianess();
                    break;
                case XCP_HEADER_LEN.CTR_WORD:
                    Len = BitConverter.ToUInt16(data, 0);
                    Ctr = BitConverter.ToUInt16(data, 2);
                    if (!BitConverter.IsLittleEndian)
                    {
                        Len = Len.changeEndianess();
                        Ctr = Ctr.changeEndianess();
                    }
                    break;
            }

            // Copies at most Len bytes, so trailing fill after the payload is dropped, and fewer
            // if the buffer is short. Example: CTR_WORD, 10 bytes received, Len 4 gives Data =
            // bytes 4 to 7.
            int len = Math.Min(Len, data.Length - offset);
            Data = new byte[len];
            Buffer.BlockCopy(data, offset, Data, 0, len);
        }

        #endregion

        #region Public Properties
        
        /// <summary>
        /// Gets the type.
        /// </summary>
        public XCPType Type
        {
            get { return type; }
        }

        /// <summary>
        /// Gets the frame header type.
        /// </summary>
        private XCP_HEADER_LEN HeaderType
        {
            get { return headerType; }
        }

        /// <summary>
        /// Gets the destination/source address.
        /// </summary>
        /// <returns>string address</returns>
        public string Address
        {
            get { return string.IsNullOrEmpty(source) ? Type.ToString() : $"{getRWIndicator()} {Type} {source}"; }
        }

        /// <summary>
        /// Gets the length of the data part.
        /// </summary>
        /// <returns>
        /// Length
        /// </returns>
        public ushort Len
        {
            get { return len; }
            private set { len = value; }
        }

        /// <summary>
        /// Gets the block counter of this frame.
        /// </summary>
        /// <returns>
        /// Counter
        /// </returns>
        public ushort Ctr
        {
            get { return ctr; }
            private set { ctr = value; }
        }

        /// <summary>
        /// Indicates, if this frame is an DAQ response
        /// </summary>
        /// <returns>true or false</returns>
        public bool IsDAQ
        {
            // XCP reserves PIDs 0xFC to 0xFF for slave SERV, EV, ERR and RES packets. Any other
            // first byte in a slave frame is a DAQ PID, and master frames are never DAQ.
            get { return !IsMasterFrame && Data.Length > 0 && Data[0] < 0xFC; }
        }

        /// <summary>
        /// Indicates, if this frame is an error response
        /// </summary>
        /// <returns>true or false</returns>
        public bool IsError
        {
            // 0xFE is the XCP error packet PID.
            get { return !IsMasterFrame && Data.Length > 0 && Data[CmdIndex] == 0xFE; }
        }

        #endregion

        #region Private

        /// <summary>
        /// Gets the length of the header in byte.
        /// </summary>
        /// <param name="frameHeader">The frame header.</param>
        /// <returns>
        /// Length in Byte
        /// </returns>
        private static int getHeaderLengthInByte(XCP_HEADER_LEN frameHeader)
        {
            // Fill variants add one padding unit after the length, and counter variants add a
            // counter of the same width. Unknown formats, including NotSet, have no header.
            switch (frameHeader)
            {
                case XCP_HEADER_LEN.BYTE:
                    return 1;

                case XCP_HEADER_LEN.CTR_BYTE:
                case XCP_HEADER_LEN.FILL_BYTE:
                case XCP_HEADER_LEN.WORD:
                    return 2;

                case XCP_HEADER_LEN.CTR_WORD:
                case XCP_HEADER_LEN.FILL_WORD:
                    return 4;

                default:
                    return 0;
            }
        }
        #endregion

        #region public

        /// <summary>
        /// Returns the type of this frame.
        /// </summary>
        /// <returns>type as string</returns>
        public string getTypeStr()
        {
            string type = string.Empty;
            if (IsMasterFrame)
            {
                // Master frames are labelled by the command code in byte 0.
                type = ((CommandCode)Data[0]).ToString();
            }
            else if (IsDAQ)
            {
                type = "DAQ";
            }
            else if (Data.Length > 0)
            {
                var pid = (PIDSlaveMaster)Data[0];
                switch (pid)
                {
                    case PIDSlaveMaster.EV:
                        // The event or error code is decoded only when a second byte exists.
                        type = Data.Length > 1 ? $"{pid}({(EventCodes)Data[1]})" : pid.ToString();
                        break;

                    case PIDSlaveMaster.ERR:
                        type = Data.Length > 1 ? $"{pid}({(CmdResult)Data[1]})" : pid.ToString();
                        break;

                    default:
                        type = pid.ToString();
                        break;
                }
            }
            else
            {
                type = "Unknown";
            }
            return type;
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents this instance.
        /// </summary>
        /// <returns>as string</returns>
        public override string ToString()
        {
            string type;
            // Empty frames are labelled "Unknown", like getTypeStr does.
            byte firstByte = Data.Length > 0 ? Data[0] : (byte)0;
            if (Data.Length == 0)
                type = "Unknown";
            else if (IsMasterFrame)
                type = ((CommandCode)firstByte).ToString();
            else if (firstByte >= 0xFC)
                type = ((PIDSlaveMaster)firstByte).ToString();
            else
                type = $"DAQ {firstByte:X2}";

            return $"{getTimeStr(0)} - Len:{Len}, Ctr:{Ctr}, {type} from {Address}";
        }

        /// <summary>
        /// Exports the frame data to a CSV compatible string.
        /// </summary>
        /// <returns>
        /// string
        /// </returns>
        public override string toCSV()
        {
            // The seven fields follow the column order of XCPFrameQueue.LogFileCSVHeader.
            return toExportString("{0};\"{1}\";{2};\"{3}\";\"{4}\";\"{5}\";\"{6}\"", '"');
        }

        /// <summary>
        /// Copies frame data to a clipboard compatible string.
        /// </summary>
        /// <returns>
        /// string
        /// </returns>
        public override string toClipboard()
        {
            return toExportString("{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}", '\t');
        }

        private string toExportString(string format, char quote)
        {
            // CAN frames carry no counter, so "-" is written instead.
            return string.Format(format, getTimeStr(0), Address, Data.Length, Type != XCPType.CAN ? Ctr.ToString() : "-", getTypeStr(), getDataStr(), getDataASCIIStr(quote));
        }

        /// <summary>
        /// Gets the total length.
        /// </summary>
        /// <returns>length in bit</returns>
        public int getRawFrameLength()
        {
            // Master frames count only the payload. Slave frames on non-CAN transports add the
            // header length. Example: UDP with CTR_WORD and 8 data bytes gives (8 + 4) * 8 = 96
            // bits. Other transport types throw.
            int count;
            if (IsMasterFrame)
            {
                count = Data.Length;
            }
            else
            {
                count = Data.Length;
                switch (Type)
                {
                    case XCPType.CAN:
                        break;

                    case XCPType.UDP:
                    case XCPType.TCP:
                    case XCPType.USB:
                    case XCPType.SxI:
                        count += getHeaderLengthInByte(headerType);
                        break;

                    default:
                        throw new NotImplementedException();
                }
            }
            return count * 8;
        }

        /// <summary>
        /// Converts an XCP frame to a byte array.
        /// </summary>
        /// <typeparam name="T">Must be read structure - sequential!</typeparam>
        /// <param name="frameFmt">The frame header format.</param>
        /// <param name="ctr">The block counter.</param>
        /// <param name="objectToSend">Class to be converted to byte[].</param>
        /// <param name="additionalData">Addtional data to be appended to frame.</param>
        /// <returns>
        /// Full XCP frame as byte array
        /// </returns>
        public static byte[] toByteArray<T>(XCP_HEADER_LEN frameFmt, ushort ctr, T objectToSend, byte[] additionalData = null) where T : class
        {
            IntPtr pnt = IntPtr.Zero;
            // Marshal.SizeOf needs T to have a sequential or explicit layout. The ushort cast
            // truncates sizes above 65535.
            int xcpFrameDataLen = (ushort)Marshal.SizeOf(typeof(T));
            int addLen = additionalData == null ? 0 : additionalData.Length;
            int headerLenoffset = getHeaderLengthInByte(frameFmt);
            byte[] data = new byte[headerLenoffset + xcpFrameDataLen + addLen];
            byte[] buffer;

            switch (frameFmt)
            {
                case XCP_HEADER_LEN.BYTE:
                    // The length byte wraps for payloads above 255 bytes.
                    data[0] = (byte)(xcpFrameDataLen + addLen);
                    break;

                case XCP_HEADER_LEN.FILL_BYTE:
                    data[0] = (byte)(xcpFrameDataLen + addLen);
                    data[1] = 0;
                    break;

                case XCP_HEADER_LEN.CTR_BYTE:
                    data[0] = (byte)(xcpFrameDataLen + addLen);
                    data[1] = (byte)ctr;
                    break;

                case XCP_HEADER_LEN.WORD:
                    // The length word is always written little-endian, whatever the host byte
                    // order.
                    buffer = BitConverter.GetBytes((ushort)(xcpFrameDataLen + addLen));
                    if (BitConverter.IsLittleEndian)
                    {
                        data[0] = buffer[0];
                        data[1] = buffer[1];
                    }
                    else
                    {
                        data[0] = buffer[1];
                        data[1] = buffer[0];
                    }
                    break;

                case XCP_HEADER_LEN.FILL_WORD:
                    buffer = BitConverter.GetBytes((ushort)(xcpFrameDataLen + addLen));
                    if (BitConverter.IsLittleEndian)
                    {
                        data[0] = buffer[0];
                        data[1] = buffer[1];
                    }
                    else
                    {
                        data[0] = buffer[1];
                        data[1] = buffer[0];
                    }
                    data[2] = 0;
                    data[3] = 0;
                    break;

                case XCP_HEADER_LEN.CTR_WORD:
                    buffer = BitConverter.GetBytes((ushort)(xcpFrameDataLen + addLen));
                    // The counter is written little-endian. CTR_BYTE keeps only its low byte.
                    var ctrBuffer = BitConverter.GetBytes(ctr);

                    if (BitConverter.IsLittleEndian)
                    {
                        data[0] = buffer[0];
                        data[1] = buffer[1];
                        data[2] = ctrBuffer[0];
                        data[3] = ctrBuffer[1];
                    }
                    else
                    {
                        data[0] = buffer[1];
                        data[1] = buffer[0];
                        data[2] = ctrBuffer[1];
                        data[3] = ctrBuffer[0];
                    }

                    break;
            }

            try
            {
                // Create object first
                pnt = Marshal.AllocHGlobal(xcpFrameDataLen);
                Marshal.StructureToPtr(objectToSend, pnt, false);

                // Check for header bytes
                if (headerLenoffset > 0)
                {
                    byte[] b2 = new byte[xcpFrameDataLen];
                    Marshal.Copy(pnt, b2, 0, xcpFrameDataLen);
                    Buffer.BlockCopy(b2, 0, data, headerLenoffset, xcpFrameDataLen);
                }
                else
                {
                    Marshal.Copy(pnt, data, 0, xcpFrameDataLen);
                }

                // Extra data is appended directly after the marshalled structure.
                if (additionalData != null)
                    Buffer.BlockCopy(additionalData, 0, data, (headerLenoffset + xcpFrameDataLen), addLen);
            }
            finally
            {
                // The unmanaged buffer is freed even when marshalling throws.
                if (pnt != IntPtr.Zero)
                    Marshal.FreeHGlobal(pnt);
            }

            return data;
        }

        #endregion
    }
}
