/*
 * Holds one CCP message seen on a CAN bus and turns it into log text. It also converts byte arrays
 * to and from marshalled class instances. The first payload byte and the master flag from the
 * Frame base decide the kind of message. Master frames are commands. Slave frames starting at 0xFE
 * or above are replies, and lower first bytes are DAQ data. That choice drives IsDAQ, IsError, Ctr
 * and getTypeStr. toCSV and toClipboard both go through toStr, which writes eight columns in the
 * same order as the CSV header of CCPFrameQueue.
 */
using System;
using System.Globalization;
using System.Runtime.InteropServices;
using bravelia.Comm.CAN;

namespace bravelia.Comm.CCP
{
    public sealed class CCPFrame : Frame
    {
        public const int ResponseIndex = 0;

        public string BusID;
        uint m_id;

        public CCPFrame(ref string busID, uint canID, byte[] data, bool isMasterFrame) : base(isMasterFrame)
        {
            BusID = busID;
            ID = canID;
            Data = data;
        }

        public string Address => $"{getRWIndicator()} {CANProvider.toCANIDString(ID)}";
        public int Len => Data.Length;
        /// <summary>
        /// The setter is private, so the CAN ID is fixed by the constructor and Address and
        /// getRawFrameLength always use that value.
        /// </summary>
        public uint ID { get => m_id; private set => m_id = value; }
        /// <summary>
        /// A slave frame counts as DAQ only when its first byte is below 0xFE. An empty slave
        /// payload is neither DAQ nor error.
        /// </summary>
        public bool IsDAQ => !IsMasterFrame && Data.Length > 0 && Data[0] < 0xFE;
        /// <summary>
        /// An error needs a slave frame with first byte 0xFF and a nonzero second byte; for example
        /// {0xFF, 0x00, ...} is not an error but {0xFF, 0x30, ...} is.
        /// </summary>
        public bool IsError => !IsMasterFrame && Data.Length > 1 && Data[0] == 0xFF && Data[1] != 0;

        /// <summary>
        /// The counter sits at byte 1 in a command and at byte 2 in a reply. For example, command
        /// {0x01, 0x07} gives "7". DAQ frames, and payloads too short to reach the byte, give an
        /// empty string.
        /// </summary>
        public string Ctr
        {
            get
            {
                if (IsDAQ)
                    return string.Empty;

                if (IsMasterFrame)
                    return Data.Length > 1 ? Data[1].ToString(CultureInfo.InvariantCulture) : string.Empty;
                else
                    return Data.Length > 2 ? Data[2].ToString(CultureInfo.InvariantCulture) : string.Empty;
            }
        }

        /// <summary>
        /// A command is named by casting byte 0 to CommandCode. A slave frame with byte 0 of 0xFE
        /// or above is named by PIDSlaveMaster, with the CmdResult of byte 1 in parentheses when
        /// present. Any other slave frame is reported as "DAQ".
        /// </summary>
        public string getTypeStr()
        {
            string strRet = string.Empty;
            if (IsMasterFrame)
            {
                strRet = ((CommandCode)Data[0]).ToString();
            }
            else // Response
            {
                PIDSlaveMaster pidSlave = (PIDSlaveMaster)Data[0];
                if (Data[0] >= 0xFE)
                {
                    strRet = Data.Length > 1 ? $"{pidSlave}({(CmdResult)Data[1]})" : pidSlave.ToString();
                }
                else
                {
                    strRet = "DAQ";
                }
            }

            return strRet;
        }

        /// <summary>
        /// Text columns are quoted and separated by ';'. The character passed on is the one
        /// getDataASCIIStr receives for the ASCII column.
        /// </summary>
        public override string toCSV()
        {
            return toStr("{0};\"{1}\";\"{2}\";{3};{4};\"{5}\";\"{6}\";\"{7}\"", '\"');
        }

        public override string toClipboard()
        {
            return toStr("{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}", '\t');
        }

        /// <summary>
        /// The column order must stay in step with the LogFileCSVHeader of CCPFrameQueue: time,
        /// bus, address, length, counter, type, payload, ASCII.
        /// </summary>
        string toStr(string format, char sep)
        {
            return string.Format(format,
                getTimeStr(0d),
                BusID,
                Address,
                Data.Length,
                Ctr,
                getTypeStr(),
                getDataStr(),
                getDataASCIIStr(sep));
        }

        public int getRawFrameLength()
        {
            return CANFrame.getRawFrameLength(ID, Data);
        }

        public static bool convertToReference<T>(byte[] data, out T result) where T : class, new()
        {
            return convertToReference<T>(data, out result, out _);
        }

        /// <summary>
        /// The first Marshal.SizeOf(T) bytes go to an unmanaged buffer and are marshalled into a
        /// new T. Any bytes left over are returned as additionalData, which stays null when nothing
        /// is left. For example, a 4-byte layout and 6 input bytes leave 2 extra bytes. Any
        /// exception, such as input shorter than the layout, yields false. The buffer is freed in
        /// every case.
        /// </summary>
        public static bool convertToReference<T>(byte[] data, out T result, out byte[] additionalData) where T : class, new()
        {
            result = default;
            additionalData = null;

            IntPtr ptr = IntPtr.Zero;
            try
            {
                Type objType = typeof(T);
                int msgSize = Marshal.SizeOf(objType);

                ptr = Marshal.AllocHGlobal(msgSize);
                Marshal.Copy(data, 0, ptr, msgSize);

                result = (T)Marshal.PtrToStructure(ptr, objType);
                int remain = data.Length - msgSize;
                if (remain > 0)
                {
                    additionalData = new byte[remain];
                    Buffer.BlockCopy(data, msgSize, additionalData, 0, remain);
                }

                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                if (ptr != IntPtr.Zero)
                    Marshal.FreeHGlobal(ptr);
            }
        }

        public static byte[] toByteArray<T>(T objectToSend) where T : class
        {
            return toByteArray<T>(objectToSend, null);
        }

        /// <summary>
        /// The reverse of convertToReference. The object is marshalled into a temporary unmanaged
        /// buffer and copied into the start of the result, and additionalData is appended after it.
        /// Exceptions are not caught here, but the buffer is still freed.
        /// </summary>
        public static byte[] toByteArray<T>(T objectToSend, byte[] additionalData) where T : class
        {
            IntPtr ptr = IntPtr.Zero;
            int msgSize = Marshal.SizeOf(typeof(T));

            int addLength = additionalData == null ? 0 : additionalData.Length;
            byte[] returnBytes = new byte[msgSize + addLength];

            try
            {
                ptr = Marshal.AllocHGlobal(msgSize);
                Marshal.StructureToPtr(objectToSend, ptr, false);
                Marshal.Copy(ptr, returnBytes, 0, msgSize);

                if (additionalData != null)
                    Buffer.BlockCopy(additionalData, 0, returnBytes, msgSize, addLength);
            }
            finally
            {
                if (ptr != IntPtr.Zero)
                    Marshal.FreeHGlobal(ptr);
            }

            return returnBytes;
        }
    }
}
