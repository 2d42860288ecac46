/*
 * Parses one object entry from the metadata of a TDMS segment stream, reading its path, its
 * raw-data index and its property list, and keeps the results for later queries. A caller builds
 * the object over a stream already positioned at the entry and then calls ReadMetadata.
 * ReadMetadata classifies the entry as root, group or channel by its '/' count. When the index
 * header is zero, it takes the index from the previous segment's object with the same path, and it
 * hands the property count to ReadProperties. EnsureAvailable checks each count read from the file
 * against the bytes left in a seekable stream. Afterwards the getters and GetProperty helpers
 * expose the parsed values, and Clone gives a copy with its own property dictionary.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using AtjoW5eD8DNP2NYQhLkA;




namespace ElneTix
{
    /// <summary>
    /// One parsed metadata entry: its identity (path, name, type), its raw-data index description
    /// and its properties, plus caller-set flags that ReadMetadata never touches.
    /// </summary>
    internal class TdmsSegmentObject : ICloneable
    {

        public object Clone()
        {
            // MemberwiseClone copies field references, so the copy shares the stream and the
            // scaler and raw-width lists with the original. Only the property dictionary is
            // rebuilt below.
            TdmsSegmentObject copy = (TdmsSegmentObject)MemberwiseClone();
            copy._properties = new Dictionary<string, TDMS_Object_Property_Class>();
            foreach (KeyValuePair<string, TDMS_Object_Property_Class> p in this._properties)
            {
                // Each property value is cloned, so editing a copy's properties leaves the
                // original's entries unchanged.
                copy._properties.Add(p.Key, (TDMS_Object_Property_Class)p.Value.Clone());
            }

            return copy;
        }

        /// <param name="stream">file</param>
        /// <param name="bigEndian"></param>
        /// <param name="version"></param>
        internal TdmsSegmentObject(Stream stream, bool bigEndian, int version) : base()
        {
            uWOBdBeQcmAd2HKXEyDN.aOb82feQ4dVDFsbe9xtq.gI5ev33xcaa();
            // Nothing is read here. The stream is only stored, and its position advances later as
            // ReadMetadata consumes the entry.
            _stream = stream;
            _bigEndian = bigEndian;
            _version = version;
            // Every parsed field starts empty or void, so an object whose ReadMetadata stops early
            // still returns these defaults from its getters.
            _objectType = TDMS_Static_class.TDMSObjectType.objectisInvalid;
            _objectPath = "";
            _objectName = "";
            _rawDataIndexLength = 0u;
            _dataType = TDMS_Static_class.tdsDataType.tdsTypeVoid;
            _dimension = 0u;
            _valueCount = 0uL;
            _totalSize = 0uL;
            _daqmxDataType = TDMS_Static_class.tdsDataType.tdsTypeVoid;
            _scalerCount = 0u;
            _scalers = new List<WrPOfoeDAG7efkkMIHI1.DaqmxScaler>();
            _rawDataWidthCount = 0u;
            _rawDataWidths = new List<uint>();
            _properties = new Dictionary<string, TDMS_Object_Property_Class>();
            _isSpecialGroup = false;
            _channelName = "";
        }

        // Properties
        private Stream _stream;
        /// <summary>
        /// Passed to every multi-byte read; it also decides the field order of timestamp properties
        /// in ReadProperties.
        /// </summary>
        private bool _bigEndian;
        /// <summary>
        /// Used only in ReadMetadata, where a value above 4712 lets a "name" property replace the
        /// path read from the file.
        /// </summary>
        private int _version;
        private TDMS_Static_class.TDMSObjectType _objectType;
        /// <summary>
        /// Path exactly as read, for example "/'G'/'C'". It is also the key looked up in
        /// previousObjects, so it must match the earlier segment's text.
        /// </summary>
        private string _objectPath;
        /// <summary>
        /// Display form of the path with the '/' separators and the single-quote quoting removed.
        /// </summary>
        private string _objectName;

        /// <summary>
        /// 对象名
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        internal string ObjectName()
        {
            return _objectName;
        }

        /// <summary>
        /// 对象完整路径
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        internal string ObjectPath()
        {
            return _objectPath;
        }

        /// <summary>
        /// 对象类型
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        internal TDMS_Static_class.TDMSObjectType ObjectType()
        {
            return _objectType;
        }

        /// <summary>
        /// Holds the index header word. After a zero header it takes the previous object's value
        /// instead, so a later segment that inherits from this one sees a real header rather than
        /// zero.
        /// </summary>
        private uint _rawDataIndexLength;
        internal uint RawDataIndexLength()
        {
            return _rawDataIndexLength;
        }

        private TDMS_Static_class.tdsDataType _dataType;
        internal TDMS_Static_class.tdsDataType DataType()
        {
            return _dataType;
        }

        private uint _dimension;
        internal uint Dimension()
        {
            return _dimension;
        }

        internal void SetDimension(uint value)
        {
            _dimension = value;
        }

        private UInt64 _valueCount;
        internal UInt64 ValueCount()
        {
            return _valueCount;
        }

        internal void SetValueCount(UInt64 value)
        {
            _valueCount = value;
        }

        /// <summary>
        /// Filled from the file only for string-typed channels; inherited otherwise or left at
        /// zero.
        /// </summary>
        private UInt64 _totalSize;
        internal UInt64 TotalSize()
        {
            return _totalSize;
        }

        internal void SetTotalSize(UInt64 value)
        {
            _totalSize = value;
        }

        private TDMS_Static_class.tdsDataType _daqmxDataType;
        internal TDMS_Static_class.tdsDataType DaqmxDataType()
        {
            return _daqmxDataType;
        }

        private uint _scalerCount;
        internal uint ScalerCount()
        {
            return _scalerCount;
        }

        /// <summary>
        /// Filled in file order, one scaler per 20-byte record, in the two DAQmx index branches, or
        /// copied from the previous object.
        /// </summary>
        private List<WrPOfoeDAG7efkkMIHI1.DaqmxScaler> _scalers;
        internal List<WrPOfoeDAG7efkkMIHI1.DaqmxScaler> Scalers()
        {
            return _scalers;
        }

        private uint _rawDataWidthCount;
        internal uint RawDataWidthCount()
        {
            return _rawDataWidthCount;
        }

        internal void SetRawDataWidthCount(uint v)
        {
            _rawDataWidthCount = v;
        }

        private List<UInt32> _rawDataWidths;
        internal List<UInt32> RawDataWidths()
        {
            return _rawDataWidths;
        }

        /// <summary>
        /// Stores the given list reference itself, so later changes to the caller's list show up
        /// here.
        /// </summary>
        internal void SetRawDataWidths(List<UInt32> v)
        {
            _rawDataWidths = v;
        }

        private Dictionary<string, TDMS_Object_Property_Class> _properties;
        internal Dictionary<string, TDMS_Object_Property_Class> Properties()
        {
            return _properties;
        }

        /// <summary>
        /// Only SetSpecialGroup changes this flag; parsing leaves it false.
        /// </summary>
        private bool _isSpecialGroup;
        internal bool IsSpecialGroup()
        {
            return _isSpecialGroup;
        }

        internal void SetSpecialGroup(bool v)
        {
            _isSpecialGroup = v;
        }

        private string _channelName;
        internal string ChannelName()
        {
            return _channelName;
        }

        internal void SetChannelName(string v)
        {
            _channelName = v;
        }


        // Methods

        /// <param name="previousObjects"></param>
        /// <param name="activeObjectName">Object Name</param>
        /// <param name="hasSpecialRule"></param>
        /// <returns></returns>
        internal bool ReadMetadata(Dictionary<string, TdmsSegmentObject> previousObjects, string activeObjectName, out bool hasSpecialRule)
        {
            // The method returns false for an unsupported path, a read failure or a renamed
            // channel path without a channel part.
            bool reVal = false;
            hasSpecialRule = false;

            uint stringLength = default;

            try
            {
                // The path length is checked against the remaining bytes before ReadString runs,
                // so an oversized count throws InvalidDataException, which the catch below turns
                // into a false result.
                stringLength = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                EnsureAvailable(stringLength, 1uL);
                _objectPath = TDMS_Static_class.ReadString(_stream, stringLength);
                if (_objectPath == "/")
                {
                    // The root path is exactly "/". It is tested first because it also contains
                    // one '/' and would otherwise fall into the group branch.
                    _objectType = TDMS_Static_class.TDMSObjectType.tdmsRootObject;
                    _objectName = _objectPath;
                }
                else if (_objectPath.Count(x => x == '/') == 1)
                {
                    // Group
                    _objectType = TDMS_Static_class.TDMSObjectType.tdmsGroupObject;
                    // Example: "/'It''s'" loses the slash to give "'It''s'". The doubled quote is
                    // parked as a placeholder, the remaining quotes are stripped, and the
                    // placeholder is restored, giving "It's".
                    _objectName = _objectPath.Replace("/", "");
                    _objectName = _objectName.Replace("''", "<_apostrophe_>");
                    _objectName = _objectName.Replace("'", "");
                    _objectName = _objectName.Replace("<_apostrophe_>", "'");
                }
                else if (_objectPath.Count(x => x == '/') == 2)
                {
                    // Channel
                    _objectType = TDMS_Static_class.TDMSObjectType.tdmsChannelObject;
                    // Example: "/'G'/'C'" splits into "", "'G'" and "'C'". These join to
                    // "'G'.'C'", and unquoting then gives "G.C".
                    string[] sP = _objectPath.Split('/');
                    _objectName = sP[1] + "." + sP[2];
                    _objectName = _objectName.Replace("''", "<_apostrophe_>");
                    _objectName = _objectName.Replace("'", "");
                    _objectName = _objectName.Replace("<_apostrophe_>", "'");
                }
                else
                {
                    // A path with no '/' or with more than two is rejected here, before the index
                    // is read. The stream is left just past the path.
                    return reVal;
                }
                // Get previous metadata information
                TdmsSegmentObject preElm = null;
                // A null previousObjects is allowed; preElm then stays null and a zero header
                // inherits nothing.
                if (previousObjects != null)
                {
                    previousObjects.TryGetValue(_objectPath, out preElm);
                }

                // This header word selects how the rest of the index is laid out.
                _rawDataIndexLength = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);

                uint rawdatasize = default;
                switch (_rawDataIndexLength)
                {
                    case 0x00000000u:
                        {
                            // same index as in the previous segment
                            if (preElm != null)
                            {
                                // The previous object's values are taken over in full. This
                                // includes its nonzero header word, so the inheritance carries
                                // through later segments.
                                _rawDataIndexLength = preElm.RawDataIndexLength();
                                _dataType = preElm.DataType();
                                _dimension = preElm.Dimension();
                                _valueCount = preElm.ValueCount();
                                _totalSize = preElm.TotalSize();
                                _daqmxDataType = preElm.DaqmxDataType();
                                _scalerCount = preElm.ScalerCount();

                                if (preElm.Scalers().Count > 0)
                                {
                                    // Scalers and widths are copied into this object's own lists,
                                    // so the two objects do not share list instances.
                                    _scalers.AddRange(preElm.Scalers().ToArray());
                                }

                                _rawDataWidthCount = preElm.RawDataWidthCount();
                                if (preElm.RawDataWidths().Count > 0)
                                {
                                    _rawDataWidths.AddRange(preElm.RawDataWidths().ToArray());
                                }

                                foreach (KeyValuePair<string, TDMS_Object_Property_Class> eL in preElm.Properties())
                                {
                                    // The property instances themselves are shared with the
                                    // previous object, not cloned. On a first ReadMetadata call
                                    // the dictionary is still empty here, so Add meets no
                                    // duplicate keys.
                                    _properties.Add(eL.Key, eL.Value);
                                }
                            }
                            rawdatasize = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            // Properties are read after the inherited ones are added, so a
                            // property written in this segment replaces an inherited one of the
                            // same name.
                            ReadProperties(rawdatasize);
                            break;
                        }

                    case 0x69120000u:
                        {
                            // with raw data
                            _daqmxDataType = (TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadInt32(_stream, _bigEndian);
                            _dimension = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            _valueCount = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);

                            _scalerCount = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            // Each scaler record takes 20 bytes, one Int32 plus four UInt32 read
                            // in the loop below. For example, with 50 bytes left, a count of 3
                            // throws.
                            EnsureAvailable(_scalerCount, 20uL);
                            for (int vIndexLength = 0; vIndexLength < _scalerCount; vIndexLength++)
                            {
                                // C# evaluates constructor arguments left to right, so the five
                                // reads happen in file order.
                                WrPOfoeDAG7efkkMIHI1.DaqmxScaler element = new WrPOfoeDAG7efkkMIHI1.DaqmxScaler((TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian));
                                _scalers.Add(element);
                            }

                            _rawDataWidthCount = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            // Each raw data width is one UInt32, hence 4 bytes per entry in the
                            // check.
                            EnsureAvailable(_rawDataWidthCount, 4uL);
                            for (int raw = 0; raw < _rawDataWidthCount; raw++)
                                _rawDataWidths.Add(TDMS_Static_class.ReadUInt32(_stream, _bigEndian));

                            rawdatasize = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            ReadProperties(rawdatasize);
                            break;
                        }

                    // This branch parses exactly like the 0x69120000 branch above.
                    case 0x69130000u:
                        {
                            // with raw data
                            _daqmxDataType = (TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadInt32(_stream, _bigEndian);
                            _dimension = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            _valueCount = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);

                            _scalerCount = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            EnsureAvailable(_scalerCount, 20uL);
                            for (int vIndexLength = 0; vIndexLength < _scalerCount; vIndexLength++)
                            {
                                WrPOfoeDAG7efkkMIHI1.DaqmxScaler element = new WrPOfoeDAG7efkkMIHI1.DaqmxScaler((TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian), TDMS_Static_class.ReadUInt32(_stream, _bigEndian));
                                _scalers.Add(element);
                            }

                            _rawDataWidthCount = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            EnsureAvailable(_rawDataWidthCount, 4uL);
                            for (int raw = 0; raw < _rawDataWidthCount; raw++)
                                _rawDataWidths.Add(TDMS_Static_class.ReadUInt32(_stream, _bigEndian));

                            rawdatasize = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            ReadProperties(rawdatasize);
                            break;
                        }

                    case 0xFFFFFFFFu:
                        {
                            // no raw data
                            rawdatasize = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            ReadProperties(rawdatasize);
                            break;
                        }

                    default:
                        {
                            // Any other header value is taken as a plain index. The header stays
                            // stored as read, and a data type, dimension and value count follow.
                            _dataType = (TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadInt32(_stream, _bigEndian);
                            _dimension = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            _valueCount = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);

                            if (_dataType == TDMS_Static_class.tdsDataType.tdsTypeString)
                            {
                                // A total byte size follows only for string data, because string
                                // values have no fixed width.
                                _totalSize = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);
                            }

                            rawdatasize = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            ReadProperties(rawdatasize);
                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                // Any exception from the reads, including EnsureAvailable, is logged and turned
                // into false. The stream is left wherever the failing read stopped.
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
                return reVal;
            }

            // Get name from property " name="
            if (_version > 4712 && _properties.ContainsKey("name"))
            {
                // The rename applies only when the version is above 4712, a "name" property
                // exists, and its string form differs from the path read earlier.
                TDMS_Object_Property_Class vDef;
                _properties.TryGetValue("name", out vDef);

                if (Convert.ToString(vDef.Value) != _objectPath)
                {
                    // Exists.
                    if ((int)_objectType == (int)TDMS_Static_class.TDMSObjectType.tdmsRootObject)
                    {
                        // The root takes the property value as both path and name, with no
                        // unquoting.
                        _objectPath = Convert.ToString(vDef.Value);
                        _objectName = Convert.ToString(vDef.Value);
                    }
                    else if (_objectType == TDMS_Static_class.TDMSObjectType.tdmsGroupObject)
                    {
                        _objectPath = Convert.ToString(vDef.Value);
                        // The group name is rebuilt with the same slash removal and quote handling
                        // as the path branch above.
                        _objectName = _objectPath.Replace("/", "");
                        _objectName = _objectName.Replace("''", "<_apostrophe_>");
                        _objectName = _objectName.Replace("'", "");
                        _objectName = _objectName.Replace("<_apostrophe_>", "'");
                    }
                    else if (_objectType == TDMS_Static_class.TDMSObjectType.tdmsChannelObject)
                    {
                        _objectPath = Convert.ToString(vDef.Value);
                        string[] sP = _objectPath.Split('/');
                        // Unlike the path branch above, a renamed channel keeps only the channel
                        // part, with no group prefix. If the new path has fewer than two '/'
                        // characters, there is no channel part and false is returned.
                        if (sP.Length < 3)
                        {
                            return reVal;
                        }
                        _objectName = sP[2];
                        _objectName = _objectName.Replace("''", "<_apostrophe_>");
                        _objectName = _objectName.Replace("'", "");
                        _objectName = _objectName.Replace("<_apostrophe_>", "'");
                    }
                }
            }




            // Skip Root Information and group
            if (_objectType != TDMS_Static_class.TDMSObjectType.tdmsChannelObject)
            {
                // Root and group entries are always accepted. A channel with timestamp data is
                // accepted and flags hasSpecialRule. Any other channel is accepted when
                // activeObjectName differs from "" (null also counts as different), or else when
                // wf_increment converts to a value above zero and Length reports a nonzero size
                // for _dataType.
                reVal = true;
            }
            else
            {
                // Skip channel and no target
                if ((int)_dataType == (int)TDMS_Static_class.tdsDataType.tdsTypeTimeStamp)
                {
                    // Special Channel , It's time

                    hasSpecialRule = true;

                    reVal = true;
                }
                else
                {
                    // Read file
                    reVal = ((activeObjectName != "") || (GetPropertyDouble("wf_increment") > 0.0d && TDMS_Static_class.Length(_dataType) > 0));
                }
            }

            return reVal;
        }




        /// <summary>
        /// Only a lower bound is checked: count units of unitSize must fit in the bytes after the
        /// current position. The comparison divides the remaining bytes rather than multiplying the
        /// count, so large counts cannot overflow ulong.
        /// </summary>
        private void EnsureAvailable(ulong count, ulong unitSize)
        {
            // Without seeking the length is unknown, so no check is made and an oversized count
            // simply fails inside the reads.
            if (!_stream.CanSeek)
            {
                return;
            }

            // Math.Max keeps the remainder at zero if the position has passed the end, so any
            // nonzero count then throws.
            long remaining = Math.Max(0L, _stream.Length - _stream.Position);
            if (count > (ulong)remaining / unitSize)
            {
                throw new InvalidDataException("Length or count exceeds the remaining file data.");
            }
        }

        private void ReadProperties(uint propertyCount)
        {
            // Each property needs at least 8 bytes, a 4-byte name length and a 4-byte type id,
            // before its value.
            EnsureAvailable(propertyCount, 8uL);
            for (int i = 0; i < propertyCount; i++)
            {
                var v = new TDMS_Object_Property_Class();
                uint pnameLength = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                EnsureAvailable(pnameLength, 1uL);
                v.Name = TDMS_Static_class.ReadString(_stream, pnameLength);
                // The type id read here decides how many value bytes the switch below consumes.
                v.SetDataType((TDMS_Static_class.tdsDataType)TDMS_Static_class.ReadInt32(_stream, _bigEndian)); // TypeID

                uint lengthstring;
                double timestampFraction, timestampSecond;
                DateTime dt;

                // A type id with no matching case reads no value bytes, and the property is stored
                // with whatever Value a new instance holds.
                switch (v.GetDataType())
                {
                    case TDMS_Static_class.tdsDataType.tdsTypeI8:
                        {
                            v.Value = TDMS_Static_class.ReadInt8(_stream);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeI16:
                        {
                            v.Value = TDMS_Static_class.ReadInt16(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeI32:
                        {
                            v.Value = TDMS_Static_class.ReadInt32(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeI64:
                        {
                            v.Value = TDMS_Static_class.ReadInt64(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeU8:
                        {
                            v.Value = TDMS_Static_class.ReadUInt8(_stream);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeU16:
                        {
                            v.Value = TDMS_Static_class.ReadUInt16(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeU32:
                        {
                            v.Value = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeU64:
                        {
                            v.Value = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeSingleFloat:
                        {
                            v.Value = TDMS_Static_class.ReadRealSingle32(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeDoubleFloat:
                        {
                            v.Value = TDMS_Static_class.ReadRealDouble64(_stream, _bigEndian);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeString:
                        {
                            lengthstring = TDMS_Static_class.ReadUInt32(_stream, _bigEndian);
                            EnsureAvailable(lengthstring, 1uL);
                            v.Value = TDMS_Static_class.ReadString(_stream, lengthstring);
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeBoolean:
                        {
                            // Only a byte of exactly 1 gives true; 0, 2 or any other value gives
                            // false.
                            v.Value = TDMS_Static_class.ReadUInt8(_stream) == 1;
                            break;
                        }

                    case TDMS_Static_class.tdsDataType.tdsTypeTimeStamp:
                        {
                            // 时间戳  1904-1-1 0时0分0秒  以1秒为单位的小数部分量 因此是 小数部分分子  小数部分分母

                            if (!_bigEndian)
                            {
                                // In little-endian files the fraction comes before the seconds;
                                // big-endian files store the seconds first.
                                timestampFraction = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);
                                timestampSecond = TDMS_Static_class.ReadInt64(_stream, _bigEndian);
                            }
                            else
                            {
                                timestampSecond = TDMS_Static_class.ReadInt64(_stream, _bigEndian);
                                timestampFraction = TDMS_Static_class.ReadUInt64(_stream, _bigEndian);
                            }

                            // The fraction is scaled by TwoPowerMinus64 before it is added to the
                            // seconds. The result has the Unspecified DateTime kind, and
                            // AddSeconds throws for values outside the DateTime range.
                            timestampSecond += timestampFraction * TDMS_Static_class.TwoPowerMinus64;
                            dt = new DateTime(1904, 1, 1, 0, 0, 0).AddSeconds(timestampSecond);
                            v.Value = dt;
                            break;
                        }
                }

                // A repeated name, within this segment or from inherited properties, is replaced
                // by the latest one read.
                if (_properties.ContainsKey(v.Name))
                {
                    _properties[v.Name] = v;
                }
                else
                {
                    _properties.Add(v.Name, v);
                }
            }

        }

        public double GetPropertyDouble(string name)
        {
            TDMS_Object_Property_Class Vdef;

            if (!_properties.TryGetValue(name, out Vdef))
            {
                return 0.0d;
            }

            try
            {
                return Convert.ToDouble(Vdef.Value);
            }
            catch 
            {
                return 0.0d;
            }
        }

        /// <summary>
        /// Returns a double that holds an Int32. Convert.ToInt32 rounds halves to even, so 2.5
        /// gives 2. Missing, unconvertible or out-of-range values give 0.
        /// </summary>
        public double GetPropertyInteger(string name)
        {
            TDMS_Object_Property_Class Vdef;

            if (!_properties.TryGetValue(name, out Vdef))
            {
                return 0.0d;
            }

            int vIntf;

            try
            {
                vIntf = Convert.ToInt32(Vdef.Value);
            }
            catch 
            {
                vIntf = 0;
            }

            return vIntf;
        }

        /// <summary>
        /// Returns DateTime.MinValue both when the property is missing and when its value cannot be
        /// converted, so callers cannot tell these cases apart from a real MinValue.
        /// </summary>
        public DateTime GetPropertyDateTime(string name)
        {
            TDMS_Object_Property_Class Vdef;

            if (!_properties.TryGetValue(name, out Vdef))
            {
                return DateTime.MinValue;
            }

            try
            {
                return Convert.ToDateTime(Vdef.Value);
            }

            catch 
            {
                return DateTime.MinValue;
            }
        }
    }

}
