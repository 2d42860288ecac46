using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ElneTix
{
    public static partial class TDMS_Static_class
    {
        // The kind of object a path names: "/" the file (0), "/'group'" a group (1), "/'group'/'channel'" a channel (2).
        public enum TDMSStaticConstant : uint
        {
            TDSM_OBJECT_HAS_CHANNEL_PATH = 2
        }

        public enum ChannelRole
        {
            Data,
            TimeAxis
        }

        internal static int GetDataTypeSize(tdsDataType dataType)
        {
            return Length(dataType);
        }

        internal static DateTime ReadTimeStamp(bool chgVersion, Stream reader)
        {
            return ReadRawReal64Timestamp_for_extreme_routine(chgVersion, reader);
        }
    }

    /// <summary>
    /// One object of a segment's metadata (the file, a group or a channel), read as the TDMS format lays it out: its path,
    /// its raw data index and its properties. The reader keeps one per path across segments; TDMSClass and the segment
    /// reading (TDMS_Class.cs) pass one dictionary of them.
    /// </summary>
    public class TDMS_Object_Class
    {
        private Stream stream;
        private bool bigEndian;
        private string path = "";
        private TDMS_Static_class.tdsDataType dataType = TDMS_Static_class.tdsDataType.tdsTypeVoid;
        private uint dimension;
        private ulong valueCount;
        private ulong totalSize;
        private Dictionary<string, TDMS_Object_Property_Class> properties = new Dictionary<string, TDMS_Object_Property_Class>();
        private bool isTimeChannel;
        private string timeChannelName = "";

        internal TDMS_Object_Class(Stream IN_stream, bool IN_bigEndian, int IN_version)
        {
            stream = IN_stream;
            bigEndian = IN_bigEndian;
        }

        /// <summary>
        /// Reads the object from the stream. An index of 0 keeps the previous segment's index of the same path, 0xFFFFFFFF
        /// means no raw data in this segment; properties add to those of the previous segment. newObj tells a timestamp
        /// channel (the time axis of the channels after it). A channel is kept when it has a time axis before it or a
        /// waveform increment.
        /// </summary>
        internal bool SolveObjectDataType(Dictionary<string, TDMS_Object_Class> objectList, string activeObjectName, out bool newObj)
        {
            newObj = false;
            path = TDMS_Static_class.ReadString(stream, TDMS_Static_class.ReadUInt32(stream, bigEndian));
            TDMS_Object_Class previous;
            objectList.TryGetValue(path, out previous);
            if (previous != null)
            {
                foreach (var item in previous.properties)
                {
                    properties[item.Key] = item.Value;
                }
            }

            uint indexLength = TDMS_Static_class.ReadUInt32(stream, bigEndian);
            if (indexLength == 0x69120000 || indexLength == 0x69130000)
            {
                throw new NotSupportedException("DAQmx raw data (" + path + ")");
            }
            if (indexLength == 0 && previous != null)
            {
                dataType = previous.dataType;
                dimension = previous.dimension;
                valueCount = previous.valueCount;
                totalSize = previous.totalSize;
            }
            else if (indexLength != 0 && indexLength != 0xFFFFFFFF)
            {
                dataType = (TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadUInt32(stream, bigEndian);
                dimension = TDMS_Static_class.ReadUInt32(stream, bigEndian);
                valueCount = TDMS_Static_class.ReadUInt64(stream, bigEndian);
                if (dataType == TDMS_Static_class.tdsDataType.tdsTypeString)
                {
                    totalSize = TDMS_Static_class.ReadUInt64(stream, bigEndian);
                }
            }

            uint propertyCount = TDMS_Static_class.ReadUInt32(stream, bigEndian);
            for (uint i = 0; i < propertyCount; i++)
            {
                var property = new TDMS_Object_Property_Class();
                property.Name = TDMS_Static_class.ReadString(stream, TDMS_Static_class.ReadUInt32(stream, bigEndian));
                property.P_DataType = (TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadUInt32(stream, bigEndian);
                switch (property.P_DataType)
                {
                    case TDMS_Static_class.tdsDataType.tdsTypeString:
                        property.Value = TDMS_Static_class.ReadString(stream, TDMS_Static_class.ReadUInt32(stream, bigEndian));
                        break;
                    case TDMS_Static_class.tdsDataType.tdsTypeTimeStamp:
                        property.Value = TDMS_Static_class.ReadTimeStamp(bigEndian, stream);
                        break;
                    case TDMS_Static_class.tdsDataType.tdsTypeBoolean:
                        property.Value = TDMS_Static_class.ReadUInt8(stream) != 0;
                        break;
                    default:
                        property.Value = TDMS_Static_class.ReadValue(property.P_DataType, bigEndian, stream);
                        break;
                }
                properties[property.Name] = property;
            }

            if (objType() != TDMS_Static_class.TDMSStaticConstant.TDSM_OBJECT_HAS_CHANNEL_PATH)
            {
                return true;
            }
            if (dataType == TDMS_Static_class.tdsDataType.tdsTypeTimeStamp)
            {
                newObj = true;
                return true;
            }
            return activeObjectName != "" || (GetPropertyValueAsDouble("wf_increment") > 0 && TDMS_Static_class.GetDataTypeSize(dataType) > 0);
        }

        internal TDMS_Static_class.TDMSStaticConstant objType()
        {
            // each level of the path starts with /' (a quote inside a name is doubled, a slash inside one is not counted)
            return (TDMS_Static_class.TDMSStaticConstant)(path.Replace("''", "").Split(new[] { "/'" }, StringSplitOptions.None).Length - 1);
        }

        internal string objPath() { return path; }

        // "group.channel" for a channel, the group's name for a group
        public string Name { get { return string.Join(".", PathNames()); } }

        public string CleanName { get { return PathNames().LastOrDefault() ?? path; } }

        private string[] PathNames()
        {
            return path.Split(new[] { "/'" }, StringSplitOptions.RemoveEmptyEntries).Select(n => n.Substring(0, n.Length - 1).Replace("''", "'")).ToArray();
        }

        internal Dictionary<string, TDMS_Object_Property_Class> Properties { get { return properties; } }

        internal TDMS_Static_class.tdsDataType DataType { get { return dataType; } }

        internal uint ArrayDimension { get { return dimension; } }
        internal void SetArrayDimension(uint value) { dimension = value; }

        internal ulong NumberOfValues { get { return valueCount; } }
        internal uint objDataIndexLength() { return (uint)valueCount; }
        internal void objDataIndexLengthSet(uint value) { valueCount = value; }

        internal ulong TotOBjectRawDataSize() { return totalSize; }
        internal void TotOBjectRawDataSizeSet(ulong value) { totalSize = value; }

        // a timestamp channel: the time axis of the channels read after it
        internal bool IsTimeChannel { get { return isTimeChannel; } }
        internal void SetIsTimeChannel(bool value) { isTimeChannel = value; }
        internal TDMS_Static_class.ChannelRole Role { get { return isTimeChannel ? TDMS_Static_class.ChannelRole.TimeAxis : TDMS_Static_class.ChannelRole.Data; } }

        // the path of the time channel whose timestamps this channel's values follow; empty for a waveform channel
        internal string TimeChannelName { get { return timeChannelName; } }
        internal void SetTimeChannelName(string value) { timeChannelName = value; }

        internal double GetPropertyValueAsDouble(string name)
        {
            TDMS_Object_Property_Class property;
            return properties.TryGetValue(name, out property) ? property.DoubleValue() : 0.0;
        }

        internal DateTime StartTimeValue(string name)
        {
            TDMS_Object_Property_Class property;
            return properties.TryGetValue(name, out property) && property.Value is DateTime ? (DateTime)property.Value : DateTime.MinValue;
        }
    }
}
