/*
 * Reads and writes binary CAN logs made of "LOBJ" objects, some packed into optionally
 * deflate-compressed LOG_CONTAINER objects. On the read side, open checks the "LOGG" header and
 * unpacks every container's payload into one temp file, which is then memory-mapped. enumObjects,
 * enumCANFrames and getStatistics all walk that file through the shared _mmfStream, so their
 * enumerations must not be interleaved. On the write side, addAppText and addCANFrame timestamp
 * each object and append it to a FileBlock temp buffer. A full block is flushed in the background
 * as one container into a temp output file. save writes the last block, fills in the header at
 * offset 0 and moves the temp file to the target path.
 */
using bravelia.Comm;
using bravelia.Comm.CAN;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.IO.MemoryMappedFiles;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace bravelia.BLF
{
    public sealed class BLFFile : IDisposable
    {
        #region Private

        internal static readonly byte[] ZLIB_HEADER = new byte[] { 0x00, 0x3d, 0x32, 0x71 };
        /// <summary>
        /// Each object header's first four signature bytes are compared with these bytes one by one
        /// in pinReadStruct.
        /// </summary>
        internal static readonly byte[] OBJ_SIGNATURE = Encoding.ASCII.GetBytes("LOBJ");

        /// <summary>
        /// Mapping of the extraction temp file; it is created at the end of extractObjects and
        /// released in Dispose.
        /// </summary>
        private MemoryMappedFile _mmf;
        /// <summary>
        /// During extraction this is a write stream on the temp file; afterwards it is the mapped
        /// read stream that enumObjects repositions for each object.
        /// </summary>
        private Stream _mmfStream;
        /// <summary>
        /// Temp file holding the concatenated container payloads; a non-empty value is what makes
        /// Dispose close the mapping and delete the file.
        /// </summary>
        private string _tempFilenamelLog;
        /// <summary>
        /// Incremented once per added object inside toObjectTime; the add methods stop accepting
        /// objects once it reaches UInt32.MaxValue.
        /// </summary>
        private uint _objCount;
        private readonly ObjectFlagsType _objFlags;
        private bool _recording;
        /// <summary>
        /// _startTime is the elapsed time of the first recorded object, and every timestamp is
        /// relative to it. _currentTime is the elapsed time of the latest object and is used by
        /// save to derive the header's end time.
        /// </summary>
        private TimeSpan _startTime, _currentTime;
        /// <summary>
        /// Ordered blocks waiting to be written; only the last one still accepts data.
        /// </summary>
        private readonly IList<FileBlock> _fileBlockList;
        private string _tempFilenameOutput;
        /// <summary>
        /// Temp output file; the first Header.HEADER_SIZE bytes are skipped on creation and filled
        /// by save.
        /// </summary>
        private Stream _outStream;

        #endregion

        #region Constructor

        /// <summary>
        /// Used only by open: _fileBlockList stays null and _recording stays false, so a loaded
        /// file refuses addAppText and addCANFrame.
        /// </summary>
        private BLFFile(Header header)
        {
            _startTime = TimeSpan.Zero;
            Header = header; //set explicitly! empty in for fields in other constructor
        }

        /// <summary>
        /// Starts an empty recording; the header, block list and output file are built up by the
        /// add methods and finished by save.
        /// </summary>
        public BLFFile(bool compressed = true,
                            ObjectFlagsType objectFlags = ObjectFlagsType.TimeOneNans,
                            AppId appId = AppId.Unknown, byte appMajor = 0, byte appMinor = 0,
                            byte appBuild = 0)
        {
            _startTime = TimeSpan.Zero;
            _objFlags = objectFlags;
            Header = new Header(compressed, appId, appMajor, appMinor, appBuild);
            _fileBlockList = new List<FileBlock>();
            _recording = true;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Shared by enumCANFrames as the enumObjects filter; validCANFrame handles exactly these
        /// four types and throws for any other type.
        /// </summary>
        public static readonly ObjectType[] CAN_DATA_FRAMES = new[]
        {
            ObjectType.CAN_MESSAGE,
            ObjectType.CAN_MESSAGE2,
            ObjectType.CAN_FD_MESSAGE,
            ObjectType.CAN_FD_MESSAGE_64
        };

        /// <summary>
        /// Set only by open, and null when open is given a stream without a path.
        /// </summary>
        public string SourceFile { get; private set; }

        public Header Header { get; private set; }
        public uint ObjectCount => _objCount;

        #endregion

        #region Public

        /// <summary>
        /// The file stream is disposed on return, which works because open copies all container
        /// payloads into its own temp file before returning.
        /// </summary>
        public static BLFFile open(string path)
        {
            using var fsSource = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read);
            return open(fsSource, path);
        }

        public static BLFFile open(Stream stream, string path = null)
        {
            // header
            var headerData = new byte[Header.HEADER_SIZE];
            stream.Read(headerData, 0, headerData.Length);
            headerData.convertToReference(out Header header);

            // A declared header size smaller than the fixed struct size is rejected.
            if (header.HeaderSize < headerData.Length)
                throw new Exception($"header size {header.HeaderSize} not supported (too small)");

            var signature = Encoding.ASCII.GetString(header.Signature);
            if (signature != "LOGG")
                throw new Exception($"unexpected header signature {signature} (should be LOGG)");

            var blfFile = new BLFFile(header) { SourceFile = path };

            // Object parsing starts right after the HEADER_SIZE bytes read above.
            blfFile.extractObjects(stream);

            return blfFile;
        }

        public bool addAppText(string text, uint source = 0)
        {
            // Refuses text after save or on a loaded file, when the counter is full, and for null
            // or empty strings.
            if (!_recording || _objCount == UInt32.MaxValue || string.IsNullOrEmpty(text)) return false;

            // The lock serialises object counting, timestamping and block appends between callers
            // on different threads.
            lock (this)
            {
                var textData = Encoding.UTF8.GetBytes(text);
                // The text is stamped with the current TimeBase elapsed time rather than a
                // caller-supplied time, so it is placed among the frames by arrival.
                var appText = new AppText(_objFlags,
                                          toObjectTime(TimeBase.Elapsed),
                                          source,
                                          textData.Length);

                addBlockData(appText, appText.convertToByte(textData));
                return true;
            }
        }

        /// <summary>
        /// The channel defaults to 1 and is stored unchanged in the object.
        /// </summary>
        public bool addCANFrame(CANFrame frame, ushort channel = 1)
        {
            if (!_recording || _objCount == UInt32.MaxValue) return false;

            lock (this)
            {
                var objTime = toObjectTime(frame.Elapsed);
                byte[] data;
                LObj obj;

                // Any non-zero frame type, such as EDL or BRS, is stored as a CAN FD message; a
                // plain frame becomes a classic CAN message.
                if (frame.Type > 0)
                {
                    obj = new CANFDMessage(_objFlags, objTime, channel, frame);
                    data = ((CANFDMessage)obj).convertToByte();
                }
                else
                {
                    obj = new CANMessage(_objFlags, objTime, channel, frame);
                    data = ((CANMessage)obj).convertToByte();
                }

                addBlockData(obj, data);
                return true;
            }
        }

        /// <summary>
        /// Calling save ends recording for good. With no objects added it returns without creating
        /// the target file.
        /// </summary>
        public void save(string path)
        {
            _recording = false; // stop recording
            if (_fileBlockList.Count == 0) return;

            try
            {
                // finish writing in background?
                if (_fileBlockList.Count > 1)
                {
                    while (!_fileBlockList[_fileBlockList.Count - 2].IsCompletedWriting) Thread.Sleep(1);
                }

                // finalize last block        
                _fileBlockList.Last().writeOutput(_outStream);

                // complete header
                var diffTime = DateTime.Now - TimeBase.Elapsed.Subtract(_currentTime);
                var measTime = _currentTime - _startTime;
                Header.End.fromDateTime(diffTime);
                Header.Start.fromDateTime(diffTime.Subtract(measTime));
                Header.ObjectCount = _objCount;
                Header.FileSize = (ulong)_outStream.Length;

                // Each block reports the byte count it read before compressing, and those counts
                // are summed here.
                foreach (var container in _fileBlockList)
                    Header.UncompressedFileSize += container.UncompressedSize;

                var headerData = Header.convertToByte();

                // write header
                _outStream.Position = 0;
                _outStream.Write(headerData, 0, headerData.Length);

                _outStream.Dispose();

                // Any existing file at the target path is replaced.
                File.Delete(path);
                File.Move(_tempFilenameOutput, path);
            }
            finally
            {
                // Runs even if writing fails, so the blocks' temp files are cleaned up.
                freeRecords();
            }
        }

        /// <summary>
        /// A negative channel or an id of UInt32.MaxValue means no filtering on that field. Objects
        /// that validCANFrame rejects are skipped.
        /// </summary>
        public IEnumerable<CANFrame> enumCANFrames(int channel = -1, uint id = UInt32.MaxValue)
        {
            foreach (var obj in enumObjects(CAN_DATA_FRAMES))
            {
                if (!validCANFrame(obj, channel, id)) continue;

                switch (obj.Type)
                {
                    case ObjectType.CAN_MESSAGE:
                    case ObjectType.CAN_MESSAGE2:
                        {
                            var msg = (CANMessage)obj;
                            // The payload is trimmed to the DLC byte count of the fixed data
                            // array.
                            var data = new byte[msg.Dlc];
                            Buffer.BlockCopy(msg.Data, 0, data, 0, msg.Dlc);
                            var channelName = msg.Channel.ToString();
                            yield return new CANFrame(ref channelName, msg.Id, data, msg.Flags == CANFlags.TX);
                            break;
                        }
                    case ObjectType.CAN_FD_MESSAGE:
                        {
                            var msg = (CANFDMessage)obj;
                            var data = new byte[msg.ValidDataBytes];
                            Buffer.BlockCopy(msg.Data, 0, data, 0, msg.ValidDataBytes);
                            var channelName = msg.Channel.ToString();
                            var type = FrameType.None;
                            // The FD flags are translated into the frame's EDL and BRS bits, and
                            // each flag is tested separately.
                            if ((msg.FdFlags & EDLFlags.EDL) > 0) type |= FrameType.EDL;
                            if ((msg.FdFlags & EDLFlags.BRS) > 0) type |= FrameType.BRS;
                            yield return new CANFrame(ref channelName, msg.Id, data, msg.Flags == CANFlags.TX, type);
                            break;
                        }
                    case ObjectType.CAN_FD_MESSAGE_64:
                        {
                            // CAN_FD_MESSAGE_64 arrives from enumObjects as a CANFDManaged
                            // wrapper, whose Data is used as is. A non-zero Dir marks a
                            // transmitted frame.
                            var msg = (CANFDManaged)obj;
                            var channelName = msg.Channel.ToString();
                            var type = FrameType.None;
                            if ((msg.FdFlags & BLF.EDLFlags.EDL) > 0) type |= FrameType.EDL;
                            if ((msg.FdFlags & BLF.EDLFlags.BRS) > 0) type |= FrameType.BRS;
                            yield return new CANFrame(
                                ref channelName, msg.Id, msg.Data, msg.Dir > 0, type);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Requires a file loaded through open; _mmfStream is only set there. Yielded objects come
        /// straight from the shared stream, so one enumeration must be finished or dropped before
        /// another starts.
        /// </summary>
        public IEnumerable<LObj> enumObjects(IList<ObjectType> filter = null)
        {
            _mmfStream.Position = 0;
            long position = 0;
            while (position < _mmfStream.Length)
            {
                // The position is reset on each pass because managed wrappers such as
                // AppTextManaged read trailing data and move the stream.
                _mmfStream.Position = position;
                var baseObj = pinReadStruct<LObj>(_mmfStream, true);
                // A size below the base header, or one that runs past the end of the stream, is
                // rejected before the position is advanced.
                if (baseObj.ObjectSize < LObj.BASE_OBJ_SIZE || position + baseObj.ObjectSize > _mmfStream.Length)
                    throw new Exception($"invalid object size {baseObj.ObjectSize} at position {position}");
                // The next object's offset is computed before the filter check, so skipped objects
                // cost only a header read.
                position += (baseObj.ObjectSize + baseObj.getPadding());

                if (filter != null && !filter.Contains(baseObj.Type)) continue;

                // Rewinds over the base header so each case reads its full struct from the object
                // start.
                _mmfStream.Position -= LObj.BASE_OBJ_SIZE;
                switch (baseObj.Type)
                {
                    #region CAN


                    case ObjectType.CAN_MESSAGE:
                        yield return pinReadStruct<CANMessage>(_mmfStream);
                        continue;
                    case ObjectType.CAN_ERROR:
                        yield return pinReadStruct<CANError>(_mmfStream);
                        continue;
                    case ObjectType.CAN_MESSAGE2:
                        yield return pinReadStruct<CANMessage2>(_mmfStream);
                        continue;
                    case ObjectType.CAN_FD_MESSAGE:
                        yield return pinReadStruct<CANFDMessage>(_mmfStream);
                        continue;
                    case ObjectType.CAN_FD_MESSAGE_64:
                        {
                            var canFdMsg64 = pinReadStruct<CANFDMessage64>(_mmfStream);
                            // The variable-length payload behind the fixed struct is read by the
                            // wrapper from the current stream position.
                            yield return new CANFDManaged(canFdMsg64, _mmfStream);
                            continue;
                        }
                    case ObjectType.CAN_ERROR_EXT:
                        yield return pinReadStruct<CANErrorExt>(_mmfStream);
                        continue;

                    #endregion

                    #region OTHER

                    case ObjectType.APP_TEXT:
                        {
                            var text = pinReadStruct<AppText>(_mmfStream);
                            yield return new AppTextManaged(text, _mmfStream);
                            continue;
                        }
                    case ObjectType.CAN_STATISTIC:
                        yield return pinReadStruct<CANStatistic>(_mmfStream);
                        continue;
                    case ObjectType.SYS_VARIABLE:
                        {
                            var sysVariable = pinReadStruct<SysVariable>(_mmfStream);
                            yield return new SysVariableManaged(sysVariable, _mmfStream);
                            continue;
                        }
                    case ObjectType.CAN_DRIVER_ERROR:
                        yield return pinReadStruct<CANDriverError>(_mmfStream);
                        continue;
                    case ObjectType.RESTOREPOINT_CONTAINER:
                        {
                            var rpContainer = pinReadStruct<RestorePointContainer>(_mmfStream);
                            yield return new RestorePointContainerManaged(rpContainer, _mmfStream);
                            continue;
                        }

                        #endregion
                }
                // Types without a case, including LOG_CONTAINER, are yielded as the bare base
                // header.
                yield return baseObj;
            }
        }

        /// <summary>
        /// Counts objects per type in a single pass. Example: three CAN_MESSAGE objects and one
        /// APP_TEXT give CAN_MESSAGE=3 and APP_TEXT=1.
        /// </summary>
        public IEnumerable<KeyValuePair<ObjectType, int>> getStatistics()
        {
            var typesDict = new Dictionary<ObjectType, int>();
            foreach (var obj in enumObjects())
            {
                // A new type starts at 0 and is then incremented to 1 below.
                if (!typesDict.TryGetValue(obj.Type, out var types))
                    typesDict[obj.Type] = types = 0;

                typesDict[obj.Type] = ++types;
            }
            return typesDict.ToList();
        }
        #endregion

        #region Private

        /// <summary>
        /// Returns a block that can take bufferSize more bytes, creating the output file and a new
        /// block when needed.
        /// </summary>
        private FileBlock getOutputFileBlock(int bufferSize)
        {
            FileBlock block;

            if (_fileBlockList.Count > 0)
            {
                var currentBlock = _fileBlockList.Last();
                // Each block holds up to 4 MiB before compression, and the limit is the same for
                // both compression settings. Example: a block at 4,194,000 bytes plus a 400-byte
                // object reaches 4,194,400, which is not below 4,194,304, so a new block is
                // started.
                var maxBufferSize = 4 * 1024 * 1_024;

                if ((Header.Compression > 0 && currentBlock.Stream.Position + bufferSize < maxBufferSize) ||
                (Header.Compression == 0 && currentBlock.Stream.Position + bufferSize < maxBufferSize))
                    return currentBlock;

                // finalize last container     
                // finish writing in background?
                if (_fileBlockList.Count > 1)
                {
                    while (!_fileBlockList[_fileBlockList.Count - 2].IsCompletedWriting) Thread.Sleep(1);
                }
                // The full block is written asynchronously, and its IsCompletedWriting flag is
                // what the later waits poll.
                currentBlock.writeOutput(_outStream, true);
            }

            // init output stream
            if (_outStream == null)
            {
                _tempFilenameOutput = Path.GetTempFileName();
                _outStream = new FileStream(_tempFilenameOutput, FileMode.Create, FileAccess.Write);
                // Reserves room for the header; save writes it after all containers are in place.
                _outStream.Position += Header.HEADER_SIZE;
            }

            block = new FileBlock(Header.Compression > 0);
            _fileBlockList.Add(block);
            return block;
        }

        /// <summary>
        /// Counts the object and returns its timestamp relative to the first recorded object, which
        /// itself gets 0.
        /// </summary>
        private ulong toObjectTime(TimeSpan elapsed)
        {
            _objCount++;

            // For the first object diff is zero. Later objects use the gap from _startTime.
            var diff = _startTime == TimeSpan.Zero ? _startTime : elapsed - _startTime;

            // Despite its name, this value is in milliseconds.
            var ticks = (double)diff.Ticks / TimeSpan.TicksPerMillisecond;

            _currentTime = elapsed;

            if (_startTime == TimeSpan.Zero)
                _startTime = elapsed;

            // in units of ten microseconds
            if ((_objFlags & ObjectFlagsType.TimeTenNans) > 0)
                return Convert.ToUInt64(ticks * 100);

            // in nanoseconds for TimeOneNans
            return Convert.ToUInt64(ticks * 1_000_000);
        }

        /// <summary>
        /// The block is chosen by the payload size alone, before any padding is added.
        /// </summary>
        private void addBlockData(LObj obj, byte[] data)
        {
            var block = getOutputFileBlock(data.Length);
            block.writeInput(data);
            // Pads the object with zero bytes as its getPadding result requires, matching the
            // padding enumObjects skips when reading.
            writeZeros(block.Stream, obj.getPadding());
        }

        /// <summary>
        /// Visits top-level objects and ignores every type except LOG_CONTAINER. Each container's
        /// payload, inflated if compressed, is appended to one temp file.
        /// </summary>
        private void extractObjects(Stream blfStream)
        {
            long position = blfStream.Position;

            while (position < blfStream.Length)
            {
                blfStream.Position = position;
                var obj = pinReadStruct<LObj>(blfStream, true);
                if (obj.ObjectSize < LObj.BASE_OBJ_SIZE || position + obj.ObjectSize > blfStream.Length)
                    throw new Exception($"invalid object size {obj.ObjectSize} at position {position}");
                // The next offset skips the object plus its padding, and it is fixed before the
                // container body is read.
                position += (obj.ObjectSize + obj.getPadding());

                // Rewinds to the object start so the full LogContainer struct can be read.
                blfStream.Position -= LObj.BASE_OBJ_SIZE;
                if (obj.Type != ObjectType.LOG_CONTAINER) continue;

                var container = pinReadStruct<LogContainer>(blfStream);

                // The temp file is created on the first container only.
                if (_mmfStream == null)
                {
                    _tempFilenamelLog = Path.GetTempFileName();
                    _mmfStream = new FileStream(_tempFilenamelLog, FileMode.Create, FileAccess.Write, FileShare.None);
                }

                var dataLen = container.ObjectSize - LObj.BASE_OBJ_SIZE;

                if (container.Compressedflag > 0)
                {
                    // This buffer holds the still-compressed container body, which extractData
                    // inflates into the temp file.
                    var uncompressed = new byte[dataLen];
                    blfStream.Read(uncompressed, 0, uncompressed.Length);
                    extractData(uncompressed, _mmfStream);
                    continue;
                }

                // An uncompressed body is copied in chunks of up to 4 MiB, and a short or empty
                // read ends the copy early.
                var bufferLen = 4 * 1024 * 1_024;  // 4MB read buffer
                var buffer = new byte[bufferLen];
                long readCount = 0;
                while (readCount < dataLen)
                {
                    var readCount2 = blfStream.Read(buffer, 0, (int)Math.Min(bufferLen, dataLen - readCount));
                    if (readCount2 <= 0) break;
                    _mmfStream.Write(buffer, 0, readCount2);
                    readCount += readCount2;
                }
            }

            // The write stream is closed before the same file is reopened as a memory-mapped
            // stream.
            _mmfStream.Dispose();

            _mmfStream = _tempFilenamelLog.tryGetMemoryMappedStream(ref _mmf);
        }

        /// <summary>
        /// Skips the leading header bytes so DeflateStream sees raw deflate data. The checksum
        /// written after the deflate data is not verified.
        /// </summary>
        private static void extractData(byte[] compressed, Stream outStream)
        {
            var offset = Helpers.Constants.ZLIB_HEADER.Length;
            using (var mStream = new MemoryStream(compressed, offset, compressed.Length - offset))
            using (var deflate = new DeflateStream(mStream, CompressionMode.Decompress))
                deflate.CopyTo(outStream); // ignoring checksum(last 4 bytes)
        }

        /// <summary>
        /// With isObj, only the base object header is read and its "LOBJ" signature checked.
        /// Otherwise the full marshalled size of T is read.
        /// </summary>
        private static T pinReadStruct<T>(Stream stream, bool isObj = false) where T : ObjBase
        {
            var readCount = (isObj) ? LObj.BASE_OBJ_SIZE : Marshal.SizeOf(typeof(T));
            var buffer = new byte[readCount];
            stream.Read(buffer, 0, readCount);
            buffer.convertToReference(out T obj);

            if (isObj)
            {
                var signature = obj.Signature;
                if (signature[0] != OBJ_SIGNATURE[0] ||
                    signature[1] != OBJ_SIGNATURE[1] ||
                    signature[2] != OBJ_SIGNATURE[2] ||
                    signature[3] != OBJ_SIGNATURE[3])

                    throw new Exception($"unexpected header signature {Encoding.ASCII.GetString(signature)}" +
                                        $" (should be {Encoding.ASCII.GetString(OBJ_SIGNATURE)})");
            }
            return obj;
        }

        /// <summary>
        /// Accepts a frame only if it carries data, its flags are 0 or exactly TX, and it matches
        /// the id and channel filters.
        /// </summary>
        private static bool validCANFrame(LObj obj, int channel, uint id)
        {
            switch (obj.Type)
            {
                case ObjectType.CAN_MESSAGE:
                case ObjectType.CAN_MESSAGE2:
                    {
                        var message = (CANMessage)obj;
                        if (message.Dlc <= 0) return false;

                        // Any flag value other than 0 or TX drops the frame.
                        if ((byte)message.Flags != 0 && message.Flags != CANFlags.TX) return false;

                        if (id != UInt32.MaxValue && id != message.Id) return false;

                        return channel < 0 || message.Channel == channel;
                    }
                case ObjectType.CAN_FD_MESSAGE:
                    {
                        var message = (CANFDMessage)obj;
                        if (message.Dlc <= 0) return false;

                        if ((byte)message.Flags != 0 && message.Flags != CANFlags.TX) return false;

                        if (id != UInt32.MaxValue && id != message.Id) return false;

                        return channel < 0 || message.Channel == channel;
                    }
                case ObjectType.CAN_FD_MESSAGE_64:
                    {
                        var message = (CANFDMessage64)obj;
                        if (message.ValidDataBytes <= 0) return false;

                        if (id != UInt32.MaxValue && id != message.Id) return false;

                        return channel < 0 || message.Channel == channel;
                    }
                // Only the types in CAN_DATA_FRAMES can reach here from enumCANFrames.
                default: throw new ArgumentException();
            }
        }

        private void freeRecords()
        {
            // A file loaded through open has no block list, hence the null check.
            if (_fileBlockList == null) return;

            // Disposing a block that never wrote its container only deletes its temp file.
            foreach (var record in _fileBlockList) record.Dispose();
            _fileBlockList.Clear();
        }

        private static void writeZeros(Stream stream, uint zeros)
        {
            // The loop writes zeros one byte at a time, and a count of 0 writes nothing.
            for (int i = 0; i < zeros; i++) stream.WriteByte(0);
        }

        #endregion

        #region IDisposable Support

        /// <summary>
        /// Releases the mapped extraction file and deletes it, ignoring deletion errors. It then
        /// disposes any remaining output blocks.
        /// </summary>
        public void Dispose()
        {
            if (!string.IsNullOrEmpty(_tempFilenamelLog))
            {
                _mmfStream?.Dispose();
                _mmf?.Dispose();
                try { File.Delete(_tempFilenamelLog); }
                catch
                {
                }
            }
            freeRecords();
        }

        /// <summary>
        /// Buffers objects in its own temp file until writeOutput turns the whole buffer into one
        /// LOG_CONTAINER on the output stream.
        /// </summary>
        private sealed class FileBlock : IDisposable
        {
            private readonly string _filename;
            /// <summary>
            /// Set by writeCompressed from the temp file length.
            /// </summary>
            private uint _uncompressedSize;
            private readonly bool _compress;
            /// <summary>
            /// Set in a finally block, so code polling IsCompletedWriting is released even when
            /// writing throws.
            /// </summary>
            private bool _finishedWriting;
            public readonly Stream Stream;

            public FileBlock(bool compressed)
            {
                _compress = compressed;
                _filename = Path.GetTempFileName();
                Stream = new FileStream(_filename, FileMode.Create, FileAccess.Write, FileShare.None);
            }
            public ulong UncompressedSize => _uncompressedSize;
            public bool IsCompletedWriting => _finishedWriting;
            public void writeInput(byte[] data) => Stream.Write(data, 0, data.Length);

            /// <summary>
            /// Reads the whole block into memory, computes its Adler-32 checksum and deflates it.
            /// The container body is the header bytes, then the deflate data, then the 4-byte
            /// checksum.
            /// </summary>
            private void writeCompressed(Stream outStream)
            {
                var head = new List<byte>(Helpers.Constants.ZLIB_HEADER);
                using (var tmpStream = new FileStream(_filename, FileMode.Open, FileAccess.Read))
                {
                    _uncompressedSize = (uint)tmpStream.Length;
                    var uncompressedData = new byte[UncompressedSize];
                    tmpStream.Read(uncompressedData, 0, uncompressedData.Length);

                    var adler32 = new Adler32Computer();
                    adler32.Update(uncompressedData, 0, uncompressedData.Length);

                    using (var memStream = new MemoryStream())
                    {
                        using (var deflate = new DeflateStream(memStream, CompressionMode.Compress))
                        {
                            deflate.Write(uncompressedData, 0, uncompressedData.Length);
                            // Closing flushes the last deflate block into memStream; ToArray would
                            // miss it otherwise.
                            deflate.Close(); //important to flush buffers
                            var compressedData = memStream.ToArray();

                            head.AddRange(compressedData);
                            head.AddRange(((long)adler32.Checksum).numToArray(4));

                            // The container records the compressed body length together with the
                            // original size.
                            var container = new LogContainer(head.Count, _uncompressedSize);
                            var containerData = container.convertToByte(head.ToArray());
                            outStream.Write(containerData, 0, containerData.Length);

                            // padding
                            writeZeros(outStream, container.ObjectSize & 3);
                        }
                    }
                }
            }

            private void writePlain(Stream outStream)
            {
                using (var sourceStream = new FileStream(_filename, FileMode.Open, FileAccess.Read))
                {
                    // The plain container records the body length and 0 as the uncompressed size,
                    // and the body is streamed straight from the temp file.
                    var container = new LogContainer((int)sourceStream.Length, 0);
                    var containerData = container.convertToByte();
                    outStream.Write(containerData, 0, containerData.Length);
                    sourceStream.CopyTo(outStream);

                    // padding
                    writeZeros(outStream, container.ObjectSize & 3);
                }
            }

            /// <summary>
            /// A null output stream skips the container and only removes the temp file, which is
            /// how Dispose discards unwritten blocks.
            /// </summary>
            private void writeBlock(Stream outStream)
            {
                try
                {
                    if (outStream != null)
                    {
                        if (_compress)
                        {
                            writeCompressed(outStream);
                        }
                        else
                        {
                            writePlain(outStream);
                        }
                    }

                    // remove temp file
                    try
                    {
                        File.Delete(_filename);
                    }
                    catch { }
                }
                finally
                {
                    _finishedWriting = true;
                }
            }

            /// <summary>
            /// Returns at once if the block already finished. Otherwise the buffer stream is closed
            /// so the temp file can be reopened for reading.
            /// </summary>
            public void writeOutput(Stream outStream, bool async = false)
            {
                if (IsCompletedWriting) return;
                Stream.Dispose();
                if (async)
                {
                    // The started task is not awaited; callers wait on IsCompletedWriting instead.
                    Task.Factory.StartNew(() => writeBlock(outStream));
                    return;
                }
                writeBlock(outStream);
            }
            public void Dispose()
            {
                // Errors are swallowed so that disposal never throws.
                try { writeOutput(null); } catch { }
            }
        }

        #endregion
    }
}
