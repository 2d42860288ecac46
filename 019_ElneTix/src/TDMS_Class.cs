/*
 * Reads the metadata of TDMS-format segments from a stream and estimates the time span that each
 * segment's raw data covers. TDMS_Segment_Class.ReadMetaData checks the segment tag and decodes
 * the lead-in flags, version and offsets through the TDMS_Static_class readers. It then reads each
 * object, merging it into the object and group dictionaries that the caller passes by reference,
 * and builds the segment's ordered channel list. ReadTimeInformation must come after ReadMetaData,
 * because it uses that channel list, the offsets and the dictionary entries to count the data
 * chunks in the segment. It turns waveform properties, or the first and last raw timestamps, into
 * start and end times. TDMS_Object_Property_Class holds one named property value with its data
 * type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using LandaVik;
using static ElneTix.TDMS_Static_class;

namespace ElneTix
{
    /// <summary>
    /// Holds one object property: its name, its boxed value and its TDMS data type code.
    /// </summary>
    public class TDMS_Object_Property_Class: ICloneable
    {
        private string NameValue;
        private TDMS_Static_class.tdsDataType DataTypeValue;
        private object ObjectValue;

        public object Clone()
        {
            // MemberwiseClone copies the three fields, so a reference-type Value is shared between
            // the original and the clone, not duplicated.
            return MemberwiseClone();
        }
        public string Name
        {
            get { return NameValue; }
            set { NameValue = value; }
        }

        public object Value
        {
            get { return ObjectValue; }
            set { ObjectValue = value; }
        }
        // Per evitare di chiamare DataType_Class.DataType() con
        // il nome della classe, si assegna un prefisso diverso
        internal tdsDataType P_DataType
        { get { return DataTypeValue; } set { DataTypeValue = value; } }
        
        
        public string StringValue()
        {
            // Convert.ToString gives an empty string when Value is null.
            return Convert.ToString(ObjectValue);
        }
        public double DoubleValue()
        {
            // Non-numeric values give 0.0 instead of being parsed, including null and numeric text
            // such as "3.5".
            if (this.IsNumber())
            {
                return Convert.ToDouble(ObjectValue);
            }
            else return 0.0;
        }
            
        
        public bool IsNumber()
        {
            // Tests the boxed runtime type, so a value counts as numeric only when it is stored as
            // one of these primitive types; null matches none of them and gives false.
            return ObjectValue is sbyte
                    || ObjectValue is sbyte
                    || ObjectValue is byte
                    || ObjectValue is short
                    || ObjectValue is ushort
                    || ObjectValue is int
                    || ObjectValue is uint
                    || ObjectValue is long
                    || ObjectValue is ulong
                    || ObjectValue is float
                    || ObjectValue is double
                    || ObjectValue is decimal;
        }
    }


  
    /// <summary>
    /// Describes one segment of the file: the flags and offsets from its lead-in, and the list of
    /// channel paths whose raw data it holds. It is built on the shared input stream and,
    /// optionally, on the segment before it, whose channel list it reuses when it carries no new
    /// object list.
    /// </summary>
    public class TDMS_Segment_Class
    {
        /// <summary>
        /// Channel paths in the order they were listed; the raw-data offsets computed in
        /// ReadRawData2007Part2 depend on this order.
        /// </summary>
        private List<string> ChannelNameValue;
        /// <summary>
        /// Stream length captured at construction; it marks the end of the data when the segment's
        /// next-segment offset has all bits set.
        /// </summary>
        private long segmentLength;
        private bool KToCHasNewObjectList;
        private bool KToCHasRawData;
        private bool KTocInterleavedDataValue;
        private bool KTocBigEndainValue;
        private bool KTocMetaDataValue;
        private bool KTocDAQmxRawDataValue;
        private int TDMSVersionValue;
        /// <summary>
        /// Both offsets are added to the stream position reached just after the lead-in, not to the
        /// start of the stream.
        /// </summary>
        private ulong NextSegmentOffsetValue;
        private ulong RawDataOffsetValue;
        /// <summary>
        /// Stream position of the segment's first raw byte, set by ReadMetaData.
        /// </summary>
        private ulong RawDataAbsoluteAddressValue;
        /// <summary>
        /// Object count taken from the metadata; it is 0 when the metadata flag is clear.
        /// </summary>
        private UInt32 numberOfObjectValue;
        /// <summary>
        /// ReadMetaData reads from this stream's current position and does not seek first.
        /// </summary>
        private Stream InStream;
        /// <summary>
        /// Source of the inherited channel list when this segment has no new object list; it is
        /// null by default, and then nothing is inherited.
        /// </summary>
        private TDMS_Segment_Class PreviousSegment;

        internal TDMS_Segment_Class(Stream IN_stream, TDMS_Segment_Class previousSegment = null)
        {
            InStream = IN_stream;
            PreviousSegment = previousSegment;
            segmentLength = InStream.Length;

            ChannelNameValue = new List<string>();

        }

        public ulong NextSegmentOffset
        {
            get { return NextSegmentOffsetValue; }
        }

        public ulong RawDataOffset
        {
            get { return RawDataOffsetValue; }
        }
        
        public ulong RawDataAbsoluteAddress
        {
            get { return RawDataAbsoluteAddressValue; }
        }

   
        public bool KTocInterleavedData
        {
            get { return KTocInterleavedDataValue; }
        }

        public bool KTocBigEndian
        {
            get { return KTocBigEndainValue; }
        }

        /// <summary>
        /// Returns the live list, so a caller that modifies it changes the segment's channel order.
        /// </summary>
        public List<string> ChannelNameList
        {
            get {  return ChannelNameValue; }
        }
              
       
        
        /// <summary>
        /// Reads the segment's lead-in and metadata from the current stream position. When the
        /// first four bytes are not "TDSm" it returns false with segmentPosition 0 and reads
        /// nothing more. Otherwise it returns true and sets segmentPosition to the start of the
        /// next segment. Objects are merged into objectList by path, groups go to R_Group or
        /// groupList, and activeObjectName carries the latest time channel across calls.
        /// </summary>
        internal bool ReadMetaData(out long segmentPosition, ref TDMS_HighLevelObject_Class R_Group,
            ref Dictionary<string, TDMS_HighLevelObject_Class> groupList,
            ref Dictionary<string, TDMS_Object_Class> objectList, ref string activeObjectName)
        { 
                       
            bool R = false;
            segmentPosition = 0L;
            
            if (TDMS_Static_class.ReadString(InStream, 4) != "TDSm" )
            {
              return R;
            }
        
           
            // From here on the result is true even if later objects fail to resolve; such objects
            // are just skipped. The lead-in word after the tag is read without byte reversal,
            // because the big-endian flag is stored inside it.
            R = true; 
            // ' Leggere il dato non viene effettuato
            // ' fintanto che non so quali oggetti esso
            // ' riguarderà
                     
            int leadIn = ReadInt32(InStream, false);
            // Each ToC flag is a single bit of the lead-in: bit 1 metadata, 2 new object list, 3
            // raw data, 5 interleaved, 6 big-endian, 7 DAQmx raw data.
            KToCHasNewObjectList = TDMS_Static_class.BitMaskSelection(leadIn, 1, 2) == 1;
            // BitMaskSelection(leadIn, 1, n) keeps a single bit. With leadIn 0x0E, shifting right
            // by 3 gives 1 and masking with 1 gives 1, so the raw-data flag is set.
            KToCHasRawData = TDMS_Static_class.BitMaskSelection(leadIn, 1, 3) == 1;
            KTocDAQmxRawDataValue = TDMS_Static_class.BitMaskSelection(leadIn, 1, 7) == 1;
            KTocInterleavedDataValue = TDMS_Static_class.BitMaskSelection(leadIn, 1, 5) == 1;
            KTocBigEndainValue = TDMS_Static_class.BitMaskSelection(leadIn, 1, 6) == 1;
            KTocMetaDataValue = TDMS_Static_class.BitMaskSelection(leadIn, 1, 1) == 1;
            
            //  Versione 2.0 = 4713
            TDMSVersionValue = ReadInt32(InStream, KTocBigEndainValue);
            // The version and both offsets honour the big-endian flag decoded just above, so the
            // flag lines must stay before these reads.
            NextSegmentOffsetValue = ReadUInt64(InStream, KTocBigEndainValue);
            RawDataOffsetValue = ReadUInt64(InStream, KTocBigEndainValue);
            // After the 28 lead-in bytes, the position is the base for both offsets. For example,
            // a segment starting at 0 with next offset 1000 and raw offset 200 puts the next
            // segment at 1028 and its raw data at 228.
            segmentPosition = InStream.Position + (long)NextSegmentOffsetValue;
            RawDataAbsoluteAddressValue = (ulong)InStream.Position + RawDataOffsetValue;
            // Without a new object list the segment keeps the previous segment's channels; without
            // metadata (raw data appended) it lists no objects of its own.
            if (!KToCHasNewObjectList && PreviousSegment != null) ChannelNameValue.AddRange(PreviousSegment.ChannelNameValue);
            numberOfObjectValue = KTocMetaDataValue ? ReadUInt32(InStream, KTocBigEndainValue) : 0;
            for (int i = 0; i < (long)numberOfObjectValue; i++)
            {
                
                // Each object is built from the stream at its current position, so objects are
                // taken in file order.
                TDMS_Object_Class newObject = new TDMS_Object_Class(InStream, KTocBigEndainValue, TDMSVersionValue);
                bool newObj;
                // Objects for which SolveObjectDataType returns false are left out of every list.
                // For a channel first seen here, the newObj flag it sets decides whether the
                // channel becomes the active time channel or is tied to the current one.
                if (newObject.SolveObjectDataType(objectList, activeObjectName, out newObj))
                { 
                    // A channel path is added only once, even when it already came from the
                    // previous segment's list.
                    if (newObject.objType() == TDMS_Static_class.TDMSStaticConstant.TDSM_OBJECT_HAS_CHANNEL_PATH && !ChannelNameValue.Contains(newObject.objPath()))
                    {
                        // ' L'oggetto è un canale
                        // ' devo aggiungere il suo nome alla lista di quelli di cui posso leggere il raw
                        ChannelNameValue.Add(newObject.objPath());
                    }

                    // An object already known from an earlier segment keeps its instance. Only its
                    // index length, array dimension and raw size are refreshed, and its properties
                    // are merged, with this segment's values overwriting equal keys.
                    if (objectList.ContainsKey(newObject.objPath()))
                    {
                        objectList[newObject.objPath()].objDataIndexLengthSet(newObject.objDataIndexLength());
                        objectList[newObject.objPath()].SetArrayDimension(newObject.ArrayDimension);
                        objectList[newObject.objPath()].TotOBjectRawDataSizeSet(newObject.TotOBjectRawDataSize());

                        foreach (var item in newObject.Properties)
                        {
                            
                            if (objectList[newObject.objPath()].Properties.ContainsKey(item.Key))
                            {
                                objectList[newObject.objPath()].Properties[item.Key] = item.Value;
                            }
                            else
                            {
                                objectList[newObject.objPath()].Properties.Add(item.Key, item.Value);
                            }
                        }
                    } //' if contains key
                    else
                    {
                        if (newObject.objType() == TDMS_Static_class.TDMSStaticConstant.TDSM_OBJECT_HAS_CHANNEL_PATH)
                        {
                            // A new channel with the flag set becomes the active time channel;
                            // later new channels without the flag record its path as their time
                            // channel until another one takes over.
                            if (newObj)
                            {
                                activeObjectName = newObject.objPath();
                                newObject.SetIsTimeChannel(true);
                            }
                            else
                            {
                                newObject.SetTimeChannelName(activeObjectName);
                            }
                        }
                        else if (newObject.objType() == 0)
                        {
                            // ' if this segment carries a CHANNEL GROUP
                            R_Group = new TDMS_HighLevelObject_Class(newObject.objPath(),
                                newObject.CleanName, newObject.Properties);
                        }
                        else if ((uint)newObject.objType() == 1)
                        {
                            // ' if this segment carries a CHANNEL aggiungo un canale alla lista
                            groupList.Add(newObject.objPath(), new TDMS_HighLevelObject_Class(newObject.objPath(),
                                newObject.CleanName, newObject.Properties));
                        } //' if this segment carries a CHANNEL

                        // ' in ogni caso lo si aggiunge alla lista degli oggetti
                        objectList.Add(newObject.objPath(), newObject);
                    } //' if not contains key

                } //' If solveObjectDataType
          
            } //'for
            return R;
        } // function ReadMetaData
   
   
        /// <summary>
        /// Estimates the start ch_t and end ch_tf of the segment's raw data, and deltaC, their
        /// difference in seconds. It returns false with deltaC 0 when no listed channel has a
        /// nonzero byte size or the raw data size is not positive. ReadMetaData must run first to
        /// fill the channel list, offsets and objectList entries; reader is moved only when the
        /// raw-timestamp fallback runs.
        /// </summary>
        internal bool ReadTimeInformation(Stream reader, Dictionary<string, 
            TDMS_Object_Class> objectList,
            int numberOfChannelToBeRead,
            DateTime GTT,
            double[] timeArray,
            DateTime timeArrayStartTime,
     ref DateTime ch_t,
     ref DateTime ch_tf, ref double deltaC)
        {
            bool R = false;
            // Both times start at DateTime.MinValue, which the code below treats as "not yet set";
            // on the false path ch_tf also ends at MinValue.
            ch_t = DateTime.MinValue;
            ch_tf = DateTime.MinValue;
            long toBeReadThisValues = 0;
            int totLen = 0;
            double clockValue = 0.0;
            long totSize = 0;

            // 18446744073709551615 is ulong.MaxValue. With that next offset, the raw data is taken
            // to run to the stream length captured by the constructor; otherwise it fills the gap
            // between the raw-data offset and the next segment.
            if (NextSegmentOffsetValue == 18446744073709551615)
            {
                totSize = segmentLength - (long)RawDataAbsoluteAddressValue;
            }
            else
            {
                totSize = (long)(NextSegmentOffsetValue - RawDataOffsetValue);
            }
           
            foreach(string item in ChannelNameValue)
            {
                TDMS_Object_Class channel;

                objectList.TryGetValue(item, out channel);

                if (channel != null)
                {
                    int lenCh = TDMS_Static_class.Length(channel.DataType);
                    // Bytes that one channel takes per chunk: value size times array dimension
                    // times index length, e.g. 8 × 1 × 1000 = 8000 for 1000 doubles. Types whose
                    // Length is 0 add nothing here.
                    long totLenIx = lenCh * (long)channel.ArrayDimension * channel.objDataIndexLength();
                    if (totLenIx > 0)
                    {
                        // The sum over channels gives the bytes of one full chunk; with two such
                        // double channels it is 16000.
                        toBeReadThisValues = toBeReadThisValues + totLenIx;
                        totLen = totLen + lenCh;
                    }
                }
            }
            
            if (toBeReadThisValues > 0 && totSize > 0)
            {
                // Number of whole chunks in the segment, by integer division: 48000 raw bytes over
                // 16000 per chunk gives 3, and any remainder is dropped.
                long block = totSize / toBeReadThisValues;
                foreach (string item in ChannelNameValue)
                {
                    TDMS_Object_Class channel;

                    objectList.TryGetValue(item, out channel);

                    if (channel != null)
                    {
                        // Only channels that are neither time channels nor tied to one count
                        // toward the waveform span and the start time.
                        if (channel.TimeChannelName =="" & !channel.IsTimeChannel)
                        {
                            // The start time comes only from the first qualifying channel.
                            if (ch_t == DateTime.MinValue)
                            {
                                ch_t = channel.StartTimeValue("wf_start_time");
                                // With more than one channel to read, the start is instead GTT
                                // moved forward by this channel's wf_increment.
                                if (numberOfChannelToBeRead > 1)
                                {
                                    ch_t = GTT.AddSeconds(channel.GetPropertyValueAsDouble("wf_increment"));
                                } //' if numberOfChannelToBeRead > 1
                            } //' if ch_t = NULL
              
                            // Keeps the longest waveform span among the channels, increment times
                            // samples minus one, e.g. 0.001 s times 1000 samples gives 0.999 s; without the
                            // optional wf_samples the samples are the values the segment's index holds.
                            double samples = channel.Properties.ContainsKey("wf_samples") ? channel.GetPropertyValueAsDouble("wf_samples") : channel.objDataIndexLength();
                            if (channel.GetPropertyValueAsDouble("wf_increment") * (samples - 1.0) > clockValue)
                            {
                                clockValue = channel.GetPropertyValueAsDouble("wf_increment") * (samples - 1.0);
                            } //'if
                        }
                    } //' if channel
                
                } //'for
                // No waveform timing was found, so the span and the latest start come from the raw
                // timestamps of the time channels.
                if (clockValue == 0.0)
                {
                    clockValue = ReadRawData2007Part2(reader, objectList, toBeReadThisValues, ref ch_t);
                }             
                double secondAdder = 0;
                // The span of one chunk times the chunk count, expressed in 100 ns ticks: 0.999 s
                // × 3 chunks = 2.997 s = 29,970,000 ticks.
                if (clockValue > 0.0)
                {
                    //' tempo rappresentato dal segmento
                    secondAdder = clockValue * block * 10000000.0;
                }
                else if (timeArray.Length > 0)
		        {
                    // With no chunk span, the caller's time array supplies both the start and a
                    // span equal to its last entry minus its first, read as seconds.
                    ch_t = timeArrayStartTime;
                    secondAdder = (timeArray[timeArray.Length - 1] - timeArray[0]) * 10000000.0;
                } //'If
                // When neither source gives a span, the end equals the start and deltaC is 0, yet
                // the method still returns true.
                ch_tf = ch_t.AddTicks((long)secondAdder);
                // ' la formula consiste nel capire quanti Ticks,
                // ' definiti in units of 100 ns, il totale delle letture
                // ' rappresenta, e la somma al tempo iniziale
                TimeSpan span = TimeSpan.FromTicks((long)secondAdder); 
                // The tick count is truncated to a whole number before conversion, so deltaC is
                // the span in seconds rounded down to whole ticks.
                deltaC = span.TotalSeconds;
                R = true;
            }
            else
            {
                // niente dati utili
                ch_tf = ch_t;
                deltaC = 0.0;
                R = false;
            }

            return R;
        } // ReadTimeInformation


      /// <summary>
      /// Walks the channel list in order, keeping a running byte offset y from the segment's raw
      /// data address. For each time channel it reads the first and last 16-byte timestamps. ch_t
      /// is raised to the latest first timestamp, and the return value is the last-minus-first span
      /// in seconds of the last time channel met, or 0 when there is none.
      /// </summary>
      private double  ReadRawData2007Part2(Stream reader, Dictionary<string, TDMS_Object_Class> objectList,
            long block,
       ref DateTime ch_t)
        {
            long x = 0;
            long y = 0;
            double deltaC = 0.0;

            foreach (string item in ChannelNameValue)
            {
                TDMS_Object_Class channel;

                objectList.TryGetValue(item, out channel);

                if (channel != null)
                {
                    // The reader is placed at the channel's first value before any read, so y must
                    // already include every earlier channel.
                    reader.Position = (long)RawDataAbsoluteAddress + x * block + y;
                    int lenCh = TDMS_Static_class.Length(channel.DataType);
                    if (channel.IsTimeChannel)
                    {
                        DateTime y0 = DateTime.MinValue;
                        y0 = TDMS_Static_class.ReadRawReal64Timestamp_for_extreme_routine(KTocBigEndian, reader);
                        // Only a later start replaces ch_t, so with several time channels the
                        // latest first timestamp wins.
                        if (y0 > ch_t)
                        {
                            ch_t = y0;
                        }
                        // Jumps to the last timestamp of the channel, one value size before the
                        // end of its value array.
                        reader.Position = (long)RawDataAbsoluteAddress + x * block + y + ((long)channel.ArrayDimension * channel.objDataIndexLength() - 1) * lenCh;
                        // For 1000 timestamps of 16 bytes each, the last one sits 999 × 16 = 15984
                        // bytes after the first.
                        deltaC = (TDMS_Static_class.ReadRawReal64Timestamp_for_extreme_routine(KTocBigEndian, reader) - y0).TotalSeconds;
                    } // ' end of width timestamp

                    // Non-interleaved data stores each channel's whole array in one block, so the
                    // next channel starts lenCh × dimension × index length bytes later (8000 for
                    // 1000 doubles). Interleaved data alternates values, so the next channel
                    // starts one value size later.
                    if (!KTocInterleavedDataValue)
                    {
                        // ' The size must be multiplied for positioning since the pointer MUST be set at the beginning 
                        // ' of the channel array
                        // ' index of the channel number x the length of the data value (counts in bytes) x  the number of samples
                        ulong intStep = (ulong)lenCh * channel.ArrayDimension * channel.objDataIndexLength();
                        y = y + (long)intStep;
                    }
                    else
                    {
                        y = y + lenCh;     
                    } // '_ KTocInterleavedData
                
                } //' if channel
            
            } //' for
            return deltaC;
        } // ReadRawData2007Part2

        public int GetChannelCount()
        {
            return this.ChannelNameValue.Count;
        }

    } // end of class TDMS_Segment_Class


    public static partial class TDMS_Static_class
    {
        // questa classe riflette una codifica delle variabili dello standard TDMS proprietario di National Instrument
        
        public enum TDMSError : uint
        {
            noerror = 0,
            unableToCopyFIleContentToMemory,
            noSegmentFound_or_noValidChannelInSegments,
            tooManySegments,
            unhandledError = 100
        }
        
        public enum tdsDataType : uint
        {
            tdsTypeVoid = (uint)0x00, // no data (yet) 
            tdsTypeI8 = (uint)0x01, // data type associated with integer 8 bit 
            tdsTypeI16 = (uint)0x02, // data type associated with integer 16 bit 
            tdsTypeI32 = (uint)0x03, // data type associated with integer 32 bit 
            tdsTypeI64 = (uint)0x04, // data type associated with integer 64 bit 
            tdsTypeU8 = (uint)0x05, // data type associated with unsigned integer 8 bit 
            tdsTypeU16 = (uint)0x06, // data type associated with unsigned integer 16 bit 
            tdsTypeU32 = (uint)0x07, // data type associated with unsigned integer 32 bit 
            tdsTypeU64 = (uint)0x08, // data type associated with unsigned integer 64 bit 
            tdsTypeSingleFloat = (uint)0x09, // data type associated with single precision data 
            tdsTypeDoubleFloat = (uint)10,
            tdsTypeExtendedFloat = (uint)0x0B,
            tdsTypeSingleFloatWithUnit = (uint)25,
            tdsTypeDoubleFloatWithUnit = (uint)26,
            tdsTypeExtendedFloatWithUnit = (uint)27,
            tdsTypeString = (uint)0x20, // 32
            tdsTypeBoolean = (uint)33,
            tdsTypeTimeStamp = (uint)0x44,
            tdsTypeFixedPoint = (uint)0x4F,
            tdsTypeComplexSingleFloat = (uint)0x8000C,
            tdsTypeComplexDoubleFloat = (uint)0x10000D,
            /// <summary>
            /// Value with all bits set; ReadValue and Length both give 0 for it.
            /// </summary>
            tdsTypeDAQmxRawData = (uint)0xFFFFFFFF,
        }

        /// <summary>
        /// Returns the low bit_set_value bits of valore after shifting it right by shift; the four
        /// overloads differ only in integer type. In the signed versions the right shift copies the
        /// sign bit, and the mask removes those copies for widths below the type size.
        /// </summary>
        internal static ulong BitMaskSelection(ulong valore, byte bit_set_value, byte shift)
        {
            return ((1ul << bit_set_value) - 1ul) & (valore >> shift);
        }
        internal static long BitMaskSelection(long valore, byte bit_set_value, byte shift)
        {
            // genera una maschera di un campo di bit di lunghezza bit_set_value
            // spostato nel byte da shift posizioni a sinistra
            // E la getta sul valore in oggetto
            return ((1L << bit_set_value) - 1L) & (valore >> shift);
            
        }
        internal static uint BitMaskSelection(uint valore, byte bit_set_value, byte shift)
        {
            
            return ((1u << bit_set_value) - 1u) & (valore >> shift);
        }
        internal static int BitMaskSelection(int valore, byte bit_set_value, byte shift)
        {
            return ((1 << bit_set_value) - 1) & (valore >> shift);
        }

        

        /// <summary>
        /// Reads stringLength bytes from the current position and decodes them as UTF-8 before the
        /// text goes through StringModule.PULISCI_STRINGA; ReadMetaData compares the result with
        /// "TDSm".
        /// </summary>
        internal static string ReadString(Stream reader, uint stringLength)
        {
            byte[] c = new byte[stringLength];
            reader.Read(c, 0, (int)stringLength);
            return StringModule.PULISCI_STRINGA(System.Text.Encoding.UTF8.GetString(c),false, false);
        }
        internal static byte[] ReadBytes(Stream reader, uint bytesLength)
        {
            byte[] c = new byte[bytesLength];
            reader.Read(c, 0, (int)bytesLength);
            return c;
        }
        internal static sbyte ReadInt8(Stream reader)
        {
            // At end of stream ReadByte gives -1, which this cast keeps as -1; the ReadUInt8 cast
            // below turns it into 255.
            return (sbyte)reader.ReadByte();
        }
        internal static byte ReadUInt8(Stream reader)
        {
            return (byte)reader.ReadByte();
        }
        /// <summary>
        /// BitConverter decodes in the host's byte order, so reversing the bytes when chgVersion is
        /// true reads big-endian data on a little-endian host. Every multi-byte reader below
        /// follows the same pattern.
        /// </summary>
        internal static Int16 ReadInt16(Stream reader, bool chgVersion)
        {
            byte[] wordValue = new byte[2];
            reader.Read(wordValue, 0, 2);
            if (chgVersion)
            {
                Array.Reverse(wordValue, 0, 2);
            }
            return BitConverter.ToInt16(wordValue, 0);
        }
        internal static UInt16 ReadUInt16(Stream reader, bool chgVersion)
        {
            byte[] wordValue = new byte[2];
            reader.Read(wordValue, 0, 2);
            if (chgVersion)
            {
                Array.Reverse(wordValue, 0, 2);
            }
            return BitConverter.ToUInt16(wordValue, 0);
        }

        internal static Int32 ReadInt32(Stream reader, bool chgVersion)
        {
            byte[] longValue = new byte[4];
            reader.Read(longValue, 0, 4);
            if (chgVersion)
            {
                Array.Reverse(longValue, 0, 4);
            }
            return BitConverter.ToInt32(longValue, 0);
        }

        internal static UInt32 ReadUInt32(Stream reader, bool chgVersion)
        {
            byte[] longValue = new byte[4];
            reader.Read(longValue, 0, 4);
            if (chgVersion)
            {
                Array.Reverse(longValue, 0, 4);
            }
            return BitConverter.ToUInt32(longValue, 0);
        }
        
        internal static UInt64 ReadUInt64(Stream reader, bool chgVersion)
        {
            byte[] kvExtrFloat64 = new byte[8];
            reader.Read(kvExtrFloat64, 0, 8);
            if (chgVersion)
            {
                Array.Reverse(kvExtrFloat64, 0, 8);
            }
            return BitConverter.ToUInt64(kvExtrFloat64, 0);

        }

        internal static Int64 ReadInt64(Stream reader, bool chgVersion)
        {
            byte[] kvExtrFloat64 = new byte[8];
            reader.Read(kvExtrFloat64, 0, 8);
            if (chgVersion)
            {
                Array.Reverse(kvExtrFloat64, 0, 8);
            }
            return BitConverter.ToInt64(kvExtrFloat64, 0);

        }
        
        internal static float ReadRealSingle32(Stream reader, bool chgVersion)
        {
            byte[] doubleValue = new byte[4];
            reader.Read(doubleValue, 0, 4);
            if (chgVersion)
            {
                Array.Reverse(doubleValue, 0, 4);
            }
            return BitConverter.ToSingle(doubleValue, 0);
           
        }

        internal static double ReadRealDouble64(Stream reader, bool chgVersion)
        {
            byte[] doubleValue = new byte[8];
            reader.Read(doubleValue, 0, 8);
            if (chgVersion)
            {
                Array.Reverse(doubleValue, 0, 8);
            }
            return BitConverter.ToDouble(doubleValue, 0);
            
        }
        /// <summary>
        /// Holds 2^-64, set in the static constructor; it scales the unsigned fraction half of a
        /// timestamp to seconds.
        /// </summary>
        internal static double TwoPowerMinus64;
        /// <summary>
        /// Reads one value of dataType and widens it to double, so 64-bit integers beyond 2^53 lose
        /// precision. Types without a reading branch give 0 and do not consume bytes, leaving the
        /// stream where it was.
        /// </summary>
        internal static double ReadValue(tdsDataType dataType, bool chgVersion, Stream BR)
        {

            double RawValue = 0.0;

         switch(dataType)
         {
               
             case tdsDataType.tdsTypeVoid:
                    {
                        RawValue = 0;
                        break;
                    }
                case tdsDataType.tdsTypeI8:
                    {
                        RawValue = TDMS_Static_class.ReadInt8(BR);
                        break;
                    }
                case tdsDataType.tdsTypeI16:
                    {
                        RawValue = TDMS_Static_class.ReadInt16(BR, chgVersion);
                        break;
                    }
                case tdsDataType.tdsTypeI32:
                    {
                        RawValue = TDMS_Static_class.ReadInt32(BR, chgVersion);
                        break;
                    }
                case tdsDataType.tdsTypeI64:
                    {
                        RawValue=TDMS_Static_class.ReadInt64(BR, chgVersion);
                        break;
                    }
                case tdsDataType.tdsTypeU8:
                    {
                        
                        RawValue = TDMS_Static_class.ReadUInt8(BR);
                        break;

                    }
                case tdsDataType.tdsTypeU16:
                    {
                        RawValue = TDMS_Static_class.ReadUInt16(BR, chgVersion);
                         break;
                    }
                case tdsDataType.tdsTypeU32:
                    {
                        RawValue = TDMS_Static_class.ReadUInt32(BR, chgVersion);
                        
                        break;
                    }
                case tdsDataType.tdsTypeU64:
                    {
                        RawValue =TDMS_Static_class.ReadUInt64(BR, chgVersion);
                        
                        break;
                    }

                case tdsDataType.tdsTypeSingleFloat:
                    {
                        RawValue = TDMS_Static_class.ReadRealSingle32(BR, chgVersion);
                       
                        break;
                    }

                case tdsDataType.tdsTypeDoubleFloat:
                    {
                        RawValue = TDMS_Static_class.ReadRealDouble64(BR, chgVersion);
                       
                        break;
                    }

                case tdsDataType.tdsTypeExtendedFloat:
                    {
                 RawValue = 0;
                        break;
                    }


                case tdsDataType.tdsTypeSingleFloatWithUnit:
                    {
                        RawValue = 0;
                                                               
                        break;
                    }


                case tdsDataType.tdsTypeDoubleFloatWithUnit:
                    {
                        RawValue = 0;
                        
                        break;

                    }

                case tdsDataType.tdsTypeExtendedFloatWithUnit:
                    {
                        RawValue = 0;
                        break;
                    }
                    
                    
                case tdsDataType.tdsTypeString:
                    {
                        RawValue = 0;
                        break;
                    }
                case tdsDataType.tdsTypeBoolean:
                    {
                        // A boolean is stored as one byte and is returned as that byte's numeric
                        // value.
                        RawValue = TDMS_Static_class.ReadUInt8(BR);
                        break;
                    }
                    
                case tdsDataType.tdsTypeTimeStamp:
                    {
                        RawValue = 0;
                        break;
                    }
                case tdsDataType.tdsTypeFixedPoint:
                    {
                        RawValue = 0;
                        break;
                    }
                    
                case tdsDataType.tdsTypeComplexSingleFloat:
                    {
                        RawValue = 0;
                        break;
                    }

                case tdsDataType.tdsTypeComplexDoubleFloat:
                    {
                        RawValue = 0;
                        
                        break;

                    }

                // the raw data value for channel that do not contain raw data
                // this way of storing data is not supported in this routine
                case tdsDataType.tdsTypeDAQmxRawData:
                    {
                        RawValue = 0;
                        break;
                    }

               default:
                    RawValue = 0;

                    
                    break;

            }
          return RawValue;
    
        }


        /// <summary>
        /// Reads a 16-byte timestamp made of an unsigned fraction of a second, in units of 2^-64,
        /// and signed whole seconds. The fraction comes first unless chgVersion is set, in which
        /// case the seconds come first. For example, 10 seconds with fraction 2^63 gives 10.5 s
        /// after the epoch built below.
        /// </summary>
        internal static DateTime ReadRawReal64Timestamp_for_extreme_routine(bool chgVersion, Stream BR)
        {
            double kvExtrFloat64;
            double ccc;
            if (!chgVersion)
            {
                ccc = ReadUInt64(BR, chgVersion);
                kvExtrFloat64 = ReadInt64(BR, chgVersion);
            }
            else
            {
                kvExtrFloat64 = ReadInt64(BR, chgVersion);
                ccc = ReadUInt64(BR, chgVersion);
            }
            DateTime R = new DateTime(1904, 1, 1, 0, 0, 0);
            // AddSeconds throws when the result falls outside the DateTime range; the catch then
            // returns the epoch itself.
            try
            {
                 kvExtrFloat64 = kvExtrFloat64 + ccc * TwoPowerMinus64;
                R = R.AddSeconds(kvExtrFloat64);
            }
            catch (Exception) { }
            return R;
        }

        static TDMS_Static_class()
        {
            TwoPowerMinus64 = 1.0 / Math.Pow(2, 64);
        }

        /// <summary>
        /// Bytes per stored value, used for raw-data offsets and chunk sizes. Types with no fixed
        /// size handled here, including DAQmx raw data through the final return, give 0, which
        /// keeps such channels out of the chunk size in ReadTimeInformation.
        /// </summary>
        internal static int Length(tdsDataType dataType)
        {

            switch (dataType)
            {
                case tdsDataType.tdsTypeVoid:
                    {
                        return 0;
                        
                    }

                    case tdsDataType.tdsTypeI8:
                    {
                        return 1;
                       
                    }
                    
                    case tdsDataType.tdsTypeI16:
                    {
                        return 2;
                        
                    }
                    
                    case tdsDataType.tdsTypeI32:
                    {
                        return 4;
                    }
                    
                    case tdsDataType.tdsTypeI64:
                    {
                        return 8;
                    }
                    case tdsDataType.tdsTypeU8:
                    {
                        return 1;
                    }
                    
                    case tdsDataType.tdsTypeU16:
                    {
                        return 2;
                    }
                    
                    case tdsDataType.tdsTypeU32:
                    {
                        return 4;
                    }
                    
                    case tdsDataType.tdsTypeU64:
                    {
                        return 8;
                    }
                    
                    case tdsDataType.tdsTypeSingleFloat:
                    {
                        return 4;
                    }
                    
                    case tdsDataType.tdsTypeDoubleFloat:
                    {
                        return 8;
                    }

                    
                    case tdsDataType.tdsTypeExtendedFloat:
                    {
                        return 0;
                    }
                    
                    
                    case tdsDataType.tdsTypeSingleFloatWithUnit:
                    {
                        return 0;
                    }
                    
                    case tdsDataType.tdsTypeDoubleFloatWithUnit:
                    {
                        return 0;
                    }
                    
                    case tdsDataType.tdsTypeExtendedFloatWithUnit:
                    {
                        return 0;
                    }
                    
                    case tdsDataType.tdsTypeString:
                    {
                        return 0;
                    }
                    
                    case tdsDataType.tdsTypeBoolean:
                    {
                        return 1;
                    }
                    
                    case tdsDataType.tdsTypeTimeStamp:
                    {
                            // Matches the 16 bytes that ReadRawReal64Timestamp_for_extreme_routine
                            // consumes.
                            return 16;
                    }
                    
                    case tdsDataType.tdsTypeFixedPoint:
                    {
                        return 0;
                    }
                    
                    case tdsDataType.tdsTypeComplexSingleFloat:
                    {
                        return 0;
                    }
                    
                    case tdsDataType.tdsTypeComplexDoubleFloat:
                    {
                        return 0;
                    }
                    
            } // switch

            
            return 0;

        }



    }// class
}
