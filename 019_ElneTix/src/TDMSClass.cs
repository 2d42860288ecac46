/*
 * Reads a segmented binary measurement file into per-channel value and time arrays plus a
 * DataTable of channel statistics. Read copies the whole file into memory and walks its segments
 * twice: the first pass only lets ReadMetaData fill the root, group and channel objects, and the
 * second pass keeps each segment that has channels, decodes it through LoadSegmentData and appends
 * the result to the overall arrays by channel name. FillChannelsTable then builds one row per
 * channel, and the root and group properties are copied into the caller's dictionaries. The fields
 * segmentList, channelDictionary, rootObject and groupDictionary are shared by these methods, and
 * Read does not reset them before filling them. TDMS_DataTypeDescriptor holds a data type with
 * four parameters, and TDMS_HighLevelObject_Class holds a path, a clean name and a property
 * dictionary that can be deep-cloned.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GallaNor;
using System.Security.AccessControl;
using System.Security.Cryptography;
using System.Security.Permissions;
using System.Security.Principal;
using Microsoft.Win32;
using System.Runtime.Serialization.Formatters.Binary;
using System.Net.NetworkInformation;
using System.Xml.XPath;
using System.IO.Ports;
using System.Windows.Forms.VisualStyles;
using System.Runtime.CompilerServices;
using ElneTix;


namespace ElneTix
{
    /// <summary>
    /// Holds the parsed state of one file between the two passes of Read and the helpers it calls.
    /// </summary>
    public class TDMSClass
    {
        /// <summary>
        /// Only segments kept in the second pass of Read: their metadata read succeeded and they
        /// list at least one channel. Its Count tells Read whether the current segment is the first
        /// kept one.
        /// </summary>
        List<TDMS_Segment_Class> segmentList;
        /// <summary>
        /// Channel objects keyed by the names found in each segment's ChannelNameList. A name
        /// missing here is skipped by every loop in LoadSegmentData and FillChannelsTable.
        /// </summary>
        Dictionary<string, TDMS_Object_Class> channelDictionary;
        /// <summary>
        /// Passed by ref to ReadMetaData. It can stay null, which is why Read checks it before
        /// reading root properties.
        /// </summary>
        TDMS_HighLevelObject_Class rootObject;
        Dictionary<string, TDMS_HighLevelObject_Class> groupDictionary;


        /// <summary>
        /// Starts with empty collections and a null rootObject, which the segments' metadata fills
        /// later.
        /// </summary>
        public TDMSClass()
        {
            this.channelDictionary = new Dictionary<string, TDMS_Object_Class>();
            this.groupDictionary = new Dictionary<string, TDMS_HighLevelObject_Class>();
            this.segmentList = new List<TDMS_Segment_Class>();
        }

        /// <summary>
        /// Returns the field itself, not a copy, so callers share and can change the same list
        /// despite the name.
        /// </summary>
        public List<TDMS_Segment_Class> TDMS_Segment_List_ReadOnlyProperty
        {
            get
            {
                return this.segmentList;
            }
        }
       
        
        /// <summary>
        /// Returns true only when at least one segment was kept, and otherwise sets errorCode and
        /// errorString. mainProperties, groupProperties and Channels must be non-null, and Channels
        /// must already have every column FillChannelsTable writes, or the exception is reported as
        /// unhandledError.
        /// </summary>
        public bool Read(string filename, Int32 maxSegmentCount, ref double overallduration, ref ElneTix.MemoryBasedChannel[] OverAllChannelsYValues, ref ElneTix.MemoryBasedChannel[] OverAllTimeChannels, ref System.Data.DataTable Channels, ref System.DateTime acquisitionStartDate, ref string description, ref System.Collections.Generic.Dictionary<string, object> mainProperties, ref System.Collections.Generic.Dictionary<string, object> groupProperties, ref Int32 errorCode, ref string errorString)
        {
            bool returnValue = false;
            // Reset first, so a true return always leaves the noerror code and an empty message.
            errorCode = (int)TDMS_Static_class.TDMSError.noerror;
            errorString = "";


            String _fileName = filename;
            // Emptied so that channels from a previous call are never mixed into this result.
            Array.Resize<MemoryBasedChannel>(ref OverAllChannelsYValues, 0);
            Array.Resize<MemoryBasedChannel>(ref OverAllTimeChannels, 0);
            // Names in the order their slots were appended to the overall arrays, so position i
            // here is index i in OverAllTimeChannels and OverAllChannelsYValues.
            List<String> currentChannelNames = new List<string>();
            // Values of the most recent time-axis channel, passed by ref to LoadSegmentData and
            // carried from one segment to the next.
            double[] lastSegmentTimeChannel = new double[0]; 
            // Set by LoadSegmentData through its timeChannel_Start parameter and fed back into
            // ReadTimeInformation for later segments.
            DateTime firstSegmentLastChannelTimeStamp= DateTime.MinValue;
            // Last time stamp of the previous kept segment, updated after each ReadTimeInformation
            // call.
            DateTime lastSegmentTimeChannelStamp= DateTime.MinValue;
            
            String description_temp = "";

           
            /// <summary> read whole file</summary>
            Int64 readPosition = 0;
            DateTime segmentStartingTimeStamp = DateTime.MinValue;
            

            // The whole file is buffered, so memory use equals the file size and segments can be
            // sought freely. FileShare.Read lets other readers open the file at the same time.
            MemoryStream ms = new MemoryStream();
            try
            {
                using (var fs = File.Open(_fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                { 
                    fs.CopyTo(ms);
                    fs.Close();
                }
            }
            catch(Exception ex)
            {
                // Any failure to open or copy the file ends Read here with
                // unableToCopyFIleContentToMemory.
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
                returnValue = false;
                errorCode = (int)TDMS_Static_class.TDMSError.unableToCopyFIleContentToMemory;
                errorString = "Unable to copy file content to memory";
                return returnValue;
            }

            try
            {
                // Disposes the memory stream when parsing ends, including when it ends with an
                // exception.
                using (ms)
                {
                    /// <summary>
                    /// INCOMINCIA LETTURA VERA E PROPRIA
                    /// </summary>

                    ///* inizio del ciclo */
                    int validsegmentsnumber = 0;
                    // First pass: no segment is stored. ReadMetaData returns the start of the next
                    // segment in readPosition, and the loop stops when that is zero, negative or
                    // at or past the end of the stream.
                    do
                    {
                        ms.Position = readPosition;
                        TDMS_Segment_Class currentSegment = new TDMS_Segment_Class( ms);

                        if(currentSegment.ReadMetaData(out readPosition,  ref this.rootObject,  ref this.groupDictionary, ref  this.channelDictionary,  ref description_temp))
                        {
                            validsegmentsnumber += 1;
                        }
                    }

                    while (readPosition > 0 && readPosition < ms.Length);

                    // Second pass from the start of the stream, with the same root, group and
                    // channel dictionaries as the first pass passed in again.
                    readPosition = 0;
                    do
                    {
                        ms.Position = readPosition;
                        // LastOrDefault gives null until the first segment is kept, and after that
                        // the last kept segment, not simply the previous one in the file.
                        TDMS_Segment_Class currentSegment = new TDMS_Segment_Class(ms, segmentList.LastOrDefault());

                        // A segment whose metadata fails or that lists no channels is skipped, but
                        // readPosition has still advanced, so the loop moves on to the next
                        // segment.
                        if (currentSegment.ReadMetaData(out readPosition, ref this.rootObject, ref this.groupDictionary, ref this.channelDictionary, ref description_temp) && currentSegment.ChannelNameList.Count > 0)
                        {
                            this.segmentList.Add(currentSegment);

                            DateTime othersegmentlastChannelTimeStamp = DateTime.MinValue;
                            DateTime currentsegmentlastChannelTimeStamp = DateTime.MinValue;
                            double otherTimeChannel_Increment = 0;

                            // segmentList.Count is taken after the Add, so the first kept segment
                            // is passed 1.
                            currentSegment.ReadTimeInformation(ms, channelDictionary,  segmentList.Count,  lastSegmentTimeChannelStamp, lastSegmentTimeChannel, firstSegmentLastChannelTimeStamp, ref othersegmentlastChannelTimeStamp,  ref currentsegmentlastChannelTimeStamp, ref otherTimeChannel_Increment);

                            lastSegmentTimeChannelStamp = currentsegmentlastChannelTimeStamp;
                            // The start date comes only from the first kept segment. The duration
                            // is then recomputed after each segment, so the final value uses the
                            // last kept segment; for example, a start at 10:00:00 and a last stamp
                            // at 10:00:30 give 30 seconds.
                            if (segmentList.Count == 1)
                            {
                                acquisitionStartDate = othersegmentlastChannelTimeStamp;
                            }
                            overallduration = (currentsegmentlastChannelTimeStamp - acquisitionStartDate).TotalSeconds;


                            MemoryBasedChannel[] currentChannelsYValues = new MemoryBasedChannel[0];
                            MemoryBasedChannel[] currentTimeChannels = new MemoryBasedChannel[0];


                            List<string> CurrentSegmentChannelNameList = new List<string>();
                            // Fills currentChannelsYValues and currentTimeChannels at indexes that
                            // match CurrentSegmentChannelNameList, and updates
                            // lastSegmentTimeChannel and firstSegmentLastChannelTimeStamp for the
                            // next segment.
                            LoadSegmentData(ms, currentSegment, othersegmentlastChannelTimeStamp, acquisitionStartDate, ref currentChannelsYValues, ref currentTimeChannels, ref CurrentSegmentChannelNameList, ref lastSegmentTimeChannel, ref firstSegmentLastChannelTimeStamp);




                            // On the first kept segment every decoded channel gets a new slot at
                            // the end of both overall arrays.
                            if (segmentList.Count == 1)
                            {
                                for (int channelNameIndex = 0; channelNameIndex < CurrentSegmentChannelNameList.Count; channelNameIndex++)
                                {
                                    String channelName = CurrentSegmentChannelNameList[channelNameIndex];
                                    // Both arrays grow by one so they stay the same length as
                                    // currentChannelNames. The values are copied into a new
                                    // channel sized exactly to them.
                                    Array.Resize<MemoryBasedChannel>(ref OverAllTimeChannels, OverAllTimeChannels.GetLength(0) + 1);
                                    Array.Resize<MemoryBasedChannel>(ref OverAllChannelsYValues, OverAllChannelsYValues.GetLength(0) + 1);
                                    currentChannelNames.Add(channelName);
                                    double[] timevalues = new double[] { };
                                    currentTimeChannels[channelNameIndex].GetValues(ref timevalues);
                                    OverAllTimeChannels[OverAllTimeChannels.GetLength(0) - 1] = new MemoryBasedChannel(timevalues.Length);
                                    OverAllTimeChannels[OverAllTimeChannels.GetLength(0) - 1].AddValues(timevalues);

                                    double[] yvalues = new double[] { };
                                    currentChannelsYValues[channelNameIndex].GetValues(ref yvalues);
                                    OverAllChannelsYValues[OverAllChannelsYValues.GetLength(0) - 1] = new MemoryBasedChannel(yvalues.Length);
                                    OverAllChannelsYValues[OverAllChannelsYValues.GetLength(0) - 1].AddValues(yvalues);
                                }
                            }
                            else //i channel del segmento 2, 3, .. N vengono inseriti nel tempo nella coda dell'array dei dati
                            {
                                // On later segments a new name gets a new slot, and a known name
                                // gets this segment's samples appended after the ones it already
                                // has.
                                for (int channelNameIndex = 0; channelNameIndex < CurrentSegmentChannelNameList.Count; channelNameIndex++)
                                {
                                    String channelName = CurrentSegmentChannelNameList[channelNameIndex];
                                    if (!currentChannelNames.Contains(channelName))
                                    {
                                        Array.Resize<MemoryBasedChannel>(ref OverAllTimeChannels, OverAllTimeChannels.GetLength(0) + 1);
                                        Array.Resize<MemoryBasedChannel>(ref OverAllChannelsYValues, OverAllChannelsYValues.GetLength(0) + 1);
                                        currentChannelNames.Add(channelName);
                                        double[] timevalues = new double[] { };
                                        currentTimeChannels[channelNameIndex].GetValues(ref timevalues);

                                        OverAllTimeChannels[OverAllTimeChannels.GetLength(0) - 1] = new MemoryBasedChannel(timevalues.Length);
                                        OverAllTimeChannels[OverAllTimeChannels.GetLength(0) - 1].AddValues(timevalues);

                                        double[] yvalues = new double[] { };
                                        currentChannelsYValues[channelNameIndex].GetValues(ref yvalues);
                                        OverAllChannelsYValues[OverAllChannelsYValues.GetLength(0) - 1] = new MemoryBasedChannel(yvalues.Length);
                                        OverAllChannelsYValues[OverAllChannelsYValues.GetLength(0) - 1].AddValues(yvalues);
                                    }
                                    else
                                    {
                                        // The slot is found by name, which works because names and
                                        // slots were appended in the same order.
                                        int index = currentChannelNames.IndexOf(channelName);
                                        double[] othertimevalues = new double[] { };
                                        OverAllTimeChannels[index].GetValues(ref othertimevalues);

                                        double[] currentTimeValues = new double[] { };
                                        currentTimeChannels[channelNameIndex].GetValues(ref currentTimeValues);


                                        double[] othervalues = new double[] { };
                                        OverAllChannelsYValues[index].GetValues(ref othervalues);
                                        
                                        double[] currenttvalues = new double[] { };
                                        currentChannelsYValues[channelNameIndex].GetValues(ref currenttvalues);

                                        // Old samples come first, then the new ones; for example,
                                        // 1000 stored and 500 new samples give a 1500-value
                                        // channel. Time values are seconds from the session start,
                                        // so the appended times continue after the earlier ones.
                                        double[] othertimevalues_ = new double[othertimevalues.Length + currentTimeValues.Length];
                                        Array.Copy(othertimevalues, othertimevalues_, othertimevalues.Length);
                                        Array.Copy(currentTimeValues, 0, othertimevalues_, othertimevalues.Length, currentTimeValues.Length);
                                        OverAllTimeChannels[index] = new MemoryBasedChannel(othertimevalues.Length + currentTimeValues.Length);
                                        OverAllTimeChannels[index].AddValues(othertimevalues_);

                                        double[] othervalues_ = new double[othervalues.Length + currenttvalues.Length];
                                        Array.Copy(othervalues, othervalues_, othervalues.Length);
                                        Array.Copy(currenttvalues, 0, othervalues_, othervalues.Length, currenttvalues.Length);
                                        OverAllChannelsYValues[index] = new MemoryBasedChannel(othervalues.Length + currenttvalues.Length);
                                        OverAllChannelsYValues[index].AddValues(othervalues_);
                                    }
                                }
                            }

                            segmentStartingTimeStamp = othersegmentlastChannelTimeStamp;

                        }
                    }

                    while (readPosition > 0 && readPosition < ms.Length);
                    // Runs once, after every segment has been merged, so each row covers all of a
                    // channel's segments.
                    FillChannelsTable(currentChannelNames, ref OverAllChannelsYValues, ref OverAllTimeChannels, ref Channels);

                    // The description is rebuilt as one "name = value" line per root property.
                    description = "";
                    if (this.rootObject != null)
                    {
                        foreach (System.Collections.Generic.KeyValuePair<string, TDMS_Object_Property_Class> prop in this.rootObject.Properties)
                        {

                            description += prop.Value.Name + " = " + prop.Value.StringValue() + Environment.NewLine;
                            // When a key is already present, whether from this file or from the
                            // caller's dictionary, the first value is kept.
                            if (!mainProperties.ContainsKey(prop.Value.Name))
                            {
                                mainProperties.Add(prop.Value.Name, prop.Value);
                            }
                        }
                    }

                    if (this.groupDictionary != null)
                    {
                        foreach (System.Collections.Generic.KeyValuePair<string, TDMS_HighLevelObject_Class>  group in this.groupDictionary)
                        {

                            if (group.Value != null)
                            {
                                foreach (System.Collections.Generic.KeyValuePair<string, TDMS_Object_Property_Class> prop in group.Value.Properties)
                                {
                                    // Group properties are keyed as group clean name plus "." plus
                                    // property name, for example "Group1.unit". Duplicate keys are
                                    // skipped.
                                    if (!groupProperties.ContainsKey(group.Value.CleanName + "." + prop.Value.Name))
                                    {
                                        // Debug.Print is compiled only into debug builds.
                                        Debug.Print("GROUP: " + group.Value.CleanName + " - PROP: " + prop.Value.Name);
                                        groupProperties.Add(group.Value.CleanName + "." + prop.Value.Name, prop.Value);
                                    }
                                }
                            }
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                // Any exception while parsing ends Read with unhandledError, and outputs already
                // written are left partly filled.
                returnValue = false;
                errorCode = (int)TDMS_Static_class.TDMSError.unhandledError;
                errorString = "Unhandled error. " + ex.Message;
                return returnValue;
            }
            // Success needs at least one kept segment; a file whose segments all lack channels
            // ends in noSegmentFound_or_noValidChannelInSegments.
            if (segmentList.Count > 0)
            {
                returnValue = true;
            }
            else
            {
                returnValue = false;
                errorCode = (int)TDMS_Static_class.TDMSError.noSegmentFound_or_noValidChannelInSegments;
                errorString = "There are no segments with valid channels";
            }

            return returnValue;
        }



        /// <summary>
        /// Decodes one segment's raw data chunk by chunk into per-channel value and time arrays.
        /// dataInizioSegmento minus dataInizioSessione gives the starting time, in seconds, of
        /// waveform channels. timeChannel is read for channels that name a time channel and is
        /// replaced whenever a time-axis channel is decoded.
        /// </summary>
        public bool LoadSegmentData(Stream reader, TDMS_Segment_Class tdmssegment, DateTime dataInizioSegmento,DateTime dataInizioSessione, ref MemoryBasedChannel[] ChannelsYValues, ref MemoryBasedChannel[] TimeChannels, ref List<string> CurrentSegmentChannelNameList, ref double[] timeChannel, ref DateTime timeChannel_Start)
        {
            bool returnValue = false;


            Int32 dataChosenChannel = -1;
            // Both arrays are sized to the segment's channel count and filled with empty channels,
            // so every slot is non-null even when no data is decoded. Slots are filled in order
            // only for names found in channelDictionary.
            Array.Resize<MemoryBasedChannel>(ref ChannelsYValues, tdmssegment.GetChannelCount());
            Array.Resize<MemoryBasedChannel>(ref TimeChannels, tdmssegment.GetChannelCount());
            for (int i = 0; i < ChannelsYValues.Length; i++)
            {
                ChannelsYValues[i] = new MemoryBasedChannel(0);
                TimeChannels[i] = new MemoryBasedChannel(0);
            }



            // sampleSizeOfAllChannels is the bytes of one chunk of every channel: type size times
            // ArrayDimension times NumberOfValues, summed. The other total sums only type sizes
            // and is the stride of one interleaved row. For example, a 100-value 8-byte channel
            // and a 100-value 4-byte channel give 1200 and 12.
            UInt64 sampleSizeOfAllChannels = 0;
            Int32 sampleSizeOfAllChannelsDeprecated = 0;
            foreach (String channelName in tdmssegment.ChannelNameList)
            {
                TDMS_Object_Class currentchannel;
                channelDictionary.TryGetValue(channelName, out currentchannel);
                if (currentchannel != null)
                {
                    // Every channel found is listed, even one with zero size, so the list stays
                    // parallel to the dataChosenChannel indexes used below.
                    CurrentSegmentChannelNameList.Add(channelName);

                    Int32 currentterchannelSize = TDMS_Static_class.GetDataTypeSize(currentchannel.DataType);
                    // checked arithmetic throws OverflowException on huge sizes, which Read
                    // reports as unhandledError. Channels of zero size are left out of both
                    // totals.
                    UInt64 sampleSize = checked(((UInt64)currentterchannelSize) * currentchannel.ArrayDimension * currentchannel.NumberOfValues);
                    if (sampleSize > 0)
                    {
                        sampleSizeOfAllChannels = checked(sampleSizeOfAllChannels + sampleSize);
                        sampleSizeOfAllChannelsDeprecated += currentterchannelSize;
                    }
                }
            }

            // The bytes from the start of the raw data to the end of the stream, or 0 when that
            // start lies past the end.
            UInt64 availableRawData = 0;
            if ((UInt64)reader.Length > tdmssegment.RawDataAbsoluteAddress)
            {
                availableRawData = (UInt64)reader.Length - tdmssegment.RawDataAbsoluteAddress;
            }

            UInt64 nextsegmentoffset = 0;
            // An all-ones next-segment offset means the data runs to the end of the stream.
            // Otherwise its length is NextSegmentOffset minus RawDataOffset, which is 0 when that
            // difference is not positive, and it is capped at the bytes actually available.
            if (tdmssegment.NextSegmentOffset == 0xffffffffffffffff)
            {
                nextsegmentoffset = availableRawData;
            }
            else
            {
                if (tdmssegment.NextSegmentOffset > tdmssegment.RawDataOffset)
                {
                    nextsegmentoffset = tdmssegment.NextSegmentOffset - tdmssegment.RawDataOffset;
                }
                if (nextsegmentoffset > availableRawData)
                {
                    nextsegmentoffset = availableRawData;
                }
            }



            // When no channel contributes bytes, nothing is decoded and the output arrays keep
            // their empty channels.
            if (sampleSizeOfAllChannels > 0)
            {
                // Integer division drops a trailing partial chunk; for example, 2500 bytes with
                // 1200-byte chunks give 2 chunks and leave 100 bytes unread.
                UInt64 rawDataNumberOfChunk = nextsegmentoffset / sampleSizeOfAllChannels;

                double[] followingmintimeChannels = new double[] { };
                Array.Resize<double>(ref followingmintimeChannels, tdmssegment.GetChannelCount());

                double[] timeChannels_Increment = new double[] { };
                Array.Resize<double>(ref timeChannels_Increment, tdmssegment.GetChannelCount());

                double[] timeChannels_Begin = new double[] { };
                Array.Resize<double>(ref timeChannels_Begin, tdmssegment.GetChannelCount());

                double[] timeChannels_End = new double[] { };
                Array.Resize<double>(ref timeChannels_End, tdmssegment.GetChannelCount());

               dataChosenChannel = -1;
                foreach (String channelName in tdmssegment.ChannelNameList)
                {
                    TDMS_Object_Class currentchannel;
                    channelDictionary.TryGetValue(channelName, out currentchannel);
                    if (currentchannel != null)
                    {
                        dataChosenChannel += 1;
                        // A channel counts as a waveform only when both properties exist. Only
                        // wf_increment is read; the begin time comes from the segment and session
                        // dates. Other channels get an increment and begin of 0, so their computed
                        // times are all 0.
                        if (currentchannel.Properties.ContainsKey("wf_increment") && currentchannel.Properties.ContainsKey("wf_start_time"))
                        {

                            timeChannels_Increment[dataChosenChannel] = currentchannel.GetPropertyValueAsDouble("wf_increment");

                            timeChannels_Begin[dataChosenChannel] = (dataInizioSegmento - dataInizioSessione).TotalSeconds;

                        }
                        else
                        {
                            timeChannels_Increment[dataChosenChannel] = 0;
                            timeChannels_Begin[dataChosenChannel] = 0;
                        }
                        // Capacity is NumberOfValues times the chunk count. Convert.ToInt32 throws
                        // when this product exceeds the Int32 range.
                        ChannelsYValues[dataChosenChannel] = new MemoryBasedChannel(Convert.ToInt32(currentchannel.NumberOfValues * rawDataNumberOfChunk));
                        TimeChannels[dataChosenChannel] = new MemoryBasedChannel(Convert.ToInt32(currentchannel.NumberOfValues * rawDataNumberOfChunk));

                        followingmintimeChannels[dataChosenChannel] = timeChannels_Begin[dataChosenChannel];

                    }
                }

                // Every chunk repeats the same channel layout, one block per channel after the
                // other.
                for (UInt64 currentChunk = 0; currentChunk < rawDataNumberOfChunk; currentChunk++)
                {
                    Int64 intraChannelOffset = 0;
                    dataChosenChannel = -1;
                    foreach (String channelName in tdmssegment.ChannelNameList)
                    {
                        TDMS_Object_Class currentchannel;
                        channelDictionary.TryGetValue(channelName, out currentchannel);
                        if (currentchannel != null)
                        {
                            dataChosenChannel += 1;

                            // The position is the raw data start, plus one chunk size per earlier
                            // chunk, plus the offset of the channels already read in this chunk.
                            reader.Position = (Int64)(tdmssegment.RawDataAbsoluteAddress + (currentChunk * sampleSizeOfAllChannels)) + intraChannelOffset;

                            Int32 currentterchannelSize = TDMS_Static_class.GetDataTypeSize(currentchannel.DataType);
                            {
                                //numero di dati pari al rapporto tra il numero di campioni memorizzati nel segmento e il numero di campioni nel singolo p.to (N.chunks)
                                // e questo per ogni canale


                                double[] values = new double[] { };
                                Array.Resize<double>(ref values, (Int32)currentchannel.NumberOfValues);
                                double[] tvalues = new double[] { };
                                Array.Resize<double>(ref tvalues, (Int32)currentchannel.NumberOfValues);

                                // (Int32) casts the value count, so the loop and buffer sizes
                                // assume each count fits in Int32.
                                for (Int32 currentChannelSample = 0; currentChannelSample < (Int32)currentchannel.NumberOfValues; currentChannelSample++)
                                {
                                    // Without interleaving a channel's values lie next to each
                                    // other, so each read follows straight on from the previous
                                    // one.
                                    if (!tdmssegment.KTocInterleavedData)
                                    {
                                        if (currentchannel.DataType != TDMS_Static_class.tdsDataType.tdsTypeTimeStamp)
                                        {
                                            values[currentChannelSample] = TDMS_Static_class.ReadValue(currentchannel.DataType, tdmssegment.KTocBigEndian, reader);
                                        }
                                        else
                                        {
                                            // Time-stamp values are stored as seconds since the
                                            // session start, so every output array holds doubles.
                                            DateTime datime = TDMS_Static_class.ReadTimeStamp(tdmssegment.KTocBigEndian, reader);
                                            values[currentChannelSample] = (datime - dataInizioSessione).TotalSeconds;
                                        }

                                        // With no time channel named, the time is begin plus index
                                        // times increment; for example, begin 5, increment 0.01
                                        // and sample 3 give 5.03. Otherwise the sample's time is
                                        // taken from timeChannel at the same index, which throws
                                        // if that array is shorter.
                                        if (currentchannel.TimeChannelName =="")
                                        {
                                            tvalues[currentChannelSample] = timeChannels_Begin[dataChosenChannel] + currentChannelSample * timeChannels_Increment[dataChosenChannel];
                                        }
                                        else
                                        {
                                            tvalues[currentChannelSample] = timeChannel[currentChannelSample];
                                        }
                                    }
                                    else
                                    {
                                        //inserimento normale
                                        if (currentchannel.DataType != TDMS_Static_class.tdsDataType.tdsTypeTimeStamp)
                                        {
                                            values[currentChannelSample] = TDMS_Static_class.ReadValue(currentchannel.DataType, tdmssegment.KTocBigEndian, reader);
                                        }
                                        else
                                        {
                                            DateTime datime = TDMS_Static_class.ReadTimeStamp(tdmssegment.KTocBigEndian, reader);
                                            // Only in the interleaved branch: the first time stamp
                                            // of a time-stamp channel is handed back to Read
                                            // through timeChannel_Start.
                                            if (currentChannelSample == 0)
                                            {
                                                timeChannel_Start = datime;
                                            }
                                            values[currentChannelSample] = (datime - dataInizioSessione).TotalSeconds;
                                        }

                                        if (currentchannel.TimeChannelName =="")
                                        {
                                            tvalues[currentChannelSample] = timeChannels_Begin[dataChosenChannel] + currentChannelSample * timeChannels_Increment[dataChosenChannel];
                                        }
                                        else
                                        {
                                            tvalues[currentChannelSample] = timeChannel[currentChannelSample];
                                        }

                                        // Moves on by the row stride minus this channel's own
                                        // size. For example, with 12-byte rows and an 8-byte
                                        // channel it moves 4 more bytes.
                                        reader.Position += sampleSizeOfAllChannelsDeprecated - currentterchannelSize;
                                    }
                                }

                                

                                // The end time is the last time plus one increment, which becomes
                                // the begin of the next chunk. For example, begin 0, increment 0.1
                                // and 100 values give a last time of 9.9 and an end of 10.0.
                                if ((Int32)currentchannel.NumberOfValues > 0)
                                {
                                    timeChannels_End[dataChosenChannel] = tvalues[(Int32)currentchannel.NumberOfValues - 1] + timeChannels_Increment[dataChosenChannel];
                                }
                                else
                                {
                                    timeChannels_End[dataChosenChannel] = 0;
                                }
                                // Each chunk's values are appended to the channel, so chunks
                                // follow each other in order.
                                ChannelsYValues[dataChosenChannel].AddValues(values);
                                TimeChannels[dataChosenChannel].AddValues(tvalues);
                                if (!tdmssegment.KTocInterleavedData)
                                {
                                    // Without interleaving the next channel starts after this
                                    // channel's whole block. With interleaving it starts one value
                                    // further into the first row.
                                    UInt64 currentChannelChunkSize = (UInt64)currentterchannelSize * currentchannel.ArrayDimension * currentchannel.NumberOfValues;
                                    intraChannelOffset += (Int64)currentChannelChunkSize;
                                }
                                else
                                {
                                    intraChannelOffset = intraChannelOffset + currentterchannelSize;
                                }

                                // Only channels that are both time-axis and time channels replace
                                // timeChannel. Channels later in ChannelNameList, and later
                                // segments through the ref, then use these values, so a time
                                // channel listed after its users is seen only from the next chunk
                                // on.
                                if (currentchannel.Role == TDMS_Static_class.ChannelRole.TimeAxis && currentchannel.IsTimeChannel)
                                {
                                    Array.Resize<double>(ref timeChannel, values.Length);
                                    Array.Copy(values, timeChannel, values.Length);
                                }
                            }
                        }
                    }


                    ///** aggiorna gli xzero: il primo dato del nuovo chunk è dato dall'ultimo dato del precedente + il dt
                    dataChosenChannel = -1;
                    // The begin time of each channel's next chunk is set to the end time computed
                    // for this one.
                    foreach (String channelName in tdmssegment.ChannelNameList)
                    {
                        TDMS_Object_Class currentchannel;
                        channelDictionary.TryGetValue(channelName, out currentchannel);
                        if (currentchannel != null)
                        {
                            dataChosenChannel += 1;

                            timeChannels_Begin[dataChosenChannel] = timeChannels_End[dataChosenChannel];
                        }
                    }
                }
            }
            // returnValue is never changed in this method, and Read does not use it.
            return returnValue;
        }     

        /// <summary>
        /// Clears the table, then adds one row per name in channelnames that is found in
        /// channelDictionary. The row index counts only names that are found, so it matches the
        /// array slots only while every name is found. Writing a column the table lacks throws an
        /// ArgumentException.
        /// </summary>
        void FillChannelsTable(List<String> channelnames, ref MemoryBasedChannel[] ChannelsYValues, ref MemoryBasedChannel[] TimeChannels, ref System.Data.DataTable ChannelsInfo)
        {
            ChannelsInfo.Rows.Clear();
            int index = -1;
            foreach (String channelName in channelnames)
            {
                TDMS_Object_Class otherChannel;
                channelDictionary.TryGetValue(channelName, out otherChannel);           
                if (otherChannel != null)
                {
                    index += 1;
                    DataRow itemX = ChannelsInfo.NewRow();

                    
                    itemX["GUID"] = "";
                    // Both names are cut at embedded control characters by
                    // GetTdmsChannelNameFromUnwantedChars.
                    itemX["Name"] = GetTdmsChannelNameFromUnwantedChars(otherChannel.Name);
                    itemX["DisplayName"] = GetTdmsChannelNameFromUnwantedChars(otherChannel.CleanName);
                    itemX["DeviceName"] = "";
                    itemX["IDSymbolBase64"] = "";
                    String  channelunit = "";
                    TDMS_Object_Property_Class  democomunqs;
                    // The unit is looked up as "unit_string", then "unit", then "Unit", and is
                    // left empty when none of them exists.
                    if (otherChannel.Properties.TryGetValue("unit_string", out democomunqs))
                    {
                        channelunit = Convert.ToString(democomunqs.Value);
                    }
                    else
                    {
                        TDMS_Object_Property_Class  democomunqs1;
                        if (otherChannel.Properties.TryGetValue("unit", out democomunqs1))
                        {
                            channelunit = Convert.ToString(democomunqs1.Value);
                        }
                        else
                        {
                            TDMS_Object_Property_Class  democomunqs2;
                            if (otherChannel.Properties.TryGetValue("Unit", out democomunqs2))
                            {
                                channelunit = Convert.ToString(democomunqs2.Value);
                            }
                        }
                    }


                    itemX["Unit"] = channelunit;
                    itemX["Formula"] = "";
                    itemX["Segment"] = 0;
                    // For a channel with no values the row keeps Minimum as double.MaxValue and
                    // Maximum as double.MinValue.
                    double MIN = double.MaxValue;
                    double MAX = double.MinValue;
                    double[] temparray = new double[] { };
                    ChannelsYValues[index].GetValues(ref temparray);
                    for (Int32 fgggg = 0; fgggg < temparray.Length; fgggg++)
                    {
                        if (temparray[fgggg] < MIN)
                        {
                            MIN = temparray[fgggg];
                        }
                        if (temparray[fgggg] > MAX)
                        {
                            MAX = temparray[fgggg];
                        }
                    }
                    int count = ChannelsYValues[index].GetArrayLength();
                    itemX["Minimum"] = MIN;
                    itemX["Maximum"] = MAX;
                    itemX["DataRecordCount"] = count;
                    // True exactly when the channel names a time channel.
                    itemX["VariableSamplingRate"] = otherChannel.TimeChannelName != "";
                    itemX["IsNumeric"] = true;
                    itemX["G1"] = 1;
                    itemX["O1"] = 0;
                    itemX["G2"] = 0;
                    itemX["O2"] = 1;
                    itemX["G3"] = 1;
                    itemX["O3"] = 0;
                    itemX["Size"] = 8;
                    itemX["Signed"] = false;
                    itemX["IsFloat"] = true;
                    itemX["MinimumSamplingRate"] = 1;
                    itemX["MaximumSamplingRate"] = 1;
                    itemX["AverageSamplingRate"] = 1;
                    // True only for a channel with values, a nonzero type size, and not flagged as
                    // a time channel.
                    itemX["Managed"] = otherChannel.NumberOfValues > 0 && (!otherChannel.IsTimeChannel) && TDMS_Static_class.GetDataTypeSize(otherChannel.DataType) > 0;
                    // The row is added before the sampling-rate columns are overwritten below. The
                    // changes still reach the table because the row object is the same.
                    ChannelsInfo.Rows.Add(itemX);



                    double[] timeChanvals = new double[] { };
                    TimeChannels[index].GetValues(ref timeChanvals);
                    // The average step is the time span divided by (count - 1); for example, 100
                    // samples from 0 to 9.9 give 0.1, which is 10 Hz. With fewer than two samples
                    // or a span that is not positive, the step stays 1 and the rate is 1.
                    double deltaT = 1;


                    double totalTime = 0;
                    if(timeChanvals.Length >0)
                    {
                        double endTime = timeChanvals[timeChanvals.Length-1];
                        double startTime = timeChanvals[0];
                        totalTime = endTime - startTime;
                    }
                    
                    if (count > 1 && totalTime>0)
                    {
                        deltaT = totalTime / (count - 1);
                    }

                    if (deltaT == 0)
                    {
                        deltaT = 1;
                    }

                    itemX["MinimumSamplingRate"] = 1 / deltaT;
                    itemX["MaximumSamplingRate"] = 1 / deltaT;
                    itemX["AverageSamplingRate"] = 1 / deltaT;
                    // For a waveform without a time channel and with a positive increment, all
                    // three rates are 1 / increment; for example, 0.001 gives 1000.
                    if (otherChannel.TimeChannelName == "" && otherChannel.GetPropertyValueAsDouble("wf_increment") > 0)
                    {
                        itemX["MinimumSamplingRate"] = 1 / otherChannel.GetPropertyValueAsDouble("wf_increment");
                        itemX["MaximumSamplingRate"] = 1 / otherChannel.GetPropertyValueAsDouble("wf_increment");
                        itemX["AverageSamplingRate"] = 1 / otherChannel.GetPropertyValueAsDouble("wf_increment");
                    }
                    else
                    {
                        // Otherwise the highest and lowest rates come from the smallest and
                        // largest positive gaps, skipping gaps that are 0 or negative. For
                        // example, times 0, 0.1 and 0.3 give a maximum of 10, a minimum of 5 and
                        // an average of 1 / 0.15, about 6.67.
                        if (totalTime > 0)
                        {
                            double mindeltaT = double.MaxValue;
                            double maxdeltaT = double.MinValue;

                            for(int j = 1; j< timeChanvals.Length; j++)
                            {
                                double deltatJ = timeChanvals[j] - timeChanvals[j-1];
                                if (deltatJ > 0)
                                {
                                    if (deltatJ < mindeltaT)
                                    {
                                        mindeltaT = deltatJ;
                                    }

                                    if (deltatJ > maxdeltaT)
                                    {
                                        maxdeltaT = deltatJ;
                                    }
                                }
                            }

                            // A positive span means at least one gap is positive, so both limits
                            // are set here.
                            if (mindeltaT > 0)
                            {
                                itemX["MaximumSamplingRate"] = 1 / mindeltaT;
                            }


                            if (maxdeltaT > 0)
                            {
                                itemX["MinimumSamplingRate"] = 1 / maxdeltaT;
                            }
                        }

                        
                    }
                }
            }
        }

        string GetTdmsChannelNameFromUnwantedChars(String unwantedChars)
        {
            String returnValue = "";

            String allCharsOfTdmsChannelName = unwantedChars;
            foreach (char a in allCharsOfTdmsChannelName)
            {
                if (a > 31)
                {
                    returnValue += a;
                }
                else if (returnValue.Length >0)
                { 
                    break;
                }
            }

            return returnValue;
        }
    }
}

namespace ElneTix
{
    /// <summary>
    /// Stores a data type and four unsigned parameters. They are set only by the constructor and
    /// exposed through read-only properties.
    /// </summary>
    class TDMS_DataTypeDescriptor
    {
        private ElneTix.TDMS_Static_class.tdsDataType dataType;

        private UInt32 parameter1;

        private UInt32 parameter2;

        private UInt32 parameter3;

        private UInt32 parameter4;

        internal TDMS_DataTypeDescriptor(ElneTix.TDMS_Static_class.tdsDataType IN_dataType, UInt32 IN_parameter1, UInt32 IN_parameter2, UInt32 IN_parameter3, UInt32 IN_parameter4)
        {
            this.dataType = IN_dataType;
            this.parameter1 = IN_parameter1;
            this.parameter2 = IN_parameter2;
            this.parameter3 = IN_parameter3;
            this.parameter4 = IN_parameter4;
        }

        internal UInt32 Parameter1 { get { return this.parameter1; } }
        internal UInt32 Parameter2 { get { return this.parameter2; } }
        internal UInt32 Parameter3 { get { return this.parameter3; } }
        internal UInt32 Parameter4 { get { return this.parameter4; } }
        internal ElneTix.TDMS_Static_class.tdsDataType DataType { get { return this.dataType; } }
    }
}
namespace ElneTix
{
    /// <summary>
    /// A named object, such as the file root or a group, with a path, a display name and its
    /// properties. Read reads CleanName and Properties.
    /// </summary>
    public class TDMS_HighLevelObject_Class : ICloneable
    {
        string objectPath;
        string cleanName;
        Dictionary<string, TDMS_Object_Property_Class> propertyDictionary;

        /// <summary>
        /// MemberwiseClone shares the strings, which cannot change. The dictionary is then rebuilt
        /// from clones of each property, so changing the copy's properties leaves the source
        /// unchanged.
        /// </summary>
        public object Clone()
        {
            TDMS_HighLevelObject_Class t = (TDMS_HighLevelObject_Class)this.MemberwiseClone();
            t.propertyDictionary = new Dictionary<string, TDMS_Object_Property_Class>();
            // si fà la deepy copy delle proprietà del gruppo-
            foreach (KeyValuePair<string, TDMS_Object_Property_Class> propu in this.propertyDictionary)
            {
                t.propertyDictionary.Add(propu.Key, (TDMS_Object_Property_Class)propu.Value.Clone());
            }
            return t;
        }

        /// <summary>
        /// The entries are copied into a new dictionary, so later adds or removes on the caller's
        /// dictionary do not reach this object, though the property objects themselves are shared.
        /// A null dictionary throws.
        /// </summary>
        internal TDMS_HighLevelObject_Class(string IN_objectPath, string IN_cleanName, System.Collections.Generic.Dictionary<string, TDMS_Object_Property_Class> IN_property_dictionary)
        {

            this.objectPath = IN_objectPath;
            this.cleanName = IN_cleanName;
            this.propertyDictionary = new Dictionary<string, TDMS_Object_Property_Class>();
            foreach (System.Collections.Generic.KeyValuePair<string, TDMS_Object_Property_Class> item in IN_property_dictionary)
            {
                this.propertyDictionary.Add(item.Key, item.Value);
            }
        }

        internal string ObjectPath { get { return this.objectPath; } set { this.objectPath = value; } }
        public string CleanName
        {
            get
            {
                return this.cleanName;
            }
            set
            {
                this.cleanName = value;
            }
        }
        /// <summary>
        /// The setter swaps the whole dictionary, so the object then shares the assigned instance
        /// with whoever passed it.
        /// </summary>
        internal System.Collections.Generic.Dictionary<string, TDMS_Object_Property_Class> Properties { get { return this.propertyDictionary; } set { this.propertyDictionary = value; } }
    }
}
