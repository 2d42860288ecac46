/*
 * Serves the server side of an ASAP3-style binary telegram exchange: ParseCommand takes one
 * received telegram, reads its big-endian command word, carries out the command against an
 * Asap3Device and sends one big-endian answer over a TCP socket or serial port, chosen by
 * ASAP3CommunicationMode. BuildAnswer and GetAcknwoledgmentBuffer frame answers as a length word,
 * a command word, a status word, an optional payload and a 16-bit word checksum. Calls share
 * static state: the emulator LUN list, the map-number table, the channel and calibration-item
 * lists, and the last answer kept for REPEAT. INIT acknowledges and then resets that state through
 * ClearAllData.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Net.Sockets;
using GallaNor;
using LandaVik;
using System.Text;
using Asap3Messages;
using System.Threading;

namespace Asap3ClassLibrary
{

    /// <summary>
    /// All members are static, so every caller in the process shares one LUN list, one map table,
    /// one set of channel lists and one last-answer buffer. Nothing here locks them.
    /// </summary>
    public static class Asap3Shared
    {
        /// <summary>
        /// Selects the outbound path in SendBufferToAusy. TCPIP sends on TCPclient and RS232 writes
        /// to Asap3SerialPort. Any other value, UNDEFINED included, sends nothing and logs nothing.
        /// </summary>
        public enum Transport
        {
            UNDEFINED = -1,
            RS232 = 0,
            TCPIP = 1,
            // The same transports under the names the ASAP3 server (029) uses; _Remoting has no sender here.
            ComPort = RS232,
            TCP_IP = TCPIP,
            NetTCP = TCPIP,
            _Remoting = 2
        }

        /// <summary>
        /// Codes carried in error answers. GetAsapCodeFromELVENO_Code sends 0 to 11 as their own
        /// numbers and createASAPErrorCodeMessage describes them. 10001 answers a SET_PARAMETER
        /// refused because the caller's write flag is false.
        /// </summary>
        public enum Asap3ELVENOErrorCode
        {
            /// <summary>
            /// NoError is the starting status in ParseCommand and means no error answer is due.
            /// Cast to UInt16 it becomes 65535, outside the protocol codes 0 to 11.
            /// </summary>
            NoError = -1,
            ELVENO_ASAP3_MESSAGE_SYNTAX_ERROR = 0,
            ELVENO_ASAP3_RANGE_ERROR = 1,
            ELVENO_ASAP3_OPERATION_FAILED = 2,
            ELVENO_ASAP3_NOT_INITIALIZED = 3,
            ELVENO_ASAP3_DEVICE_NOT_FOUND = 4,
            ELVENO_ASAP3_EMULATOR_NOT_FOUND = 5,
            ELVENO_ASAP3_MAP_NOT_FOUND = 6,
            ELVENO_ASAP3_DATA_NOT_AVAILABLE = 7,
            ELVENO_ASAP3_COULD_NOT_CHANGE = 8,
            ELVENO_ASAP3_INVALID_ACCESS_MODE = 9,
            ELVENO_ASAP3_VALUE_NOT_FOUND = 10,
            ELVENO_ASAP3_RECORDER_NOT_INITIALIZED = 11,
            ELVENO_UNAUTHORIZED_FEATURE = 10001,
        }

        /// <summary>
        /// Uses the same numbers 0 to 11 as the ELVENO codes, without the 10001 entry.
        /// </summary>
        public enum Asap3ATIErrorCode
        {
            NoError = -1,
            ATI_ASAP3_MESSAGE_SYNTAX_ERROR = 0,
            ATI_ASAP3_RANGE_ERROR = 1,
            ATI_ASAP3_OPERATION_FAILED = 2,
            ATI_ASAP3_NOT_INITIALIZED = 3,
            ATI_ASAP3_DEVICE_NOT_FOUND = 4,
            ATI_ASAP3_EMULATOR_NOT_FOUND = 5,
            ATI_ASAP3_MAP_NOT_FOUND = 6,
            ATI_ASAP3_DATA_NOT_AVAILABLE = 7,
            ATI_ASAP3_COULD_NOT_CHANGE = 8,
            ATI_ASAP3_INVALID_ACCESS_MODE = 9,
            ATI_ASAP3_VALUE_NOT_FOUND = 10,
            ATI_ASAP3_RECORDER_NOT_INITIALIZED = 11,
        }

        /// <summary>
        /// ATI has value 0, the value of ASAP3CurrentDialect under which GetAsapCodeFromELVENO_Code
        /// runs its switch.
        /// </summary>
        public enum Asap3Dialect
        {
            ATI = 0,
        }

        /// <summary>
        /// One measurement channel. Because it is a struct, an entry read from a list is a copy, so
        /// a change only sticks when it is stored back by index, as GET_ONLINE_VALUE does with
        /// readWriteTime.
        /// </summary>
        public struct AsapChannelType
        {
            public string channelname;
            public Int16 emulatorLUN;
            public bool validValue;
            /// <summary>
            /// Sent as a big-endian 4-byte IEEE float in GET_ONLINE_VALUE answers.
            /// </summary>
            public float value;
            public System.DateTime readWriteTime;
        }

        /// <summary>
        /// Defaults to 0, which selects the ATI branch in GetAsapCodeFromELVENO_Code.
        /// </summary>
        public static Int16 ASAP3CurrentDialect;
        /// <summary>
        /// Map-number table. SELECT_LOOK_UP_TABLE looks entries up by Code (LUN) and Label
        /// (variable name), and GET and PUT_LOOK_UP_TABLE look them up by Index (map number).
        /// ParseCommand creates it on first use and ClearAllData replaces it.
        /// </summary>
        static private List<MeasurementItem> ASAPMapDescriptor;
        /// <summary>
        /// Last map number handed out. EnsureMapVariableCoordinates increments it before storing,
        /// so numbering starts at 1.
        /// </summary>
        static private Int16 last_map_opened;
        /// <summary>
        /// Until this is set to TCPIP or RS232, SendBufferToAusy sends nothing.
        /// </summary>
        public static Transport ASAP3CommunicationMode = Transport.UNDEFINED;
        /// <summary>
        /// Command codes that ParseCommand reads from bytes 2-3 of each telegram and echoes in the
        /// answer header.
        /// </summary>
        public const Int16 REPEAT_COMMAND = 0;
        public const Int16 INIT_COMMAND = 2;
        public const Int16 SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND = 3;
        public const Int16 SELECT_LOOK_UP_TABLE = 6;
        public const Int16 PUT_LOOK_UP_TABLE = 7;
        public const Int16 GET_LOOK_UP_TABLE = 8;
        public const Int16 PARAMETER_FOR_VALUE_ACQUISITION_COMMAND = 12;
        public const Int16 SWITCHING_OFFLINE_ONLINE_COMMAND = 13;
        public const Int16 GET_ONLINE_VALUE_COMMAND = 19;
        public const Int16 GET_PARAMETER_COMMAND = 14;
        public const Int16 SET_PARAMETER_COMMAND = 15;
        public const Int16 IDENTIFY_COMAMND = 20;
        public const Int16 EXIT_COMMAND = 50;
        /// <summary>
        /// Product name and version joined by SetServerName and padded to even length. It is
        /// returned in IDENTIFY answers.
        /// </summary>
        static private string servername = "";
        //********************************************************//
        //********************************************************//
        public static System.Net.Sockets.Socket TCPclient;
        /// <summary>
        /// Asap3SerialPort is used when the mode is RS232 and TCPclient when it is TCPIP. Neither
        /// is opened or closed in this class.
        /// </summary>
        public static SerialPort Asap3SerialPort;
        /// <summary>
        /// Milliseconds slept before every send, on both transports.
        /// </summary>
        public static Int32 AnswerDelay = 0;
        /// <summary>
        /// Copy of the last answer sent through Send_macro, resent as it is on REPEAT. It starts at
        /// 65535 bytes and is resized to each stored answer's exact length.
        /// </summary>
        public static byte[] lastsentbuffer = new byte[65535];
        /// <summary>
        /// The position in this list is the LUN. ParseCommand puts a placeholder with an empty Id
        /// at index 0, so LUNs created by SELECT_DESCRIPTION_FILE start at 1.
        /// </summary>
        public static List<Asap3EmulatorLUN> emulatorLuns = new List<Asap3EmulatorLUN>();
        /// <summary>
        /// Leading word of the IDENTIFY answer payload, written big-endian as 02 00.
        /// </summary>
        private static readonly Int16 SERVERREPLY = (Int16)512;
        /// <summary>
        /// Channels whose values GET_ONLINE_VALUE sends back, in list order. An empty
        /// PARAMETER_FOR_VALUE_ACQUISITION list or an INIT clears it.
        /// </summary>
        public static List<AsapChannelType> LoopReadingAsapChannels = new List<AsapChannelType>();
        public static List<AsapChannelType> WriteAsapChannels = new List<AsapChannelType>();
        /// <summary>
        /// Calibration item snapshot with axis values, table values and formatted strings. Like
        /// AsapChannelType it is a struct, so list entries are copies.
        /// </summary>
        public struct AsapCalibrationItemType
        {
            public string calibrationitemname;
            public Int16 emulatorLUN;
            public bool validValue;
            public float[] xValues;
            public float[] yValues;
            public float[] zValues;
            public string[,] FormattedStringValuesMatrix;
            public System.DateTime readWriteTime;
        }
        /// <summary>
        /// In this class these two lists are only ever cleared, by ClearAllData.
        /// </summary>
        public static List<AsapCalibrationItemType> LoopReadingAsapCalibrationItems = new List<AsapCalibrationItemType>();
        public static List<AsapCalibrationItemType> WriteAsapCalibrationItems = new List<AsapCalibrationItemType>();
        /// <summary>
        /// Name the client sends in IDENTIFY. It is exposed as AusyName and emptied by
        /// ClearAllData.
        /// </summary>
        private static string device_descriptor_file_name;

        /// <summary>
        /// Joins product name and version with a space, then pads odd lengths with one more space
        /// so the IDENTIFY payload stays a whole number of 16-bit words for Checksumbuffer. For
        /// example, "Abc" and "1" give "Abc 1" (5 characters), stored as "Abc 1 ".
        /// </summary>
        public static void SetServerName(string ProductName, string ProductVersion)
        {
            servername = ProductName + " " + ProductVersion;
            if (servername.Length % 2 == 1)
            {
                servername = servername + " ";
            }
        }

        /// <summary>
        /// Returns the name as stored. The padding is done in SetServerName; before that call the
        /// name is empty.
        /// </summary>
        public static string GetEvenLengthServerName()
        {
            return servername;
        }


        /// <summary>
        /// Wraps device_descriptor_file_name. ParseCommand sets it from the name text of an
        /// IDENTIFY telegram.
        /// </summary>
        public static string AusyName
        {
            get { return device_descriptor_file_name; }
            set { device_descriptor_file_name = value; }
        }

        //********************************************************//
        //********************************************************//

        public static bool SocketConnected(Socket s)
        {
            // Detects a peer that has closed: it waits up to 1000 microseconds for readability. A
            // socket that is readable yet has zero bytes available has been shut down by the other
            // side, so the method returns false. Every other combination counts as connected.
            bool part1 = s.Poll(1000, SelectMode.SelectRead);
            bool part2 = (s.Available == 0);
            if (part1 && part2)
                return false;
            else
                return true;
        }

        /// <summary>
        /// Adds the buffer as big-endian signed 16-bit words over the first overalllength - 2
        /// bytes, keeps the low 16 bits and returns them big-endian for the telegram's last two
        /// bytes. Example: 00 08 00 02 00 00 gives 8 + 2 + 0 = 10, returned as 00 0A.
        /// </summary>
        public static byte[] Checksumbuffer(int overalllength, byte[] buffer)
        {
            //in byte[] buffer is the complete AUSY telegram
            //out byte[] is 2 position checksum to concatenate to AUSY telegram
            byte[] checksumbuffer = new byte[2];
            int sum = 0;

            // Steps two bytes at a time and stops before the checksum slot, so whatever the slot
            // holds does not enter the sum.
            for (int i = 0; i < (overalllength - 2); i = i + 2)
            {
                Array.Resize<byte>(ref checksumbuffer, 2);
                Array.Copy(buffer, i, checksumbuffer, 0, 2);
                // Swaps to little-endian so BitConverter on a little-endian host reads the word as
                // it was sent.
                Array.Reverse(checksumbuffer);
                // byte con segno
                Int16 element = BitConverter.ToInt16(checksumbuffer, 0);
                sum += element;
            }
            // The mask and the Int16 cast keep only the low 16 bits, so overflow wraps. For
            // example, 0x0008 plus 0xEEEE (read as -4370) gives -4362, kept as 0xEEF6.
            checksumbuffer = BitConverter.GetBytes((Int16)(sum &= 0xffff));
            Array.Reverse(checksumbuffer);
            return checksumbuffer;
        }

        //********************************************************//
        //********************************************************//
        /// <summary>
        /// Get the acknowledgment buffer to send in case of  of acknowledgment or error status
        /// </summary>
        /// <param name="asapcommand">The asap command executed</param>
        /// <param name="answerstatus">The answer status</param>
        /// <returns>The acknowledgment buffer</returns>
        public static byte[] GetAcknwoledgmentBuffer(Int16 asapcommand, UInt16 answerstatus)
        {
            // Fixed 8-byte frame made of four big-endian words: length 8, command, status and
            // checksum. For INIT with status 0 it is 00 08 00 02 00 00 00 0A.
            byte[] buffer = new byte[8];
            byte[] bytes;
            // By converting to an array of bytes we obtain increasingly significant bytes, 
            // but the communication uses the opposite convention: 
            // swap elements of the array to obtain the correct representation.
            //*************************************************************
            //*********** build answer header ************************
            // overalllength
            bytes = BitConverter.GetBytes((Int16)8);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 0, bytes.Length);
            // asapcommand
            bytes = BitConverter.GetBytes(asapcommand);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 2, bytes.Length);
            // answerstatus
            bytes = BitConverter.GetBytes(answerstatus);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 4, bytes.Length);
            //*************************************************************

            //************** CHECKSUM *************************************
            // checksum
            Array.Copy(Checksumbuffer(8, buffer)
                , 0, buffer, 6, 2);
            return buffer;
        }

        //********************************************************//
        //********************************************************//
        public static byte[] BuildAnswer(Int16 asapcommand, UInt16 status, byte[] payload)
        {
            byte[] bytes;
            // The total counts the 6-byte header, the payload and the 2-byte checksum, and is
            // written into the first header word. A 4-byte payload gives 12, sent as 00 0C.
            Int16 totallength = (Int16)(6 // header
                                     + payload.Length // specific lenght
                                     + 2); // checksum
            byte[] buffer = new byte[totallength]; // empty buffer
                                                   //*************************************************************
                                                   //*********** build answer header *********************
                                                   // overalllength
            bytes = BitConverter.GetBytes(totallength);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 0, bytes.Length);
            // asapcommand
            bytes = BitConverter.GetBytes(asapcommand);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 2, bytes.Length);
            // answerstatus
            bytes = BitConverter.GetBytes(status);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 4, bytes.Length);
            //*************************************************************
            // ********** copy payload ************************************
            Array.Copy(payload, 0, buffer, 6, payload.Length);
            //*************************************************************
            //************** CHECKSUM *************************************
            // checksum
            Array.Copy(Checksumbuffer(totallength, buffer), 0, buffer, (totallength - 2), 2);

            return buffer;
        }

        /// <summary>
        /// Formats bytes as lowercase two-digit hex joined by colons for the log; {0x00, 0x0A}
        /// gives "00:0a".
        /// </summary>
        static private string ArrayToHexString(byte[] student)
        {
            StringBuilder _sb = new StringBuilder(student.Length * 2);
            foreach (byte _b in student)
            {
                if (_sb.Length > 0) _sb.Append(":");
                _sb.AppendFormat("{0:x2}", _b);
            }
            return _sb.ToString();
        }

        //********************************************************//
        //********************************************************//
        // parse and execute AUSY telegram
        public static void ParseCommand(Asap3Device DeviceForASAP, byte[] data, ref Int16 asapcommand, ref List<string> loglist, bool autorizza_scrittura_ASAP3, bool SendDebugMessages)
        {
            // Expects one whole telegram: bytes 0-1 length, bytes 2-3 command, then command
            // fields, all big-endian. Fields are byte-swapped in place inside data, so the buffer
            // is changed and must not be parsed a second time. Each path sends one answer. The
            // first call, and the first after ClearAllData, seeds the placeholder LUN 0 here.
            if (emulatorLuns.Count == 0)
            {
                emulatorLuns.Add(new Asap3EmulatorLUN(""));
            }
            // Created on first use. EnsureMapVariableCoordinates and GetMapVariableCoordinates
            // both need it to be non-null.
            if (ASAPMapDescriptor == null)
            {
                ASAPMapDescriptor = new List<MeasurementItem>();
            }

            // log
            string hexstring = ArrayToHexString(data);
            // The telegram is logged as received, before any byte is swapped.
            Asap3Shared.SuperDebugPrintAndLog("AUSY: " + hexstring, ref loglist);

            byte[] bytes;
            // Success answers carry status 0. Errors go through Send_ASAP_ELVENO_ERROR_CODE, which
            // uses status 0xFFFF.
            UInt16 answerstatus = 0;
            // Commands that run several checks set this and send their data answer at the end only
            // if it is still NoError.
            Asap3ELVENOErrorCode status = Asap3ELVENOErrorCode.NoError;

            // invert byte order of asap command inthe buffer (big endian)
            Array.Reverse(data, 2, 2);
            // get asap command
            asapcommand = BitConverter.ToInt16(data, 2);

            // The command word has already been stored in the caller's ref variable, so the caller
            // learns which command ran even when it fails.
            switch (asapcommand)
            {
                // Resends the last Send_macro answer. Plain acknowledgments are not stored, so a
                // REPEAT never resends one of them.
                case REPEAT_COMMAND:
                    ReSend_Last_Telegram(ref loglist);
                    break;

                // Acknowledges first and then wipes the LUNs, the map table and the channel lists,
                // so the reply goes out before the state is reset.
                case INIT_COMMAND:
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 0), ref loglist);
                    ClearAllData();
                    break;

                // EXIT only acknowledges; no state is cleared.
                case EXIT_COMMAND:
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 0), ref loglist);
                    break;

                // IDENTIFY layout: the word at bytes 4-5 is swapped but not used, bytes 6-7 hold
                // the name length, and the name starts at byte 8. The answer payload is 512, the
                // server-name length and the server name.
                case IDENTIFY_COMAMND:
                    {
                        if (data.Length < 8)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MESSAGE_SYNTAX_ERROR;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        Array.Reverse(data, 4, 2);
                        Array.Reverse(data, 6, 2);
                        var ausynamelength = BitConverter.ToInt16(data, 6);
                        // Rejects a negative length or one that reaches past the buffer. For
                        // example, a 12-byte telegram allows a name of at most 4 bytes.
                        if (ausynamelength < 0 || 8 + ausynamelength > data.Length)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MESSAGE_SYNTAX_ERROR;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        AusyName = System.Text.Encoding.UTF8.GetString(data, 8, ausynamelength);
                        var serverlength = (Int16)(GetEvenLengthServerName().Length);
                        // Payload is 2 bytes of SERVERREPLY, 2 bytes of length, then the name.
                        // With an 8-character name the payload is 12 bytes and the whole answer
                        // 20.
                        byte[] outbytes = new byte[4 + serverlength];
                        bytes = BitConverter.GetBytes(SERVERREPLY); Array.Reverse(bytes);
                        Array.Copy(bytes, 0, outbytes, 0, bytes.Length);
                        bytes = BitConverter.GetBytes(serverlength); Array.Reverse(bytes);
                        Array.Copy(bytes, 0, outbytes, 2, bytes.Length);
                        Array.Copy(System.Text.Encoding.UTF8.GetBytes(GetEvenLengthServerName()), 0, outbytes, 4, serverlength);
                        Send_macro(BuildAnswer(asapcommand, answerstatus, outbytes), ref loglist);
                    }
                    break;

                // Two length-prefixed strings, the description file and then the binary file, each
                // padded to even length, followed by a 2-byte parameter. Parameter 0 selects or
                // creates the LUN for that pair of names and returns its index.
                case SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND:
                    {
                        // DESCRIPTION FILE
                        string descriptionFilePath = ""; // output
                        string binaryFileName = ""; // output

                        Int16 startindex = 4;
                        Int16 descrlen = 0;
                        Int16 paddedlen = 0;
                        // Example: a description length of 5 at offset 4 puts its bytes at 6-10
                        // with a padded length of 6, so the binary-file length word sits at 4 + 2
                        // + 6 = 12.
                        GetStringFromMessage(data, startindex, ref descrlen, ref paddedlen, ref descriptionFilePath);
                        // BINARY FILE
                        startindex = (Int16)(startindex + 2 + paddedlen);
                        Int16 bnlen = 0;
                        Int16 paddedbnlen = 0;
                        GetStringFromMessage(data, startindex, ref bnlen, ref paddedbnlen, ref binaryFileName);

                        // PARAMETER
                        startindex = (Int16)(startindex + 2 + paddedbnlen);
                        // The results of the two string reads are not checked. This bounds test on
                        // the parameter word is the only length check in this command.
                        if (startindex < 0 || startindex + 2 > data.Length)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MESSAGE_SYNTAX_ERROR;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        Array.Reverse(data, startindex, 2);
                        Int16 par0 = BitConverter.ToInt16(data, startindex);
                        Int16 initStatus = 0;

                        // Only parameter 0 is served; any other value answers DEVICE_NOT_FOUND.
                        if (par0 == 0)
                        {
                            // The key joins the binary-file name and the description-file name
                            // with a space, is passed through StringModule.PULISCI_STRINGA and is
                            // trimmed. Telegrams that produce the same key get the same LUN.
                            string Key = (StringModule.PULISCI_STRINGA(binaryFileName + " " + descriptionFilePath, false, false)).Trim();
                            bool exists = false;
                            // The search starts at 1 to skip the placeholder at index 0.
                            for (Int16 index = 1; index <= emulatorLuns.Count - 1; index++)
                            {
                                if (emulatorLuns[index].Id == Key)
                                {
                                    exists = true;
                                    initStatus = index;
                                    break;
                                }
                            }

                            if (!exists)
                            {
                                // A new pair is appended, so its LUN is the new last index. The
                                // first pair after INIT gets LUN 1.
                                Asap3EmulatorLUN fileemu = new Asap3EmulatorLUN(Key);
                                emulatorLuns.Add(fileemu);
                                initStatus = (Int16)(emulatorLuns.Count - 1);
                            }

                            // The reply payload is the LUN as one big-endian word.
                            byte[] wintertelegram = BitConverter.GetBytes(initStatus);
                            Array.Reverse(wintertelegram, 0, 2);
                            Send_macro(BuildAnswer(asapcommand, answerstatus, wintertelegram), ref loglist);
                        }
                        else
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_DEVICE_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                        }
                        break;
                    }

                // Layout: LUN at 4, acquisition mode at 6 (swapped but not used), name count at 8,
                // names from 10. The reads at 4-9 assume the telegram holds at least 10 bytes.
                case PARAMETER_FOR_VALUE_ACQUISITION_COMMAND:
                    {
                        // lun
                        Int16 startindex = 4;
                        Array.Reverse(data, startindex, 2);
                        Int16 lun = BitConverter.ToInt16(data, startindex);
                        // acquisitionmode
                        startindex = 6;
                        Array.Reverse(data, startindex, 2);
                        // QualAsapDeviceParameterRecordingRate
                        startindex = 8;
                        Array.Reverse(data, startindex, 2);
                        var paramCount = BitConverter.ToInt16(data, startindex);

                        // The LUN is checked only after all three header words have been swapped.
                        if (!IsValidLUN(lun))
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_EMULATOR_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        // All names in one telegram share this timestamp.
                        var calibrationItemTime = DateTime.Now;
                        if (paramCount > 0)
                        {
                            Int16 offset = (Int16)(startindex + 2);
                            // Each name is a length word plus padded text. A 3-byte name at offset
                            // 10 advances offset by 2 + 4 = 6, so the next name starts at 16.
                            for (int index = 0; index <= paramCount - 1; index++)
                            {
                                Int16 outbufflen = offset;
                                Int16 descrlen = 0;
                                Int16 paddedlen = 0;
                                string valueName = "";
                                bool validvalue = GetStringFromMessage(data, outbufflen, ref descrlen, ref paddedlen, ref valueName);
                                // Stops at the first name that runs past the buffer. Names already
                                // handled stay registered, and the command is still acknowledged.
                                if (!validvalue)
                                {
                                    break;
                                }
                                // Zero-length entries are skipped but still advance offset by 2.
                                if (descrlen > 0)
                                {
                                    // Registers the name for display with value 0 and valid set to
                                    // false; no value is read here.
                                    DeviceForASAP.UpdateOrCreateReadChannelGraphicRow(lun, valueName, 0, calibrationItemTime, false);
                                }

                                offset += (Int16)(2 + paddedlen);
                            }
                        }
                        else
                        {
                            // empty list of parameters means that the ASAP3 communication handshake must cease
                            LoopReadingAsapChannels.Clear();
                            WriteAsapChannels.Clear();
                        }
                        // Acknowledged with status 0 whether names were added, skipped or the
                        // lists cleared.
                        MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 0), ref loglist);
                    }
                    break;

                case SWITCHING_OFFLINE_ONLINE_COMMAND:
                    {
                        Int16 startindex = 4;
                        // The word at 4 is swapped but not used. The command is acknowledged with
                        // no change of state.
                        Array.Reverse(data, startindex, 2);

                        MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 0), ref loglist);
                    }
                    break;

                case GET_ONLINE_VALUE_COMMAND:
                    {
                        // After Get_online_values runs on the device, the answer is built from
                        // whatever LoopReadingAsapChannels holds: a count word, then one
                        // big-endian float per channel.
                        DeviceForASAP.Get_online_values(SendDebugMessages);
                        System.DateTime updatetime = System.DateTime.Now;
                        // Two channels give 2 + 8 = 10 payload bytes and an 18-byte telegram. An
                        // empty list gives just the count word 00 00.
                        byte[] buffer = new byte[2 + 4 * LoopReadingAsapChannels.Count];
                        byte[] numberofchannelsbytes = BitConverter.GetBytes((Int16)LoopReadingAsapChannels.Count);
                        Array.Reverse(numberofchannelsbytes, 0, 2);
                        Array.Copy(numberofchannelsbytes, 0, buffer, 0, numberofchannelsbytes.Length);
                        for (int index = 0; index <= LoopReadingAsapChannels.Count - 1; index++)
                        {
                            var item = LoopReadingAsapChannels[index];
                            item.readWriteTime = updatetime;
                            LoopReadingAsapChannels[index] = item; // to save creation time now inside the shared structure
                            bytes = BitConverter.GetBytes(item.value);
                            Array.Reverse(bytes);
                            // Each float goes at offset 2 + 4 × index, so the third channel lands
                            // at bytes 10-13.
                            Array.Copy(bytes, 0, buffer, 2 + bytes.Length * index, bytes.Length);
                        }
                        Send_macro(BuildAnswer(asapcommand, answerstatus, buffer), ref loglist);
                        // Display rows are updated after the answer is sent, using the timestamp
                        // stamped above.
                        for (int index = 0; index <= LoopReadingAsapChannels.Count - 1; index++)
                        {
                            DeviceForASAP.UpdateOrCreateReadChannelGraphicRow(LoopReadingAsapChannels[index].emulatorLUN,
                                                            LoopReadingAsapChannels[index].channelname,
                                                            LoopReadingAsapChannels[index].value,
                                                            LoopReadingAsapChannels[index].readWriteTime,
                                                            LoopReadingAsapChannels[index].validValue);
                        }
                        break;
                    }

                // Layout: LUN at 4, name at 6. The checks run in order (LUN, empty name, name that
                // is a calibration variable), and each failure answers an error before
                // ReadChannelValue is reached. An unknown LUN answers VALUE_NOT_FOUND here, not
                // EMULATOR_NOT_FOUND.
                case GET_PARAMETER_COMMAND:
                    {
                        // lun
                        Int16 startindex = 4; Array.Reverse(data, startindex, 2); Int16 lun = BitConverter.ToInt16(data, startindex);
                        // channel name
                        startindex = 6;

                        Int16 descrlen = 0;
                        Int16 paddedlen = 0;
                        string valueName = "";
                        GetStringFromMessage(data, startindex, ref descrlen, ref paddedlen, ref valueName);

                        if (!IsValidLUN(lun))
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }

                        if (descrlen == 0)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        Asap3CalibrationItem calibrationItem = null;
                        // A true result means the name is a calibration variable. This command
                        // answers DATA_NOT_AVAILABLE for those, and only other names reach
                        // ReadChannelValue.
                        if (DeviceForASAP.GetCalibrationVariable(valueName, ref calibrationItem))
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_DATA_NOT_AVAILABLE;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }

                        float value = 0;
                        float param1 = 0;
                        float param2 = 0;
                        float param3 = 0;
                        // ReadChannelValue sets status by ref. Anything other than NoError is sent
                        // as an error answer.
                        bool validvalue = DeviceForASAP.ReadChannelValue(lun, valueName, ref value, ref param1, ref param2, ref param3, ref status);
                        System.DateTime channeltime = System.DateTime.Now;
                        if (status == Asap3ELVENOErrorCode.NoError)
                        {
                            // 16 bytes: the value, then three parameters, each a big-endian float.
                            byte[] OutBytes = new byte[16];
                            bytes = BitConverter.GetBytes(value); Array.Reverse(bytes);
                            Array.Copy(bytes, 0, OutBytes, 0, bytes.Length);
                            bytes = BitConverter.GetBytes(param1); Array.Reverse(bytes);
                            Array.Copy(bytes, 0, OutBytes, 4, bytes.Length);
                            bytes = BitConverter.GetBytes(param2); Array.Reverse(bytes);
                            Array.Copy(bytes, 0, OutBytes, 8, bytes.Length);
                            bytes = BitConverter.GetBytes(param3); Array.Reverse(bytes);
                            Array.Copy(bytes, 0, OutBytes, 12, bytes.Length);
                            Send_macro(BuildAnswer(asapcommand, answerstatus, OutBytes), ref loglist);
                        }
                        else
                        {
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                        }
                        // The display row is updated after both success and error answers, using
                        // the returned validity flag.
                        DeviceForASAP.UpdateOrCreateReadChannelGraphicRow(lun, valueName, value, channeltime, validvalue);
                        break;
                    }

                case SET_PARAMETER_COMMAND:

                    {
                        // lun
                        if (!autorizza_scrittura_ASAP3)
                        {
                            // Writes are refused with code 10001 when the caller's flag is false,
                            // before any byte of the telegram is swapped.
                            status = Asap3ELVENOErrorCode.ELVENO_UNAUTHORIZED_FEATURE;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        // Same layout as GET_PARAMETER up to the name, and an unknown LUN likewise
                        // answers VALUE_NOT_FOUND.
                        Int16 startindex = 4; Array.Reverse(data, startindex, 2); Int16 lun = BitConverter.ToInt16(data, startindex);
                        // channel name
                        startindex = 6;

                        Int16 descrlen = 0;
                        Int16 paddedlen = 0;
                        string valueName = "";
                        GetStringFromMessage(data, startindex, ref descrlen, ref paddedlen, ref valueName);

                        if (!IsValidLUN(lun))
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }

                        if (descrlen == 0)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }


                        // The float follows the length word at 6 and the padded name. A 3-byte
                        // name pads to 4, so the value sits at bytes 12-15.
                        startindex = (Int16)(8 + paddedlen);
                        // The float needs 4 bytes; a shorter telegram answers
                        // MESSAGE_SYNTAX_ERROR.
                        if (startindex < 0 || startindex + 4 > data.Length)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MESSAGE_SYNTAX_ERROR;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        Array.Reverse(data, startindex, 4);
                        float value = BitConverter.ToSingle(data, startindex);
                        // WriteChannelValue receives only the name; the LUN is used just for the
                        // display row.
                        bool validvalue = DeviceForASAP.WriteChannelValue(valueName, value, ref status);
                        System.DateTime channeltime = System.DateTime.Now;
                        // The display row is updated before the answer, whatever the outcome.
                        DeviceForASAP.UpdateOrCreateWriteChannelGraphicRow(lun, valueName, value, channeltime, validvalue);
                        if (status == Asap3ELVENOErrorCode.NoError)
                        {
                            MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 0), ref loglist);
                        }
                        else
                        {
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                        }
                    }
                    break;

                // Turns a LUN and a name into a map number, which GET_LOOK_UP_TABLE and
                // PUT_LOOK_UP_TABLE then use in place of the name.
                case SELECT_LOOK_UP_TABLE:
                    {
                        Int16 mapnumber = 0;
                        Asap3CalibrationItem mapsection = null;
                        Int16 startindex = 4;
                        Array.Reverse(data, startindex, 2);
                        var CommunicationLun = BitConverter.ToInt16(data, startindex);

                        if (!IsValidLUN(CommunicationLun))
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_EMULATOR_NOT_FOUND;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }

                        // mapname
                        startindex = 6;

                        Int16 descrlen = 0;
                        Int16 paddedlen = 0;
                        string tablename = "";
                        GetStringFromMessage(data, startindex, ref descrlen, ref paddedlen, ref tablename);

                        if (descrlen > 0)
                        {
                            // Only names that GetCalibrationVariable finds get a map number.
                            // Others, and empty names, answer VALUE_NOT_FOUND.
                            if (DeviceForASAP.GetCalibrationVariable(tablename, ref mapsection) == true)
                            {
                                // The same LUN and name always give the same number; a new pair
                                // takes the next one.
                                mapnumber = EnsureMapVariableCoordinates(CommunicationLun, tablename);
                            }
                            else
                            {
                                status = Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                            }
                        }
                        else
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                        }

                        if (status == Asap3ELVENOErrorCode.NoError)
                        {
                            // Payload: map number, rows, columns and a zero padding word, 8 bytes
                            // in all, so the answer is 16 bytes.
                            byte[] outbytes = new byte[(4 + 4)];
                            bytes = BitConverter.GetBytes(mapnumber);
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, 0, bytes.Length);
                            // Both start at 1 before GetDimensions fills them; rows are sent
                            // before columns.
                            int nCols = 1, nRows = 1;
                            mapsection.GetDimensions(ref nCols, ref nRows);
                            bytes = BitConverter.GetBytes((UInt16)nRows);
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, 2, bytes.Length);
                            bytes = BitConverter.GetBytes((UInt16)nCols);
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, 4, bytes.Length);

                            bytes = BitConverter.GetBytes((UInt16)0); // Return Padding
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, 6, bytes.Length);
                            Send_macro(BuildAnswer(asapcommand, answerstatus, outbytes), ref loglist);
                        }
                        else
                        {
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                        }
                        break;
                    }

                case GET_LOOK_UP_TABLE:
                    {
                        // The map number at 4 is looked up in the table built by
                        // SELECT_LOOK_UP_TABLE, and an unknown number answers MAP_NOT_FOUND. The
                        // variable is read into the calibration buffer first, then its axes and
                        // values are taken out. A failure at either step answers
                        // DATA_NOT_AVAILABLE.
                        var startindex = (Int16)(4);
                        Array.Reverse(data, startindex, 2);
                        Int16 GivenMapnumber = BitConverter.ToInt16(data, startindex);
                        string variableName = "";
                        Int16 CommunicationLun = 0;


                        float[] Xcoordinates = new float[0];
                        float[] Ycoordinates = new float[0];
                        float[] TableValues = new float[0];
                        string[,] tableformattedvalues = new string[0, 0];
                        Asap3CalibrationItem cur_variable = null;

                        System.DateTime readingTime = System.DateTime.Now;
                        bool validvalue = false;
                        if (GetMapVariableCoordinates(GivenMapnumber, ref CommunicationLun, ref variableName))
                        {
                            DeviceForASAP.GetCalibrationVariable(variableName, ref cur_variable);
                            if (DeviceForASAP.ReadCalibrationVariableAndUpdateCalibrationBuffer(cur_variable))
                            {
                                readingTime = System.DateTime.Now;
                                if (DeviceForASAP.ReadCalibrationItemValues(cur_variable, ref Xcoordinates, ref Ycoordinates, ref TableValues, ref tableformattedvalues))
                                {
                                    validvalue = true;
                                }
                                else
                                {
                                    status = Asap3ELVENOErrorCode.ELVENO_ASAP3_DATA_NOT_AVAILABLE;
                                }

                            }
                            else
                            {
                                readingTime = System.DateTime.Now;
                                status = Asap3ELVENOErrorCode.ELVENO_ASAP3_DATA_NOT_AVAILABLE;
                            }

                        }
                        else
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MAP_NOT_FOUND;
                        }
                        if (status == Asap3ELVENOErrorCode.NoError)
                        {
                            // Payload: count word, Y axis, X axis, min, max and increment, then X
                            // × Y values, all as 4-byte floats. With 3 X points and 2 Y points it
                            // is 2 + 8 + 12 + 12 + 24 = 58 bytes.
                            byte[] outbytes = new byte[((2 + ((4 * Xcoordinates.Length) + (4 * Ycoordinates.Length) + 12)) + (4 * (Xcoordinates.Length * Ycoordinates.Length)))];
                            Int16 outbytesindex = 0;
                            // The count word gives the number of floats that follow: 3 + 2 + 3 + 6
                            // = 14 in that example.
                            bytes = BitConverter.GetBytes((Int16)(Xcoordinates.Length + Ycoordinates.Length + 3 + Xcoordinates.Length * Ycoordinates.Length));
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, outbytesindex, 2);
                            outbytesindex += 2;
                            // The Y axis is sent before the X axis.
                            for (int index = 0; index <= Ycoordinates.Length - 1; index++)
                            {
                                bytes = BitConverter.GetBytes(Ycoordinates[index]);
                                Array.Reverse(bytes);
                                Array.Copy(bytes, 0, outbytes, outbytesindex, bytes.Length);
                                outbytesindex += 4;
                            }
                            for (int index = 0; index <= Xcoordinates.Length - 1; index++)
                            {
                                bytes = BitConverter.GetBytes(Xcoordinates[index]);
                                Array.Reverse(bytes);
                                Array.Copy(bytes, 0, outbytes, outbytesindex, bytes.Length);
                                outbytesindex += 4;
                            }

                            // The limits and increment come from the calibration item's
                            // properties, not from the values just read.
                            bytes = BitConverter.GetBytes(cur_variable.MinimunValue);
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, outbytesindex, bytes.Length);
                            outbytesindex += 4;
                            bytes = BitConverter.GetBytes(cur_variable.MaximunValue);
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, outbytesindex, bytes.Length);
                            outbytesindex += 4;
                            bytes = BitConverter.GetBytes(cur_variable.MinimumIncrement);
                            Array.Reverse(bytes);
                            Array.Copy(bytes, 0, outbytes, outbytesindex, bytes.Length);
                            outbytesindex += 4;

                            // Values are sent row by row: for each Y point, all X points.
                            // TableValues is read in that same flat order.
                            int tableindex = 0;
                            for (int iYSteps = 0; iYSteps <= Ycoordinates.Length - 1; iYSteps++)
                            {
                                for (int kXSteps = 0; kXSteps <= Xcoordinates.Length - 1; kXSteps++)
                                {
                                    bytes = BitConverter.GetBytes(TableValues[tableindex++]);
                                    Array.Reverse(bytes);
                                    Array.Copy(bytes, 0, outbytes, outbytesindex, bytes.Length);
                                    outbytesindex += 4;
                                }
                            }

                            // The display row is updated only when the answer carried data; error
                            // paths update no row.
                            Send_macro(BuildAnswer(asapcommand, answerstatus, outbytes), ref loglist);
                            DeviceForASAP.UpdateOrCreateReadCalibrationItemGraphicRow(CommunicationLun,
                                                                           variableName,
                                                                           Xcoordinates,
                                                                           Ycoordinates,
                                                                           TableValues,
                                                                           tableformattedvalues,
                                                                           readingTime,
                                                                           validvalue);
                        }
                        else
                        {
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                        }

                        break;
                    }

                case PUT_LOOK_UP_TABLE:
                    {
                        // Layout: map number at 4, float count at 6, floats from 8 in the same
                        // order GET_LOOK_UP_TABLE sends them. Data is written only when the count
                        // matches the item's axis sizes.
                        if (data.Length < 8)
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MESSAGE_SYNTAX_ERROR;
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                            break;
                        }
                        var startindex = (Int16)(4);
                        Array.Reverse(data, startindex, 2);
                        Int16 GivenMapnumber = BitConverter.ToInt16(data, startindex);
                        string variableName = "";
                        Int16 CommunicationLun = 0;

                        startindex += 2;
                        Array.Reverse(data, startindex, 2);
                        Int16 InBufferLength = BitConverter.ToInt16(data, startindex);
                        startindex += 2;

                        float[] Xcoordinates = new float[0];
                        float[] Ycoordinates = new float[0];
                        float[] TableValues = new float[0];
                        string[,] tableformattedvalues = new string[0, 0];

                        Asap3CalibrationItem cur_variable = null;
                        System.DateTime readingTime = System.DateTime.Now;
                        bool validvalue = false;
                        if (GetMapVariableCoordinates(GivenMapnumber, ref CommunicationLun, ref variableName))
                        {
                            DeviceForASAP.GetCalibrationVariable(variableName, ref cur_variable);
                            // Bp1Count sizes the X axis and Bp2Count the Y axis. With 3 and 2 the
                            // count must be 14 and the telegram at least 8 + 56 = 64 bytes. Any
                            // mismatch answers OPERATION_FAILED without writing.
                            if (InBufferLength == ((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp1Count + ((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp2Count + 3 + ((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp1Count * ((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp2Count
                                && startindex + 4 * InBufferLength <= data.Length)
                            {
                                // The Y axis is read first, matching the order GET_LOOK_UP_TABLE
                                // sends.
                                Ycoordinates = new float[((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp2Count];
                                for (int index = 0; index <= Ycoordinates.Length - 1; index++)
                                {
                                    Array.Reverse(data, startindex, 4);
                                    Ycoordinates[index] = BitConverter.ToSingle(data, startindex);
                                    startindex += 4;
                                }
                                Xcoordinates = new float[((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp1Count];
                                for (int index = 0; index <= Xcoordinates.Length - 1; index++)
                                {
                                    Array.Reverse(data, startindex, 4);
                                    Xcoordinates[index] = BitConverter.ToSingle(data, startindex);
                                    startindex += 4;
                                }

                                // min value
                                Array.Reverse(data, startindex, 4);
                                // Min, max and increment are swapped in place and skipped; the
                                // values are never used.
                                startindex += 4;

                                // max value
                                Array.Reverse(data, startindex, 4);
                                startindex += 4;

                                // increment value
                                Array.Reverse(data, startindex, 4);
                                startindex += 4;

                                // tableValue[iYSteps][kXSteps]
                                TableValues = new float[((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp1Count * ((OggettoDescrittoreClass)cur_variable.DescriptorItem).Bp2Count];
                                Int32 tableindex = 0;
                                // Values are read with Y outer and X inner, the same flat order
                                // GET_LOOK_UP_TABLE sends.
                                for (int iYSteps = 0; iYSteps <= Ycoordinates.Length - 1; iYSteps++)
                                {
                                    for (int kXSteps = 0; kXSteps <= Xcoordinates.Length - 1; kXSteps++)
                                    {
                                        Array.Reverse(data, startindex, 4);
                                        TableValues[tableindex++] = BitConverter.ToSingle(data, startindex);
                                        startindex += 4;
                                    }
                                }
                                // Two steps: the values go into the calibration buffer, then the
                                // buffer is written to the variable. A failure at either step
                                // answers OPERATION_FAILED.
                                if (DeviceForASAP.WriteCalibrationItemValues(cur_variable, ref Xcoordinates, ref Ycoordinates, ref TableValues, ref tableformattedvalues))
                                {
                                    if (DeviceForASAP.WriteCalibrationVariableFromUpdatedCalibrationBuffer(cur_variable))
                                    {
                                        readingTime = System.DateTime.Now;
                                        validvalue = true;
                                    }
                                    else
                                    {
                                        readingTime = System.DateTime.Now;
                                        validvalue = false;
                                        status = Asap3ELVENOErrorCode.ELVENO_ASAP3_OPERATION_FAILED;
                                    }
                                }
                                else
                                {
                                    status = Asap3ELVENOErrorCode.ELVENO_ASAP3_OPERATION_FAILED;
                                }
                            }
                            else
                            {
                                status = Asap3ELVENOErrorCode.ELVENO_ASAP3_OPERATION_FAILED;
                            }
                        }
                        else
                        {
                            status = Asap3ELVENOErrorCode.ELVENO_ASAP3_MAP_NOT_FOUND;
                        }

                        if (status == Asap3ELVENOErrorCode.NoError)
                        {
                            // Acknowledges first, then updates the write display row. On error no
                            // row is updated.
                            MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 0), ref loglist);
                            DeviceForASAP.UpdateOrCreateWriteCalibrationItemGraphicRow(CommunicationLun,
                                                                           variableName,
                                                                           Xcoordinates,
                                                                           Ycoordinates,
                                                                           TableValues,
                                                                           tableformattedvalues,
                                                                           readingTime,
                                                                           validvalue);
                        }
                        else
                        {
                            Send_ASAP_ELVENO_ERROR_CODE(asapcommand, status, ref loglist);
                        }
                        break;
                    }

                default:
                    // Unknown commands get an 8-byte acknowledgment with status 22102, plus a log
                    // line.
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 22102), ref loglist);
                    Asap3Shared.SuperDebugPrintAndLog("unknown command!", ref loglist);
                    break;
            }

        }

        public static bool IsValidLUN(Int16 givenLUN)
        {
            // Valid LUNs run from 0 to count - 1, so the placeholder at 0 also passes. With one
            // registered pair, LUNs 0 and 1 are valid.
            return givenLUN >= 0 && givenLUN <= (Int16)(emulatorLuns.Count - 1);
        }

        //********************************************************//
        //********************************************************//
        //********************************************************//
        //********************************************************//
        public static void SendBufferToAusy(byte[] buffer, ref List<string> loglist)
        {
            // Every send first sleeps AnswerDelay milliseconds. With a mode other than TCPIP or
            // RS232 the method returns without sending or logging.
            if (ASAP3CommunicationMode == Transport.TCPIP)
            {
                Thread.Sleep(AnswerDelay);
                int sendcount;
                SocketError eSock;

                // This Send overload reports failures through eSock. A short count is only logged
                // and nothing is resent.
                sendcount = TCPclient.Send(buffer, 0, buffer.Length, SocketFlags.None, out eSock);
                
                if (eSock != 0)
                {
                    SuperDebugPrintAndLog("ERROR: " + eSock.ToString(), ref loglist);
                }
                else
                {
                    if (sendcount != buffer.Length)
                    {
                        SuperDebugPrintAndLog("LENGTH CHECK ERROR: " + buffer.Length.ToString() + " ! " + sendcount.ToString(), ref loglist);
                    }
                }

                SuperDebugPrintAndLog("MC  : " + ArrayToHexString(buffer) + Environment.NewLine, ref loglist);
                return;
            }

            // Serial write exceptions are caught and logged. The hex line is logged whether or not
            // the write succeeded.
            if (ASAP3CommunicationMode == Transport.RS232)
            {
                Thread.Sleep(AnswerDelay);
                try
                {
                    Asap3SerialPort.Write(buffer, 0, buffer.Length);
                }
                catch (System.Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    SuperDebugPrintAndLog("ERROR: " + ex.ToString(), ref loglist);
                }
                SuperDebugPrintAndLog("MC  : " + ArrayToHexString(buffer) + Environment.NewLine, ref loglist);
            }
        }

        /// <summary>
        /// Keeps a copy of every answer it sends so REPEAT can resend it. The stored buffer is
        /// resized to the answer's exact length before the copy.
        /// </summary>
        public static void Send_macro(byte[] buffer, ref List<string> loglist)
        {
            Array.Resize<byte>(ref lastsentbuffer, buffer.Length);
            Array.Copy(buffer, lastsentbuffer, buffer.Length);
            SendBufferToAusy(buffer, ref loglist);
        }

        /// <summary>
        /// Sends without storing, so lastsentbuffer keeps the previous Send_macro answer.
        /// </summary>
        public static void MC_Send_Acknowledgment(byte[] buffer, ref List<string> loglist)
        {
            SendBufferToAusy(buffer, ref loglist);
        }

        public static void ReSend_Last_Telegram(ref List<string> loglist)
        {
            // Sends lastsentbuffer as it is. Before any Send_macro call that is its initial 65535
            // bytes.
            SendBufferToAusy(lastsentbuffer, ref loglist);
        }

        public static void MC_Says_Repeat_Please(ref List<string> loglist)
        {
            // Command 0 with status 0xEEEE gives the frame 00 08 00 00 EE EE EE F6.
            byte[] buffer = GetAcknwoledgmentBuffer(0, 0xEEEE);
            MC_Send_Acknowledgment(buffer, ref loglist);
        }

        public static void SuperDebugPrintAndLog(string messagestring, ref List<string> loglist)
        {
            // Prefixes a millisecond timestamp such as 14:03:07.250 and appends the line to
            // loglist, which must not be null. Nothing is printed here.
            string timestampstring = DateTime.Now.ToString("HH:mm:ss.fff");
            string completestring = timestampstring + " " + messagestring;
            loglist.Add(completestring);
        }

        /// <summary>
        /// Replaces emulatorLuns and the map table with new empty lists and resets the map counter,
        /// so the next ParseCommand re-adds the placeholder LUN and the next map number is 1. The
        /// channel and calibration lists are cleared in place, so references held elsewhere see
        /// them empty.
        /// </summary>
        public static void ClearAllData()
        {
            emulatorLuns = new List<Asap3EmulatorLUN>();
            device_descriptor_file_name = "";
            ASAPMapDescriptor = new List<MeasurementItem>();
            last_map_opened = 0;
            LoopReadingAsapChannels.Clear();
            WriteAsapChannels.Clear();
            LoopReadingAsapCalibrationItems.Clear();
            WriteAsapCalibrationItems.Clear();
        }


        /// <summary>
        /// Trims the name and returns the number already stored for the same LUN and name;
        /// otherwise it appends an entry under the next number. Example: after INIT the first table
        /// gets 1 and a second table 2, and selecting the first again returns 1.
        /// </summary>
        static private Int16 EnsureMapVariableCoordinates(Int16 emulatorLun, string variableName)
        {
            variableName = variableName.Trim();
            foreach (var mapsct in ASAPMapDescriptor)
            {
                if (mapsct.Code == emulatorLun && mapsct.Label == variableName)
                {
                    return mapsct.Index;
                }
            }
            last_map_opened = (Int16)(last_map_opened + 1);
            ASAPMapDescriptor.Add(new MeasurementItem(emulatorLun, variableName, last_map_opened));

            return last_map_opened;
        }

        /// <summary>
        /// Linear search by map number. On a match it fills the LUN and name refs and returns true;
        /// otherwise it leaves both refs unchanged and returns false. The map list must already
        /// exist, which ParseCommand or ClearAllData ensures.
        /// </summary>
        public static bool GetMapVariableCoordinates(Int16 mapnumber, ref Int16 emulatorLun, ref string variableName)
        {
            foreach (var mapsct in ASAPMapDescriptor)
            {
                if (mapsct.Index == mapnumber)
                {
                    emulatorLun = mapsct.Code;
                    variableName = mapsct.Label;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Reads a big-endian length word at startindex, swapping it in place, then the trimmed
        /// UTF-8 text after it. Returns false when the word lies past the buffer, with everything
        /// zeroed. It also returns false when the text lies past the buffer; outstring then keeps
        /// its incoming value while descrlen keeps the length read.
        /// </summary>
        static private bool GetStringFromMessage(byte[] buffer, Int16 startindex, ref Int16 descrlen, ref Int16 paddedlen, ref string outstring)
        {

            bool returnvalue = true;
            if (startindex < 0 || startindex + 2 > buffer.Length)
            {
                descrlen = 0;
                paddedlen = 0;
                outstring = "";
                return false;
            }
            Array.Reverse(buffer, startindex, 2);
            descrlen = BitConverter.ToInt16(buffer, startindex);
            // A length of zero or below gives an empty string and returns true.
            if (descrlen > 0)
            {
                int fileindex = (startindex + 2);
                if (fileindex < buffer.Length)
                {
                    if (fileindex + descrlen <= buffer.Length)
                    {
                        outstring = (System.Text.Encoding.UTF8.GetString(buffer, fileindex, descrlen)).Trim();
                    }
                    else
                    {
                        returnvalue = false;
                    }
                }
                else
                {
                    returnvalue = false;
                }
            }
            else
            {
                outstring = "";
            }
            // Odd lengths round up to even, so 5 gives 6 and 4 stays 4. Callers step over 2 +
            // paddedlen bytes to reach the next field.
            paddedlen = descrlen;
            if (paddedlen % 2 == 1)
            {
                paddedlen = (Int16)(paddedlen + 1);
            }
            return returnvalue;
        }

        /// <summary>
        /// Adds one space to odd-length text, so "Range error" (11 characters) becomes 12 and error
        /// payloads stay even.
        /// </summary>
        static private string make_even(string intext)
        {
            var outstring = intext;
            if (outstring.Length % 2 == 1)
            {
                outstring = outstring + " ";
            }
            return outstring;
        }

        static private UInt16 GetAsapCodeFromELVENO_Code(Asap3ELVENOErrorCode codes)
        {

            // Every branch returns the code's own number. Under dialect 0, codes 0 to 11 map to
            // themselves; all other codes and dialects are cast directly, so 10001 stays 10001 and
            // NoError becomes 65535.
            if (ASAP3CurrentDialect == 0)
            {
                switch (((UInt16)codes))
                {
                    case 0:
                        {
                            return 0;
                        }

                    case 1:
                        {
                            return 1;
                        }

                    case 2:
                        {
                            return 2;
                        }

                    case 3:
                        {
                            return 3;
                        }

                    case 4:
                        {
                            return 4;
                        }

                    case 5:
                        {
                            return 5;
                        }

                    case 6:
                        {
                            return 6;
                        }

                    case 7:
                        {
                            return 7;
                        }

                    case 8:
                        {
                            return 8;
                        }

                    case 9:
                        {
                            return 9;
                        }

                    case 10:
                        {
                            return 10;
                        }

                    case 11:
                        {
                            return 11;
                        }
                    default:
                        {
                            return (UInt16)codes;
                        }
                }
            }
            else
            {
                return (UInt16)codes;
            }


        }
        /// <summary>
        /// Maps codes to English text; any value not listed gives "Error " plus the enum name. The
        /// result is padded to even length.
        /// </summary>
        static private string createASAPErrorCodeMessage(Asap3ELVENOErrorCode codes)
        {
            var message = "";
            switch (((UInt16)codes))
            {
                case 0: message = "Message syntax error"; break;
                case 1: message = "Range error"; break;
                case 2: message = "Operation failed"; break;
                case 3: message = "Not initialized"; break;
                case 4: message = "Device specified by the destination ID was not found"; break;
                case 5: message = "Emulator not found"; break;
                case 6: message = "Map not found"; break;
                case 7: message = "Data value not currently available"; break;
                case 8: message = "Could not change"; break;
                case 9: message = "Invalid access mode"; break;
                case 10: message = "Value name not found"; break;
                case 11: message = "Recorder not initialized"; break;
                case 10001: message = "Unauthorized Feature"; break;
                default:
                    {
                        message = "Error " + codes.ToString();
                    }
                    break;
            }
            return make_even(message);
        }

        static private void Send_ASAP_ELVENO_ERROR_CODE(Int16 asapcommand, Asap3ELVENOErrorCode status, ref List<string> loglist)
        {
            // Error payload: code word, text length, text; the answer status is 0xFFFF.
            // RANGE_ERROR gives 2 + 2 + 12 = 16 payload bytes and a 24-byte telegram. The answer
            // goes through Send_macro, so REPEAT resends it.
            var errordescription = createASAPErrorCodeMessage(status);
            var errdescrlen = (Int16)(errordescription.Length);
            byte[] buffer = new byte[4 + errdescrlen];
            byte[] bytes = BitConverter.GetBytes(GetAsapCodeFromELVENO_Code(status));
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 0, bytes.Length);
            // string
            bytes = BitConverter.GetBytes(errdescrlen);
            Array.Reverse(bytes);
            Array.Copy(bytes, 0, buffer, 2, bytes.Length);
            // Copies as many bytes as the text has characters; every text built above is ASCII, so
            // that is one byte per character.
            Array.Copy(System.Text.Encoding.UTF8.GetBytes(errordescription), 0, buffer, 4, errdescrlen);
            UInt16 GenericELVENOErrorCode = 0xFFFF;
            Send_macro(BuildAnswer(asapcommand, GenericELVENOErrorCode, buffer), ref loglist);
        }
    }

}
