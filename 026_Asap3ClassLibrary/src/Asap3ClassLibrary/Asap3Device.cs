/*
 * Reads and writes named measurement channels and calibration items of one device through a
 * SyneBex communication object, and mirrors each result into static lists in Asap3Shared that
 * other code displays. Single channel reads and writes go straight to the device, with scaling
 * applied by each channel's Scaling object. Bulk polling in Get_online_values first queues one
 * byte access per channel byte (InserisciUnAccesso), then reads every queued device at once
 * (ReadValuesAndDetermineAccessQuality calling ReadZPU) into a flat 1-based MemoryMap, then cuts
 * each channel's bytes back out (ReadBytesDaMemoria, ReadFromMemoryBuffer). Calibration items live
 * in local byte buffers (ramData or e4Data of a Calibration entry): they are refreshed from the
 * device, converted to and from x/y/z arrays, and only then written back. channelsDictionary,
 * calibrationItemsDictionary and Calibration must be filled before these methods are used.
 */
using VallaLin;
using GallaNor;
using static LandaVik.LorneNex;
using BRISATIXCommunicationModule = VallaLin.ECTCommunicationModule;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Asap3ClassLibrary
{
    public class Asap3Device
    {


        /// <summary>
        /// Key of this device in the communication object's DevIDVAR table and in every CAN read
        /// and write call, so it also decides which byte order (LSBMSB) is used to decode values.
        /// </summary>
        public string DeviceKey;
        private readonly string fullPathDeviceFileName;
        public bool databaseIsEncrypted = false;
        public string FullPathDeviceFileName { get { return fullPathDeviceFileName; } }

        /// <summary>
        /// Every device access in this class goes through this object; it is set once by the
        /// constructor and shared with the static helpers through their parameters.
        /// </summary>
        private readonly SyneBex myBRISATIXCommObj;

        /// <summary>
        /// Indexed by Asap3CalibrationItem.CalibrationTypeIndex, so that index must lie between 0
        /// and 4 and the entry it selects must hold the ramData or e4Data buffer used by the
        /// calibration methods.
        /// </summary>
        public Asap3Calibration[] Calibration = new Asap3Calibration[5]; 

        // ascii channel name
        public Dictionary<string, Asap3Channel> channelsDictionary = new Dictionary<string, Asap3Channel>();
        // ascii calibration item name
        public Dictionary<string, Asap3CalibrationItem> calibrationItemsDictionary = new Dictionary<string, Asap3CalibrationItem>();

        public bool fullydefined = false;

        /// <summary>
        /// Stores the path, key and communication object; both lookup dictionaries are replaced
        /// with new empty ones here, so they must be filled after construction.
        /// </summary>
        public Asap3Device(string IN_fullpath, string IN_DeviceKey, SyneBex _BRISATIXCommObj)
        {
            fullPathDeviceFileName = IN_fullpath;
            DeviceKey = IN_DeviceKey;
            databaseIsEncrypted = false;
            channelsDictionary = new Dictionary<string, Asap3Channel>();
            calibrationItemsDictionary = new Dictionary<string, Asap3CalibrationItem>();
            myBRISATIXCommObj = _BRISATIXCommObj;
        }

        /// <summary>
        /// Reads a channel from the buffer read from can and returns true if all goes well
        /// </summary>
        public bool ReadChannelValue(short emulatorlunvalue, string channelname, ref float value, ref float minimumvalue, ref float maximumvalue, ref float minimumincrement, ref Asap3Shared.Asap3ELVENOErrorCode ErrorCode)
        {
            // Looks up the channel by trimmed name, reads Size bytes at its Address, decodes them
            // with the device byte order, scales them, and fills value and the limits. Whether the
            // read succeeds or fails, the outcome is then recorded in
            // Asap3Shared.LoopReadingAsapChannels; an unknown name only sets ErrorCode and leaves
            // the shared list and the ref outputs untouched.
            Asap3Channel tmpAsap3Channel;
            DateTime readTime = DateTime.Now;

            bool boolreturn = false; 

            // Keys are compared after trimming, so " RPM " finds an entry stored as "RPM"; the
            // trimmed name is also the one written to the shared list.
            channelname = channelname.Trim();

            if (channelsDictionary.Keys.Contains(channelname))
            {
                tmpAsap3Channel = channelsDictionary[channelname];
                // One byte longer than the data because the read places the payload from index 1,
                // the same layout ReadFromMemoryBuffer builds with the length in index 0.
                byte[] CANRxBuffer = new byte[tmpAsap3Channel.Size + 1];

                // Success requires the returned count to equal Size exactly; a partial read goes
                // to the else branch and reports DATA_NOT_AVAILABLE.
                if ((myBRISATIXCommObj.SCO_ReadCAN_ArrayBytes_Versioni(true, DeviceKey, tmpAsap3Channel.Address, ref CANRxBuffer, tmpAsap3Channel.Size)) == tmpAsap3Channel.Size)
                {
                    readTime = DateTime.Now;

                    // Float channels are decoded as a floating-point number in the device byte
                    // order and passed through IngOrigToScaledIng_X_Single; integer channels are
                    // read as a raw unsigned number, passed through ForcePositive with their Size
                    // and signedness, and converted by BintoingDouble_X.
                    if (tmpAsap3Channel.IsFloat)
                    {
                        bool MSBFault = false;
                        double tmpfloat = GallaNor.MathModule.GeneralReadFloatDataFromBuffer(CANRxBuffer, tmpAsap3Channel.Size, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref MSBFault);
                        value = (float)tmpAsap3Channel.Scaling.IngOrigToScaledIng_X_Single((float)tmpfloat);
                    }
                    else
                    {
                        bool MSBFault = false;
                        ulong tmpbin = myBRISATIXCommObj.GeneralReadDataFromBuffer(CANRxBuffer, tmpAsap3Channel.Size, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref MSBFault);
                        value = (float)tmpAsap3Channel.Scaling.BintoingDouble_X(EvneZa.ForcePositive((double)tmpbin, tmpAsap3Channel.Size, tmpAsap3Channel.IsSigned), tmpAsap3Channel.Size, tmpAsap3Channel.IsSigned);
                    }

                    // Limits and increment are copied only on a successful read; on failure the
                    // caller's ref values stay as they were.
                    minimumvalue = tmpAsap3Channel.MinimunValue;
                    maximumvalue = tmpAsap3Channel.MaximunValue;
                    minimumincrement = tmpAsap3Channel.MinimumIncrement;

                    boolreturn = true;
                }
                else
                {
                    // value is not changed here, so the caller's incoming value is what the shared
                    // list records below, together with validValue false.
                    ErrorCode = Asap3Shared.Asap3ELVENOErrorCode.ELVENO_ASAP3_DATA_NOT_AVAILABLE;
                    readTime = DateTime.Now;
                    boolreturn = false;
                }

                // Updates the first entry with the same name. AsapChannelType is a struct and the
                // List indexer returns a copy, so the modified copy must be stored back at index i
                // or the change is lost.
                bool channelFoundInAsapChannelsList = false;
                for (int i = 0; i < Asap3Shared.LoopReadingAsapChannels.Count; i++)
                {
                    if (Asap3Shared.LoopReadingAsapChannels[i].channelname == channelname)
                    {
                        channelFoundInAsapChannelsList = true;
                        Asap3Shared.AsapChannelType asapchannelModified = Asap3Shared.LoopReadingAsapChannels[i];
                        asapchannelModified.value = value;
                        asapchannelModified.validValue = boolreturn;
                        asapchannelModified.readWriteTime = readTime;
                        Asap3Shared.LoopReadingAsapChannels[i] = asapchannelModified;
                        break;
                    }
                }
                // A new entry gets emulatorLUN from the caller; an existing entry keeps its
                // previous emulatorLUN. Every field of the struct is assigned before Add because
                // the local is declared without initialisation, so a new field in AsapChannelType
                // needs a line here too.
                if (!channelFoundInAsapChannelsList)
                {
                    Asap3Shared.AsapChannelType asapchannelNew;
                    asapchannelNew.channelname = channelname;
                    asapchannelNew.value = value;
                    asapchannelNew.readWriteTime = readTime;
                    asapchannelNew.validValue = boolreturn;
                    asapchannelNew.emulatorLUN = emulatorlunvalue;
                    Asap3Shared.LoopReadingAsapChannels.Add(asapchannelNew);
                }
            }
            else
            {
                ErrorCode = Asap3Shared.Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
            }

            return boolreturn;
        }

        /// <summary>
        /// Write channel
        /// </summary>
        public bool WriteChannelValue(string channelname, float value, ref Asap3Shared.Asap3ELVENOErrorCode ErrorCode)
        {
            // Unlike ReadChannelValue the name is not trimmed, so it must match a key exactly. The
            // value is clamped into the channel's range, converted to a raw number of Size bytes,
            // and written in the device byte order; true means the channel was found and the write
            // was issued. The shared write list is not touched here.
            Asap3Channel tmpAsap3Channel;
            bool boolreturn = false;

            if (channelsDictionary.Keys.Contains(channelname))
            {
                tmpAsap3Channel = channelsDictionary[channelname];

                float minimumvalue = tmpAsap3Channel.MinimunValue;
                float maximumvalue = tmpAsap3Channel.MaximunValue;

                // Clamping example: with MinimunValue 0 and MaximunValue 100, an input of 130 is
                // written as 100 and an input of -5 as 0.
                if (value < minimumvalue)
                {
                    value = minimumvalue;
                }
                if (value > maximumvalue)
                {
                    value = maximumvalue;
                }
                bool diverrored_ignore = false; //since I made a limit check, this is not needed
                ulong tmpbin = tmpAsap3Channel.Scaling.Ingtobin_X(value, tmpAsap3Channel.Size, tmpAsap3Channel.IsSigned, ref diverrored_ignore);

                myBRISATIXCommObj.WriteCAN_numero_versioni(DeviceKey, tmpAsap3Channel.Address, tmpbin, tmpAsap3Channel.Size, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB);
                boolreturn = true;
            }
            else
            {
                ErrorCode = Asap3Shared.Asap3ELVENOErrorCode.ELVENO_ASAP3_VALUE_NOT_FOUND;
                boolreturn = false;
            }
            return boolreturn;
        }
        /// <summary>
        /// One queued byte access for the bulk read: the device it belongs to and its start and end
        /// address, which InserisciUnAccesso sets to the same value so each entry covers exactly
        /// one byte.
        /// </summary>
        public struct AccessoType
        {
            public string DeviceName;
            public ulong Accesso;
            public ulong AccessoFine;
        }

        /// <summary>
        /// Per-device bookkeeping for one bulk read. BytesDaLeggere counts the bytes queued for the
        /// device; StartAddressIndex and EndAddressIndex bound its slice of the 1-based MemoryMap;
        /// AllMyChannelsAreWorking decides whether ReadBytesDaMemoria may take values from that
        /// slice; the remaining fields are copied into the read request built by
        /// ReadValuesAndDetermineAccessQuality.
        /// </summary>
        public struct DevToReadFromType
        {
            public int  StartAddressIndex;
            public int  EndAddressIndex;
            public bool AllMyChannelsAreWorking;
            public int  BytesDaLeggere;
            public byte  cpversion;
            public int AppAnswerBaseCANId;
            public int AppAnswerMaskCANId;
        }

        /// <summary>
        /// This function inserts an address to read
        /// </summary>
        public static void InserisciUnAccesso(SyneBex BRISATIXCommObj, string Devicename, ulong Fulladdress,  int NBytes, ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref AccessoType[] AccessiS, ref uint AccessiTotali)
        {
            // Registers NBytes consecutive one-byte accesses starting at Fulladdress for
            // Devicename. The device entry is created on first use with its protocol version and
            // application answer CAN id. Example: AccessiTotali 5, Fulladdress 4096, NBytes 2
            // gives AccessiS[5] at 4096 and AccessiS[6] at 4097, AccessiTotali 7, and
            // BytesDaLeggere increased by 2.
            ulong  ambyte;
            ulong  FirstByte;
            ulong  LastByte;
            DevToReadFromType temp;

            if (DevToReadFrom.ContainsKey(Devicename) == false) //add new entry
            {
                var DevToReadFromValue = new DevToReadFromType
                {
                    cpversion = BRISATIXCommObj.DevIDVAR[Devicename].CpVersion,
                    AppAnswerBaseCANId = BRISATIXCommObj.DevIDVAR[Devicename].AnswerBaseCANId_Application

                };
                DevToReadFrom.Add(Devicename, DevToReadFromValue);

            }
            
            // The array is doubled at most once per call, so a single call can add at most as many
            // bytes as the array already holds; the starting size in Get_online_values is 2000.
            if (AccessiTotali + NBytes >= AccessiS.Length)
            {
                Array.Resize(ref AccessiS, AccessiS.Length * 2);
            }

            // FirstByte is the device's running byte count; it only serves as the loop origin, so
            // each stored address is Fulladdress plus the offset ambyte - FirstByte, independent
            // of earlier calls.
            FirstByte = (ulong)DevToReadFrom[Devicename].BytesDaLeggere; //The first byte to read is the first available byte
            LastByte  = FirstByte + (ulong)NBytes - 1; //I add the bytes I want to read

            for (ambyte = FirstByte; ambyte <= LastByte; ambyte++)
            {
                AccessiTotali = AccessiTotali + 1;

                AccessiS[AccessiTotali - 1].Accesso = (Fulladdress + (ambyte - FirstByte));
                AccessiS[AccessiTotali - 1].AccessoFine = AccessiS[AccessiTotali - 1].Accesso;
                AccessiS[AccessiTotali - 1].DeviceName = Devicename;
            }

            // DevToReadFromType is a struct held by value in the dictionary, so it is copied,
            // changed and stored back. Because every queued byte adds exactly one AccessiS entry,
            // BytesDaLeggere always equals the number of entries for that device.
            temp = DevToReadFrom[Devicename];
            temp.BytesDaLeggere = (int)((ulong)DevToReadFrom[Devicename].BytesDaLeggere + (ulong)NBytes);
            DevToReadFrom[Devicename] = temp; 
        }
        

        /// <summary>
        /// One byte read from the device and the address it came from; MemoryMap is indexed from 1
        /// to match ZPULocator, and slot 0 stays unused.
        /// </summary>
        public struct MemoryMapType
        {
            public uint Address;
            public byte value;
        }


        /// <summary>
        /// Gets online values from the device
        /// </summary>
        public void Get_online_values(bool SendDebugMessages)
        {
            // Polls every name in Asap3Shared.LoopReadingAsapChannels in three steps: queue
            // accesses for names this device knows, read all of them in one batch, then decode
            // each channel from MemoryMap. The list is static, so names belonging to no channel of
            // this device are marked invalid in the first pass and only reported in the second.
            bool MSBFault = false;
            uint TotalAddresses = 0;
            // Starting capacity for the queued accesses; InserisciUnAccesso grows it when needed
            // and TotalAddresses counts the used slots.
            AccessoType[] AccessiS = new AccessoType[2000];
            Dictionary<string, DevToReadFromType> DevToReadFrom = new Dictionary<string, DevToReadFromType>();
            // Stays empty when nothing is queued, because ReadValuesAndDetermineAccessQuality
            // returns before sizing it.
            MemoryMapType[] MemoryMap = new MemoryMapType[0];
            DateTime readTime;

            //preassemble addresses
            for (int i = 0; i < Asap3Shared.LoopReadingAsapChannels.Count; i++)
            {
                if (channelsDictionary.Keys.Contains(Asap3Shared.LoopReadingAsapChannels[i].channelname))
                {
                    Asap3Channel asap3Channel = this.channelsDictionary[Asap3Shared.LoopReadingAsapChannels[i].channelname];

                    // DeviceKey is always passed, so every access lands in a single DevToReadFrom
                    // entry for this device.
                    InserisciUnAccesso(myBRISATIXCommObj, DeviceKey, asap3Channel.Address, asap3Channel.Size, ref DevToReadFrom, ref AccessiS, ref TotalAddresses);

                    Asap3Shared.AsapChannelType asapChannelModified = Asap3Shared.LoopReadingAsapChannels[i];
                    // Provisional; the decoding pass below overwrites validValue with the real
                    // outcome.
                    asapChannelModified.validValue = true;
                    Asap3Shared.LoopReadingAsapChannels[i] = asapChannelModified;
                }
                else
                {
                    if (SendDebugMessages)
                        MessageModule.SendDebugMessage(9, "A " + Asap3Shared.LoopReadingAsapChannels[i].channelname + " does not exist in the dictionary (" + this.channelsDictionary.Keys.Count.ToString()+")");

                    Asap3Shared.AsapChannelType asapChannelModified = Asap3Shared.LoopReadingAsapChannels[i];
                    asapChannelModified.validValue = false;
                    Asap3Shared.LoopReadingAsapChannels[i] = asapChannelModified;
                }
            }

            ////////////////////////////////////// read and test values
            ReadValuesAndDetermineAccessQuality(myBRISATIXCommObj, AccessiS, TotalAddresses, ref DevToReadFrom, ref MemoryMap);

            // One timestamp is shared by every channel decoded in this poll.
            readTime = DateTime.Now;

            // Resized by ReadFromMemoryBuffer to 1 + Size for each channel, with the length in
            // index 0 and the data from index 1.
            byte[] CANRxBuffer = new byte[0];

            //read values
            for (int i = 0; i < Asap3Shared.LoopReadingAsapChannels.Count; i++)
            {
                // get asap channel descriptor/value from its name

                
                if (channelsDictionary.Keys.Contains(Asap3Shared.LoopReadingAsapChannels[i].channelname) == true)
                {
                    Asap3Channel tmpAsap3Channel = channelsDictionary[Asap3Shared.LoopReadingAsapChannels[i].channelname];

                    // Decoding matches ReadChannelValue, but the bytes come from MemoryMap instead
                    // of a fresh CAN read, and limits are not reported.
                    if (ReadBytesDaMemoria(ref DevToReadFrom, ref MemoryMap, DeviceKey, tmpAsap3Channel.Address, tmpAsap3Channel.Size, ref CANRxBuffer, SendDebugMessages) == true)
                    {
                        if (tmpAsap3Channel.IsFloat)
                        {
                            double tmpfloat = GallaNor.MathModule.GeneralReadFloatDataFromBuffer(CANRxBuffer, tmpAsap3Channel.Size, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref MSBFault);
                            // The scaled float result is stored in the double local and cast back
                            // to float when saved, so the list holds single precision.
                            tmpfloat = (float)tmpAsap3Channel.Scaling.IngOrigToScaledIng_X_Single((float)tmpfloat);
                            Asap3Shared.AsapChannelType SelectedAsapChannel = Asap3Shared.LoopReadingAsapChannels[i];
                            SelectedAsapChannel.value = (float)tmpfloat;
                            SelectedAsapChannel.validValue = true;
                            SelectedAsapChannel.readWriteTime = readTime;
                            Asap3Shared.LoopReadingAsapChannels[i] = SelectedAsapChannel;
                        }
                        else
                        {
                            ulong tmpbin = myBRISATIXCommObj.GeneralReadDataFromBuffer(CANRxBuffer, tmpAsap3Channel.Size, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref MSBFault);
                            float value = (float)tmpAsap3Channel.Scaling.BintoingDouble_X(EvneZa.ForcePositive((double)tmpbin, tmpAsap3Channel.Size, tmpAsap3Channel.IsSigned), tmpAsap3Channel.Size, tmpAsap3Channel.IsSigned);
                            Asap3Shared.AsapChannelType SelectedAsapChannel = Asap3Shared.LoopReadingAsapChannels[i];
                            SelectedAsapChannel.value = value;
                            SelectedAsapChannel.validValue = true;
                            SelectedAsapChannel.readWriteTime = readTime;
                            Asap3Shared.LoopReadingAsapChannels[i] = SelectedAsapChannel;
                        }
                    }
                    else
                    {
                        // On failure the value is reset to 0 and marked invalid, while
                        // readWriteTime keeps its previous timestamp.
                        if (SendDebugMessages)
                            MessageModule.SendDebugMessage(9, Asap3Shared.LoopReadingAsapChannels[i].channelname + " cannot get bytes from buffer");

                        Asap3Shared.AsapChannelType SelectedAsapChannel = Asap3Shared.LoopReadingAsapChannels[i];
                        SelectedAsapChannel.value = 0;
                        SelectedAsapChannel.validValue = false;
                        Asap3Shared.LoopReadingAsapChannels[i] = SelectedAsapChannel;
                    }

                }
                else
                    if (SendDebugMessages)
                        MessageModule.SendDebugMessage(9, "B " + Asap3Shared.LoopReadingAsapChannels[i].channelname + " does not exist in the dictionary (" + this.channelsDictionary.Keys.Count.ToString() + ")");
            }
        }

        /// <summary>
        /// Get from memory buffer
        /// </summary>
        public static bool ReadBytesDaMemoria(ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref MemoryMapType[] MemoryMap, string Devicename, ulong FullAddress, int Nbyte, ref byte[] CANRxBuffer, bool SendDebugMessages)
        {
            if (FullAddress < 0)
            {
                if (SendDebugMessages)
                    MessageModule.SendDebugMessage(9, "invalid address");
                return false;
            }

            // Success depends only on the device's AllMyChannelsAreWorking flag set by
            // ReadValuesAndDetermineAccessQuality. Devicename must have an entry in DevToReadFrom,
            // or the indexer throws KeyNotFoundException.
            if (DevToReadFrom[Devicename].AllMyChannelsAreWorking == true)
            {

                ReadFromMemoryBuffer(ref DevToReadFrom, ref MemoryMap, Devicename, FullAddress, Nbyte, ref CANRxBuffer);
                return true;
            }
            else
            {
                if (SendDebugMessages)
                    MessageModule.SendDebugMessage(9, "parameter AllMyChannelsAreWorking = false");
                return false;
            }
        }

        /// <summary>
        /// Reads from Memory Buffer
        /// </summary>
        public static void ReadFromMemoryBuffer(ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref MemoryMapType[] MemoryMap, string Devicename, ulong Address, int Nbyte, ref byte[] ABytes)
        {
            // Finds the first MemoryMap entry in the device's slice whose address equals Address
            // and copies it and the next Nbyte - 1 entries, which works because InserisciUnAccesso
            // queued the channel's bytes contiguously. Example: Address 4096 at j = 3 and Nbyte 2
            // give ABytes = {2, MemoryMap[3].value, MemoryMap[4].value}.
            Array.Resize(ref ABytes, 1 + Nbyte);

            for (int j = DevToReadFrom[Devicename].StartAddressIndex; j <= DevToReadFrom[Devicename].EndAddressIndex; j++)
            {
                if (MemoryMap[j].Address == Address)
                {
                    // Index 0 holds the length only when it fits in a byte; 256 bytes or more
                    // store 0 there.
                    if (Nbyte < 256)
                        ABytes[0] = (byte)Nbyte;
                    else
                        ABytes[0] = 0;
                    for (int ibyte = 1; ibyte <= Nbyte; ibyte++)
                    {
                        int indice = j + ibyte - 1;
                        // Stops reading at the end of MemoryMap, leaving later buffer bytes as
                        // they were.
                        if (indice <= MemoryMap.Length - 1)
                        {
                            ABytes[ibyte] = MemoryMap[indice].value;
                        }
                    }

                    break;
                }
            }
        }

        /// <summary>
        /// This function fills the memory map with the data read from the devices; all accesses must have been inserted before
        /// </summary>
        private static void ReadValuesAndDetermineAccessQuality(SyneBex BRISATIXCommObj,AccessoType[] AccessiS,uint AccessiTotali, ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref MemoryMapType[] MemoryMap)
        {

            // Both arrays are 1-based with slot 0 unused, hence the starting length of 1. For each
            // device with queued bytes, its accesses are copied into ZPULocator and one
            // ZPUInfoExtended slot is added with its CAN settings; devices with nothing queued are
            // simply marked working. After ReadZPU has filled the values, they are copied into
            // MemoryMap at the same indices, and each device's start, end and working flag are
            // recorded.
            BRISATIXCommunicationModule.ID11BIT_NAMED_DeviceVarLocation[] ZPULocator = new BRISATIXCommunicationModule.ID11BIT_NAMED_DeviceVarLocation[1];
            BRISATIXCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended[] ZPUInfoExtended = new BRISATIXCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended[1];
            int DefinitiveAccessiTotali = 0 ;
            int icnt;
            // Next free 1-based slot in ZPULocator; it also ends up as the total count plus one.
            int nZPU = 1;
            short sZPUInfoExtendedIndex = 1;
            int nZPUM1;
            string sDevicename;

            //Prepara accessi
            foreach (string Devicenametosearch in DevToReadFrom.Keys)
            {
            
                // A device with no queued bytes needs no read, so it is marked working and gets no
                // ZPUInfoExtended slot.
                if (DevToReadFrom[Devicenametosearch].BytesDaLeggere > 0)
                {
               
                    // Growth equals BytesDaLeggere, which matches the number of this device's
                    // AccessiS entries, so every access copied below has a slot.
                    Array.Resize(ref ZPULocator, ZPULocator.Length + DevToReadFrom[Devicenametosearch].BytesDaLeggere);
                    Array.Resize(ref ZPUInfoExtended, 1 + sZPUInfoExtendedIndex);

                    for (icnt = 0; icnt < AccessiTotali; icnt++)
                    {
                        if (AccessiS[icnt].DeviceName == Devicenametosearch)
                        {
                        
                            ZPULocator[nZPU].Devicename= Devicenametosearch;
                            ZPULocator[nZPU].DLV.idDevice = (byte)(BRISATIXCommObj.DevIDVAR[Devicenametosearch].AskBaseCANId_Application_IDEFI);
                            ZPULocator[nZPU].DLV.MemAddr = (uint)AccessiS[icnt].Accesso;
                            ZPULocator[nZPU].DLV.MemAddrEnd = (uint)AccessiS[icnt].AccessoFine;

                            ZPULocator[nZPU].DLV.Value = 0; // RESULT                
                            DefinitiveAccessiTotali = DefinitiveAccessiTotali + 1;
                            nZPU = nZPU + 1;
                        }
                    }

                    ZPUInfoExtended[sZPUInfoExtendedIndex].Devicename= Devicenametosearch;
                    ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.idDevice = (byte)(BRISATIXCommObj.DevIDVAR[Devicenametosearch].AskBaseCANId_Application_IDEFI);

                    if (BRISATIXCommObj.DevIDVAR[Devicenametosearch].LineString_Application == CommunicationLineTypeHelper.FromCodeToString( CommunicationLineType.K))
                    {
                        // On a K line the answer base id is multiplied by 8 (for example 40
                        // becomes 320); other lines use it unchanged.
                        ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.baseCANId = DevToReadFrom[Devicenametosearch].AppAnswerBaseCANId * 8;
                    }
                    else
                    {
                        ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.baseCANId = DevToReadFrom[Devicenametosearch].AppAnswerBaseCANId;
                    }

                    ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.maskCANId = DevToReadFrom[Devicenametosearch].AppAnswerMaskCANId;

                    ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.protVers = DevToReadFrom[Devicenametosearch].cpversion;
                    // Starts as not working; ReadZPU replaces it with the status reported by the
                    // read.
                    ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.AllMyChannelsAreWorking = 0; // FALSE

                    sZPUInfoExtendedIndex = (short)(sZPUInfoExtendedIndex + 1);
                }
                else
                {
                    var devParamModified = DevToReadFrom[Devicenametosearch];
                    devParamModified.AllMyChannelsAreWorking = true;
                    DevToReadFrom[Devicenametosearch] = devParamModified;
                }
            }

            // Trims ZPULocator to the accesses actually copied plus the unused slot 0.
            Array.Resize(ref ZPULocator, 1 + DefinitiveAccessiTotali);//to be preventive
            // Number of devices with accesses, since slot 0 of ZPUInfoExtended is unused.
            nZPUM1 = ZPUInfoExtended.Length-1;

            // With nothing to read, no device is contacted and MemoryMap stays empty.
            if (DefinitiveAccessiTotali == 0 || nZPUM1 == 0)
            {
                return ;
            }

            ReadZPU(BRISATIXCommObj, ref ZPULocator, ref DefinitiveAccessiTotali, ref ZPUInfoExtended, nZPUM1);

            //riempi la memoria
            if (DefinitiveAccessiTotali > 0)
            {
                // MemoryMap uses the same 1-based indices as ZPULocator, so entry icnt holds the
                // result of access icnt.
                Array.Resize(ref MemoryMap, 1 + DefinitiveAccessiTotali);
            }

            // ZPULocator was filled one device after another in the same order as ZPUInfoExtended,
            // so each change of device name advances to the matching info slot. Example for
            // accesses A, A, B: A gets slot 1 with start 1 and end 2, B gets slot 2 with start 3
            // and end 3.
            sDevicename = "";
            sZPUInfoExtendedIndex = 0;

            for (icnt = 1; icnt <= DefinitiveAccessiTotali; icnt++)
            {
                
                string tmpDevicename = ZPULocator[icnt].Devicename;
                if (sDevicename != tmpDevicename)
                {
                    sDevicename = tmpDevicename;
                    sZPUInfoExtendedIndex = (short)(sZPUInfoExtendedIndex + 1);

                    var DevToReadFromModified = DevToReadFrom[tmpDevicename];
                    DevToReadFromModified.StartAddressIndex = icnt;

                    // if there are more devices to read, then set 
                    if (sZPUInfoExtendedIndex < ZPUInfoExtended.Length)
                    {
                        DevToReadFromModified.AllMyChannelsAreWorking = ZPUInfoExtended[sZPUInfoExtendedIndex].DSIE.AllMyChannelsAreWorking != 0;
                    }

                    DevToReadFrom[tmpDevicename] = DevToReadFromModified;
                }

                MemoryMap[icnt].Address = ZPULocator[icnt].DLV.MemAddr;
                MemoryMap[icnt].value = ZPULocator[icnt].DLV.Value;

                {
                    // Written on every access, so the last access of a device leaves its final
                    // index in EndAddressIndex.
                    var DevToReadFromModified = DevToReadFrom[sDevicename];
                    DevToReadFromModified.EndAddressIndex = icnt;
                    DevToReadFrom[sDevicename] = DevToReadFromModified;
                }
            }

        }

        /// <summary>
        /// ZPU
        /// </summary>
        private static void ReadZPU(SyneBex BRISATIXCommObj, ref BRISATIXCommunicationModule.ID11BIT_NAMED_DeviceVarLocation[] ZPULocator, ref int DefinitiveAccessiTotali, ref BRISATIXCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended[] ZPUInfoExtended, int nZPUM1)
        {

            // Handles one device per 1-based ZPUInfoExtended slot. Its accesses are gathered into
            // a compact 1-based DLV array and its info is placed in DSIE[1]. The line and bit rate
            // are set, and when both succeed the windowed read fills DLV values and the DSIE
            // status. Both are then copied back to ZPUInfoExtended and ZPULocator.
            for (int iCountDevice = 1; iCountDevice <= nZPUM1; iCountDevice++)
            {
                BRISATIXCommunicationModule.ID11BIT_SHARED_DeviceShortInfoExtended[] DSIE = { new BRISATIXCommunicationModule.ID11BIT_SHARED_DeviceShortInfoExtended(), new BRISATIXCommunicationModule.ID11BIT_SHARED_DeviceShortInfoExtended() };
                DSIE[1] = ZPUInfoExtended[iCountDevice].DSIE;
            
                // Sized to the whole ZPULocator, which is always large enough for one device's
                // share of the accesses.
                BRISATIXCommunicationModule.ID11BIT_SHARED_DeviceVarLocation[]  DLV = new BRISATIXCommunicationModule.ID11BIT_SHARED_DeviceVarLocation[ZPULocator.Length];

                // Counts this device's accesses during gathering and is passed by reference to the
                // read as the number of DLV entries.
                int IndiceAccesso = 0;

                for (int iCicloAccessi = 1; iCicloAccessi <= DefinitiveAccessiTotali; iCicloAccessi++)
                {
                    if (ZPULocator[iCicloAccessi].Devicename == ZPUInfoExtended[iCountDevice].Devicename)
                    {
                        
                        IndiceAccesso = IndiceAccesso + 1;
                        DLV[IndiceAccesso] = ZPULocator[iCicloAccessi].DLV;
                   
                    }
                }

                bool nlineok = true;
                bool nbaudrateok = true;
                // Both flags start true and the call reports through them whether the line and bit
                // rate could be set for this device.
                BRISATIXCommObj.SetLineAndBitRatePerLetturaFinestra(ZPUInfoExtended[iCountDevice].Devicename, ref nlineok, ref nbaudrateok);
                if (nlineok == true && nbaudrateok == true)
                {
                    //se è tutto giusto proseguo
                    BRISATIXCommObj.LetturaDatiConsistentiFinestreAttiveWithMaskCan(ref DLV, ref IndiceAccesso, ref DSIE, 1);
                }
                else
                {
                    DSIE[1].AllMyChannelsAreWorking = 0; //false -non ho letto nulla 
                }

                ZPUInfoExtended[iCountDevice].DSIE = DSIE[1];
                // Walks ZPULocator with the same filter and order used for gathering, so DLV[k]
                // goes back to the same access it came from.
                IndiceAccesso = 0;
                for (int iCicloAccessi = 1; iCicloAccessi <= DefinitiveAccessiTotali; iCicloAccessi++)
                {
                    if (ZPULocator[iCicloAccessi].Devicename == ZPUInfoExtended[iCountDevice].Devicename)
                    {
                        IndiceAccesso = IndiceAccesso + 1;
                        ZPULocator[iCicloAccessi].DLV = DLV[IndiceAccesso];
                    }
                }
            }    
        }

        public void UpdateOrCreateReadChannelGraphicRow(short emulatorLunNumber, string channelname, float value, DateTime readTime, bool validValue)
        {
            // Inserts or updates the shared read-list entry for a channel from values supplied by
            // the caller. Names are trimmed, and a name that is empty after trimming is ignored.
            // An existing entry keeps its emulatorLUN; a new entry takes emulatorLunNumber.
            channelname = channelname.Trim();

            if (channelname.Length == 0)
            {
                return;
            }

            bool channelFoundInAsapChannelsList = false;
            for (int i = 0; i < Asap3Shared.LoopReadingAsapChannels.Count; i++)
            {
                if (Asap3Shared.LoopReadingAsapChannels[i].channelname == channelname)
                {
                    channelFoundInAsapChannelsList = true;
                    Asap3Shared.AsapChannelType asapchannelModified = Asap3Shared.LoopReadingAsapChannels[i];
                    asapchannelModified.value = value;
                    asapchannelModified.readWriteTime = readTime;
                    asapchannelModified.validValue = validValue;
                    Asap3Shared.LoopReadingAsapChannels[i] = asapchannelModified;
                    break;
                }
            }
            if (!channelFoundInAsapChannelsList)
            {
                Asap3Shared.AsapChannelType asapchannelNew;
                asapchannelNew.channelname = channelname;
                asapchannelNew.value = value;
                asapchannelNew.readWriteTime = readTime;
                asapchannelNew.validValue = validValue;
                asapchannelNew.emulatorLUN = emulatorLunNumber;
                Asap3Shared.LoopReadingAsapChannels.Add(asapchannelNew);
            }
        }


        public void UpdateOrCreateWriteChannelGraphicRow(short emulatorLunNumber, string channelname, float value, DateTime writeTime, bool validValue)
        {
            // Same insert-or-update as the read variant but on Asap3Shared.WriteAsapChannels; this
            // method does not skip a name that is empty after trimming.
            channelname = channelname.Trim();

            bool channelFoundInAsapChannelsList = false;
            for (int i = 0; i < Asap3Shared.WriteAsapChannels.Count; i++)
            {
                if (Asap3Shared.WriteAsapChannels[i].channelname == channelname)
                {
                    channelFoundInAsapChannelsList = true;
                    var tempAsapChannel = Asap3Shared.WriteAsapChannels[i];
                    tempAsapChannel.value = value;
                    tempAsapChannel.readWriteTime = writeTime;
                    tempAsapChannel.validValue = validValue;
                    Asap3Shared.WriteAsapChannels[i] = tempAsapChannel;
                    break;
                }
            }
            if (!channelFoundInAsapChannelsList)
            {
                Asap3Shared.AsapChannelType asapchannelNew;
                asapchannelNew.channelname = channelname;
                asapchannelNew.value = value;
                asapchannelNew.readWriteTime = writeTime;
                asapchannelNew.validValue = validValue;
                asapchannelNew.emulatorLUN = emulatorLunNumber;
                Asap3Shared.WriteAsapChannels.Add(asapchannelNew);
            }
        }

        /// <summary>
        /// Reads a calibration variable and updates the local calibration buffer (Calibration[].ramdata and Calibration[].e4data) used 
        /// by the views to read the values. This is how it works: every time a view is opened, the read button has to be pushed.
        /// What would happen if a view such as Asap3FmlCmsViewForm would be modified without pushing the read button? 
        /// Conceptually speaking, you would modify the buffer in the GUI, but the values would be changed only after you pushed the write button.
        /// This is clearly a wrong behaviour, so every time a value is written, first the status of the value (corresponding 
        /// to the local buffer) is read. Thus, if you edit a view without reading the correspondent variable, at least the last write 
        /// will be conceptually corrected
        /// </summary>
        public bool ReadCalibrationVariableAndUpdateCalibrationBuffer(Asap3CalibrationItem myCalibrationVariable)
        {
            //read from asap3buffer
            byte[] CANRxBuffer = new byte[myCalibrationVariable.Size + 1]; 

            // Refreshes the local calibration buffer from the device. The Size bytes read at
            // FullAddress, taken from index 1 of the receive buffer, are copied to RelativeAddress
            // in ramData when ELF addressing is used, otherwise in e4Data. Example: Size 4 and
            // RelativeAddress 100 fill bytes 100 to 103. A short read returns false without
            // touching the buffer; ConstrainedCopy either copies everything or leaves the
            // destination unchanged.
            if ((myBRISATIXCommObj.SCO_ReadCAN_ArrayBytes_Versioni(true, DeviceKey, myCalibrationVariable.FullAddress, ref CANRxBuffer, myCalibrationVariable.Size)) == myCalibrationVariable.Size)
            {
                if (myCalibrationVariable.ASAP3UsesELFAddress)
                {
                    Array.ConstrainedCopy(CANRxBuffer, 1, Calibration[myCalibrationVariable.CalibrationTypeIndex].ramData, (int)myCalibrationVariable.RelativeAddress, myCalibrationVariable.Size);
                }
                else
                {
                    Array.ConstrainedCopy(CANRxBuffer, 1, Calibration[myCalibrationVariable.CalibrationTypeIndex].e4Data, (int)myCalibrationVariable.RelativeAddress, myCalibrationVariable.Size);
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Reads the value from ramData (ELptr) and then writes the new values 
        /// with what the bytes of equivalent memory that could be different 
        /// when just using just write_X (which reads the eprom values too)
        /// </summary>
        public bool WriteCalibrationVariableFromUpdatedCalibrationBuffer(Asap3CalibrationItem myCalibrationVariable)
        {
            // Counterpart of ReadCalibrationVariableAndUpdateCalibrationBuffer: it takes Size
            // bytes at RelativeAddress from the same buffer and writes them to FullAddress using
            // the page size and byte update delay of that Calibration entry. Buffer edits made by
            // WriteCalibrationItemValues reach the device only through this method, and true is
            // returned once the write call has been made.
            byte[] tmpstoragedata = new byte[myCalibrationVariable.Size];

            if (myCalibrationVariable.ASAP3UsesELFAddress)
            {
                Array.ConstrainedCopy(Calibration[myCalibrationVariable.CalibrationTypeIndex].ramData, (int)myCalibrationVariable.RelativeAddress, tmpstoragedata, 0, myCalibrationVariable.Size);
            }
            else
            {
                Array.ConstrainedCopy(Calibration[myCalibrationVariable.CalibrationTypeIndex].e4Data, (int)myCalibrationVariable.RelativeAddress, tmpstoragedata, 0, myCalibrationVariable.Size);
            }

            myBRISATIXCommObj.WriteCAN_XBasedBuffer(DeviceKey, myCalibrationVariable.FullAddress, tmpstoragedata, 0, myCalibrationVariable.Size, Calibration[myCalibrationVariable.CalibrationTypeIndex].DD_PageSize, (int)Calibration[myCalibrationVariable.CalibrationTypeIndex].DD_ByteUpdateDelay);

            return true;
        }

        public bool GetCalibrationVariable(string VariableName, ref Asap3CalibrationItem calibrationItem)
        {
            // Set to null first so a caller sees null when the name is missing; the name is not
            // trimmed, so it must match a key exactly.
            calibrationItem = null;
            if (calibrationItemsDictionary.Keys.Contains(VariableName))
            {
                calibrationItemsDictionary.TryGetValue(VariableName, out calibrationItem);
                return true;
            }
            return false;
        }

        public bool ReadCalibrationItemValues(Asap3CalibrationItem calibrationItem, ref float[] xValues, ref float[] yValues, ref float[] zValuesXY, ref string[,] FormattedStringValuesMatrix)
        {
            bool boolreturn = false;

            // Converts the item's buffer bytes into arrays through GetIngMatrixOfCalibrationArray,
            // choosing ramData or e4Data as the calibration read methods do. In the matrix, row 0
            // holds x breakpoints and column 0 holds y breakpoints, both starting at index 1. The
            // descriptor's tipo selects a one-row layout or a full grid; any other tipo returns
            // false with the arrays unchanged.
            double[,] ingmatrix = new double[0, 0];
            long[,] ingmatrixDivErrored = new long[0, 0];

            switch (((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).tipo)
            {
                case 2:
                case 4:
                case 7:
                case 62:
                case 64:
                case 67:
                case 72:
                case 74:
                    {
                        if (calibrationItem.ASAP3UsesELFAddress)
                        {
                            GallaNor.ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, Calibration[calibrationItem.CalibrationTypeIndex].ramData, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }
                        else
                        {
                            GallaNor.ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, Calibration[calibrationItem.CalibrationTypeIndex].e4Data, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }

                        // Arrays are resized to the descriptor's breakpoint counts, so callers may
                        // pass arrays of any length; index 0 of yValues is written next, so
                        // Bp2Count must be at least 1.
                        Array.Resize(ref xValues, ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count);
                        Array.Resize(ref yValues, ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count);
                        Array.Resize(ref zValuesXY, ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count * ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count);

                        yValues[0] = 1F;

                        // Example with Bp1Count 3: xValues come from ingmatrix[0,1..3] and
                        // zValuesXY from ingmatrix[1,1..3].
                        for (int x = 0; x < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count; x++)
                        {
                            xValues[x] = (float)ingmatrix[0, x + 1];
                            zValuesXY[x] = (float)ingmatrix[1, x + 1];
                        }
                        boolreturn = true;
                    }
                    break;
                case 3:
                case 5:
                case 8:
                case 63:
                case 65:
                case 68:
                case 73:
                case 75:
                    {
                        if (calibrationItem.ASAP3UsesELFAddress)
                        {
                            GallaNor.ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, Calibration[calibrationItem.CalibrationTypeIndex].ramData, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }
                        else
                        {
                            GallaNor.ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, Calibration[calibrationItem.CalibrationTypeIndex].e4Data, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }

                        Array.Resize(ref xValues, ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count);
                        Array.Resize(ref yValues, ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count);
                        Array.Resize(ref zValuesXY, ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count * ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count);

                        for (int x = 0; x < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count; x++)
                        {
                            xValues[x] = (float)ingmatrix[0, x + 1];
                        }

                        for (int y = 0; y < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count; y++)
                        {
                            yValues[y] = (float)ingmatrix[y + 1, 0];
                        }

                        // z is flattened row by row with x varying fastest, so index = y *
                        // Bp1Count + x; with Bp1Count 3, y = 1 and x = 2 give index 5, taken from
                        // ingmatrix[2,3].
                        int bpindex = 0;
                        for (int y = 0; y < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count; y++)
                        {
                            for (int x = 0; x < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count; x++)
                            {
                                zValuesXY[bpindex++] = (float)ingmatrix[y + 1, x + 1];
                            }
                        }
                        boolreturn = true;
                    }
                    break;
                default:
                    {
                        boolreturn = false;
                    }
                    break;
            }

            return boolreturn;
        }

        
        public bool WriteCalibrationItemValues(Asap3CalibrationItem calibrationItem,
                ref float[] xValues,
                ref float[] yValues,
                ref float[] zValuesXY,
                ref string[,] FormattedStringValuesMatrix)
        {
            bool boolreturn = false;

            // Inverse of ReadCalibrationItemValues: the same matrix layout is built from the
            // arrays and SetIngMatrixOfCalibrationArray writes it into ramData or e4Data. Only the
            // local buffer changes; WriteCalibrationVariableFromUpdatedCalibrationBuffer sends it
            // to the device. The loops use the descriptor counts, so the arrays must hold at least
            // Bp1Count and Bp2Count entries.
            double[,] ingmatrix = new double[0, 0];
            long[,] ingmatrixDivErrored = new long[0, 0];

            switch (((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).tipo)
            {
                case 2:
                case 4:
                case 7:
                case 62:
                case 64:
                case 67:
                case 72:
                case 74:
                    {
                        // Starting from a 0 by 0 matrix nothing is preserved, so this just
                        // allocates (yValues.Length + 1) rows by (xValues.Length + 1) columns; the
                        // one-row layout writes row 1, so yValues must not be empty.
                        ResizeMatrixPreserve(ref ingmatrix, yValues.Length + 1, xValues.Length + 1);
                        ResizeMatrixPreserve(ref ingmatrixDivErrored, yValues.Length + 1, xValues.Length + 1);

                        for (int ix = 0; ix < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count; ix++)
                        {
                            ingmatrix[0, ix + 1] = xValues[ix];
                            ingmatrix[1, ix + 1] = zValuesXY[ix];
                        }

                        if (calibrationItem.ASAP3UsesELFAddress)
                        {
                            GallaNor.ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref Calibration[calibrationItem.CalibrationTypeIndex].ramData, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }
                        else
                        {
                            GallaNor.ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref Calibration[calibrationItem.CalibrationTypeIndex].e4Data, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }
                        boolreturn = true;
                    }
                    break;
                case 3:
                case 5:
                case 8:
                case 63:
                case 65:
                case 68:
                case 73:
                case 75:
                    {
                        // Here row 0 takes the x breakpoints, column 0 the y breakpoints, and the
                        // interior is filled from zValuesXY in the same row-by-row order the read
                        // method produces.
                        ResizeMatrixPreserve(ref ingmatrix, yValues.Length + 1, xValues.Length + 1);
                        ResizeMatrixPreserve(ref ingmatrixDivErrored, yValues.Length + 1, xValues.Length + 1);

                        for (int ix = 0; ix < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count; ix++)
                        {
                            ingmatrix[0, ix + 1] = xValues[ix];
                        }

                        for (int iy = 0; iy < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count; iy++)
                        {
                            ingmatrix[iy + 1, 0] = yValues[iy];
                        }

                        int bpindex = 0;
                        for (int iy = 0; iy < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp2Count; iy++)
                        {
                            for (int ix = 0; ix < ((GallaNor.OggettoDescrittoreClass)calibrationItem.DescriptorItem).Bp1Count; ix++)
                            {
                                ingmatrix[iy + 1, ix + 1] = zValuesXY[bpindex++];
                            }
                        }

                        if (calibrationItem.ASAP3UsesELFAddress)
                        {
                            GallaNor.ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref Calibration[calibrationItem.CalibrationTypeIndex].ramData, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB,  ref ingmatrix,  ref FormattedStringValuesMatrix,  ref ingmatrixDivErrored);
                        }
                        else
                        {
                            GallaNor.ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref Calibration[calibrationItem.CalibrationTypeIndex].e4Data, myBRISATIXCommObj.DevIDVAR[DeviceKey].LSBMSB, ref ingmatrix, ref FormattedStringValuesMatrix, ref ingmatrixDivErrored);
                        }
                        boolreturn = true;
                    }
                    break;
                default:
                    {
                        boolreturn = false;
                    }
                    break;
            }
            return boolreturn;
        }

        /// <summary>
        /// Resizes a matrix keeping its rows
        /// </summary>
        private static void ResizeMatrixPreserve<T>(ref T[,] matrix, int rows, int columns)
        {
            // Array.Copy treats a two-dimensional array as one row-major sequence, so each old row
            // is copied from offset row * oldColumns to row * newColumns. Example from 2 by 3 to 3
            // by 4: old elements 3 to 5 land at 4 to 6. The new size must have at least as many
            // rows and columns as the old one; for a 0 by 0 input GetUpperBound(0) is -1 and
            // nothing is copied.
            T[,] newMatrix = new T[rows, columns];
            int oldColumns = matrix.GetLength(1);
            int newColumns = columns;

            for (int lastRow = matrix.GetUpperBound(0), row = 0;
                row <= lastRow;
                row += 1)
            {
                Array.Copy(matrix, row * oldColumns, newMatrix, row * newColumns, oldColumns);
            }

            matrix = newMatrix;
        }
        
        public void UpdateOrCreateReadCalibrationItemGraphicRow(short emulatorLunValue,
            string READVariableName,
            float[] READxValues, float[] READyValues, float[] READzValues, string[,] READFormattedStringValuesMatrix,
            DateTime readTime, bool validValue)
        {
            // Inserts or updates the shared read entry for a calibration item. The arrays are
            // reference types, so the entry shares them with the caller and later changes to those
            // arrays show up in the list. An existing entry keeps its emulatorLUN.
            READVariableName = READVariableName.Trim();

            bool channelFoundInAsapCalibrationItemsList = false;
            for (int i = 0; i < Asap3Shared.LoopReadingAsapCalibrationItems.Count; i++)
            {
                var activeResultCalibrationItemGrid = Asap3Shared.LoopReadingAsapCalibrationItems[i];
                if (activeResultCalibrationItemGrid.calibrationitemname == READVariableName)
                {
                    channelFoundInAsapCalibrationItemsList = true;
                    activeResultCalibrationItemGrid.xValues = READxValues;
                    activeResultCalibrationItemGrid.yValues = READyValues;
                    activeResultCalibrationItemGrid.zValues = READzValues;
                    activeResultCalibrationItemGrid.FormattedStringValuesMatrix = READFormattedStringValuesMatrix;
                    activeResultCalibrationItemGrid.readWriteTime = readTime;
                    activeResultCalibrationItemGrid.validValue = validValue;
                    Asap3Shared.LoopReadingAsapCalibrationItems[i] = activeResultCalibrationItemGrid;
                    break;
                }
            }
            if (!channelFoundInAsapCalibrationItemsList)
            {
                Asap3Shared.AsapCalibrationItemType tempResult;
                tempResult.calibrationitemname = READVariableName;
                tempResult.xValues = READxValues;
                tempResult.yValues = READyValues;
                tempResult.zValues = READzValues;
                tempResult.FormattedStringValuesMatrix = READFormattedStringValuesMatrix;
                tempResult.readWriteTime = readTime;
                tempResult.validValue = validValue;
                tempResult.emulatorLUN = emulatorLunValue;
                Asap3Shared.LoopReadingAsapCalibrationItems.Add(tempResult);
            }
        }

        public void UpdateOrCreateWriteCalibrationItemGraphicRow(short emulatorLunValue,
            string WRITEVariableName,
            float[] WRITExValues, float[] WRITEyValues, float[] WRITEzValues, string[,] WRITEFormattedStringValuesMatrix,
            DateTime readTime, bool validValue)
        {

            // Same insert-or-update on Asap3Shared.WriteAsapCalibrationItems; the readTime
            // parameter is stored as the entry's readWriteTime.
            WRITEVariableName = WRITEVariableName.Trim();

            bool channelFoundInAsapWRITEValuesList = false;
            for (int i = 0; i < Asap3Shared.WriteAsapCalibrationItems.Count; i++)
            {
                var result = Asap3Shared.WriteAsapCalibrationItems[i];
                if (result.calibrationitemname == WRITEVariableName)
                {
                    channelFoundInAsapWRITEValuesList = true;
                    result.xValues = WRITExValues;
                    result.yValues = WRITEyValues;
                    result.zValues = WRITEzValues;
                    result.FormattedStringValuesMatrix = WRITEFormattedStringValuesMatrix;
                    result.readWriteTime = readTime;
                    result.validValue = validValue;
                    Asap3Shared.WriteAsapCalibrationItems[i] = result;
                    break;
                }
            }
            if (!channelFoundInAsapWRITEValuesList)
            {
                Asap3Shared.AsapCalibrationItemType tempResult;
                tempResult.calibrationitemname = WRITEVariableName;
                tempResult.xValues = WRITExValues;
                tempResult.yValues = WRITEyValues;
                tempResult.zValues = WRITEzValues;
                tempResult.FormattedStringValuesMatrix = WRITEFormattedStringValuesMatrix;
                tempResult.readWriteTime = readTime;
                tempResult.validValue = validValue;
                tempResult.emulatorLUN = emulatorLunValue;
                Asap3Shared.WriteAsapCalibrationItems.Add(tempResult);
            }
        }

    }
}
