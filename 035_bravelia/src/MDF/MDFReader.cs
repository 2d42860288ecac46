/*
 * Opens a measurement data file in either the 3.x or the 4.x block layout, builds its block tree,
 * and reads sampled channel values out of the fixed-size data records. open reads the
 * identification block and hands it to the private constructor. The constructor parses the header,
 * registers every channel group and channel (expanding 4.x array channels into one channel per
 * element), resolves cross-block dependencies and compiles text formulas in the shared formula
 * dictionary. The read methods then find a group's master channel and binary-search the record
 * range for a time window. They read whole records from the data block and decode each channel's
 * bits with convertAsDouble and its conversion block. Parser messages are counted and forwarded
 * through OnParserEvent, and Dispose releases the file stream and the header.
 */
namespace bravelia.MDF {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Numerics;
    using System.Runtime.InteropServices;
    using System.Text;
    using bravelia.ASAP2.Formulas;
    using bravelia.ASAP2.Helpers;
    using bravelia.Helpers;
    using bravelia.ASAP2.Properties;

    public sealed class MDFReader : IDisposable {
        /// <summary>
        /// Static, so it is shared by every reader: open resets it to ASCII and lets the
        /// identification block overwrite it. Opening a second file therefore changes the encoding
        /// that getValueString uses for readers that are already open.
        /// </summary>
        public static Encoding encodingFoundInIDBLOCK;
        /// <summary>
        /// initChannels adds one formula per TextFormula channel, keyed by the channel name, and
        /// the constructor compiles them all with buildAssembly. convertValues later looks formulas
        /// up by cn.Name, so it only works after construction has finished.
        /// </summary>
        A2LFormulaDict mathParser = new A2LFormulaDict(true);
        FileAccessEx mf4Stream;
        /// <summary>
        /// Parsed blocks keyed by a long. The header constructor fills this map, and the dependency
        /// and attachment resolution steps in the constructor read from it.
        /// </summary>
        readonly IDictionary<long, IMDFBlock> blockRefs = new Dictionary<long, IMDFBlock>();

        public EventHandler<ParserEventArgs> ParserMessage;
        List<ParserEventArgs> _parserEvents;
        int _countErrors;
        int _countWarnings;
        public readonly string SourceFile;
        public readonly IIDBLOCK ID;
        public readonly IHDBLOCK Header;
        /// <summary>
        /// Holds every registered channel, including nested child channels and the per-element
        /// channels made from 4.x arrays. Array parent channels are not in this set; they go into
        /// OpenArrays.
        /// </summary>
        public readonly HashSet<ICNBLOCK> OpenChannels = new HashSet<ICNBLOCK>();
        public readonly HashSet<V4.CNBLOCKV4> OpenArrays = new HashSet<V4.CNBLOCKV4>();
        public readonly HashSet<ICGBLOCK> OpenChannelGroups = new HashSet<ICGBLOCK>();
        /// <summary>
        /// Cached by getLength. While its AbsoluteDiff is zero, getLength rescans all groups on
        /// each call.
        /// </summary>
        DataLimits _masterLimits;

        public List<ParserEventArgs> ParserEvents { get => _parserEvents; internal set => _parserEvents = value; }
        public int CountErrors { get => _countErrors; private set => _countErrors = value; }
        public int CountWarnings { get => _countWarnings; private set => _countWarnings = value; }
        public DataLimits MasterLimits { get => _masterLimits; private set => _masterLimits = value; }

        /// <summary>
        /// The order of steps matters: the header must be parsed before channels are registered,
        /// and dependency and attachment resolution and formula compilation run only after every
        /// channel and formula is known. On any failure the stream is disposed and the exception is
        /// rethrown. A final 100 % progress report is sent either way.
        /// </summary>
        private MDFReader(string path, IIDBLOCK id, Encoding encoding, EventHandler<ProgressArgs> progressHandler = null) {
            ParserEvents = new List<ParserEventArgs>();
            SourceFile = path;
            ID = id;
            try {
                // Splits the numeric version into major and minor parts, e.g. 410 becomes 4 and
                // 10.
                OnParserEvent(new ParserEventArgs(this, MessageType.Info,
                    string.Format(Resources.strMDFOpenMsg, id.Version / 100, id.Version - (id.Version / 100 * 100), path)));

                progressHandler?.Invoke(this, new ProgressArgs(0));
                mf4Stream = new FileAccessEx(path, true);
                // Skips the 64-byte identification block; the value read at this position is
                // passed to the header constructor as the header's location.
                mf4Stream.Seek(64);
                Header = (id.Type != MDFType.V4) ?
                    new V3.HDBLOCK(id, mf4Stream.ReinterpretBytesAsInt(), blockRefs, ((V3.IDBLOCK)id).ByteOrder, encoding) :
                    new V4.HDBLOCKV4(id, mf4Stream.ReinterpretBytesAsInt(), blockRefs);
                int i = 0;
                foreach (var dga in Header.DGBlocks) {
                    // Reports progress once per data group, before that group is processed; with 4
                    // groups the reports are 0, 25, 50 and 75, and the finally block adds 100.
                    progressHandler?.Invoke(this, new ProgressArgs(i++ * 100 / Header.DGBlocks.Count));
                    foreach (var cga in dga.CGBlocks) {
                        OpenChannelGroups.Add(cga);
                        initChannels(cga.CNBlocks);
                    }
                }
                // Only the 4.x header carries channel hierarchy blocks, so this step is skipped
                // for 3.x files.
                if (Header is V4.HDBLOCKV4 header) {
                    foreach (V4.CHBLOCKV4 cn in header.CHBlocks)
                        ((IDependencyBlock)cn).createDependencies(blockRefs);
                }
                // Runs after all groups are registered, so references to blocks in any group can
                // be resolved; the array element channels are included here too.
                foreach (ICNBLOCK cn in OpenChannels) {
                    if (cn is V4.CNBLOCKV4 cn4)
                        cn4.resolveAttachments(blockRefs);
                    if (cn.CDBlock is IDependencyBlock dbcn)
                        dbcn.createDependencies(blockRefs);
                }
                // Compiles every formula collected by initChannels in one pass; a formula added
                // after this point would not be available to convertValues.
                mathParser.buildAssembly(null, null);
                OnParserEvent(new ParserEventArgs(this, MessageType.Info, Resources.strMDFOpenedMsg));
            } catch {
                mf4Stream?.Dispose();
                mf4Stream = null;
                throw;
            } finally {
                progressHandler?.Invoke(this, new ProgressArgs(100));
            }
        }

        /// <summary>
        /// Returns null when the file identifier matches neither accepted marker. The first 64
        /// bytes are always parsed as a 3.x identification block, which also updates the static
        /// encoding through the ref argument. For version 400 or higher, the same bytes are parsed
        /// again in the 4.x layout. The file is closed before the constructor reopens it through
        /// FileAccessEx.
        /// </summary>
        public static MDFReader open(string path, EventHandler<ProgressArgs> progressHandler = null) {
            encodingFoundInIDBLOCK = Encoding.ASCII;
            IIDBLOCK id = null;
            using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            using (BinaryReader br = new BinaryReader(fs)) {
                id = new V3.IDBLOCK(br, ref encodingFoundInIDBLOCK);
                if (id.FileID != "MDF     " && id.FileID != "UnFinMF ")
                    return null;
                if (id.Version >= 400) { // MDF 4.x
                    br.BaseStream.Position = 0;
                    id = new V4.IDBLOCKV4(br);
                }
            }
            return new MDFReader(path, id, encodingFoundInIDBLOCK, progressHandler);
        }

        /// <summary>
        /// Opens the target with FileMode.Open, so the file must already exist. Writes the
        /// identification block first and then the header block through their own writeBlock
        /// methods.
        /// </summary>
        public void save(string file) {
            using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Write))
            using (BinaryWriter bw = new BinaryWriter(fs)) {
                ((IMDFBlock)ID).writeBlock(bw, true);
                ((IMDFBlock)Header).writeBlock(bw, true);
            }
        }

        /// <summary>
        /// channelIndex counts elements, not bytes; the byte offset is channelIndex times
        /// DataPoint.Size, so index 3 starts three element widths into the buffer.
        /// </summary>
        public static DataPoint getDatafromMemory(IntPtr dataMem, int channelIndex) {
            return (DataPoint)Marshal.PtrToStructure(IntPtr.Add(dataMem, channelIndex * DataPoint.Size), typeof(DataPoint));
        }

        public static DataPointF getDataFfromMemory(IntPtr dataMem, int channelIndex) {
            return (DataPointF)Marshal.PtrToStructure(IntPtr.Add(dataMem, channelIndex * DataPointF.Size), typeof(DataPointF));
        }

        /// <summary>
        /// Computes the span only while MasterLimits has zero width. For each group with records
        /// and a master channel, it takes the first and last master values. A master without bits
        /// in 3.x gives 0 to Rate × RecordCount, and in 4.x the converted indices 0 and
        /// RecordCount. Otherwise the first and last records are read physically. Groups with a NaN
        /// value or a decreasing span are skipped. The union is stored; for example, groups
        /// spanning 0–10 and 2–15 give 0–15, so the result is 15.
        /// </summary>
        public double getLength() {
            if (MasterLimits.AbsoluteDiff == 0) {
                double minCandidate = double.MaxValue;
                double maxCandidate = double.MinValue;
                foreach (var dg in OpenChannelGroups) {
                    if (dg.RecordCount < 1)
                        continue;
                    var master = getMasterChannel(dg);
                    if (master is null)
                        continue;
                    double val1 = 0, val2 = 0;
                    if (master.NoOfBits == 0) {
                        switch (ID.Type) {
                            case MDFType.V3:
                                val1 = 0;
                                val2 = ((V3.CNBLOCK)master).Rate * dg.RecordCount;
                                break;
                            case MDFType.V4:
                                val1 = convertValues(master, mathParser, 0);
                                val2 = convertValues(master, mathParser, dg.RecordCount);
                                break;
                        }
                    }
                    else {
                        val1 = getData(ValueObjectFormat.Physical, master, 0);
                        if (double.IsNaN(val1))
                            continue;
                        val2 = getData(ValueObjectFormat.Physical, master, (long)dg.RecordCount - 1);
                        if (double.IsNaN(val2))
                            continue;
                    }
                    if (val2 < val1)
                        continue;
                    minCandidate = Math.Min(minCandidate, val1);
                    maxCandidate = Math.Max(maxCandidate, val2);
                }
                // If no group contributed, MasterLimits is left unchanged and the next call scans
                // again.
                if (maxCandidate != double.MinValue)
                    MasterLimits = new DataLimits(minCandidate, maxCandidate);
            }
            // A zero-width span yields NaN rather than 0.
            return MasterLimits.Min != MasterLimits.Max ? MasterLimits.Max - MasterLimits.Min : double.NaN;
        }

        /// <summary>
        /// Returns NaN when the group has a record size of zero. Otherwise it reads the whole
        /// record that holds recordIndex and decodes only this channel's bits from it.
        /// </summary>
        public double getData(ValueObjectFormat format, ICNBLOCK cnBlock, long recordIndex) {
            if (cnBlock.CGBlock.RecordSize == 0)
                return double.NaN;

            // The buffer spans a full record because convertAsDouble addresses the channel by its
            // offset within the record.
            byte[] bytes = new byte[cnBlock.CGBlock.getRecordSize()];
            long pos = cnBlock.getReadPosition(recordIndex);
            cnBlock.CGBlock.DGBlock.readData(pos, bytes);
            return convertAsDouble(cnBlock, format, mathParser, bytes);
        }

        /// <summary>
        /// Float variant: forwards with the DataPointF element size, so each point written to the
        /// unmanaged buffers is a pair of floats.
        /// </summary>
        public bool getDataF(ValueObjectFormat format, double startTime, double endTime, ICNBLOCK[] cnBlocks, uint[] maxPoints, IntPtr[] points, out DataLimits[] limitsX, out DataLimits[] limitsY) {
            return getDataDirect(DataPointF.Size, format, startTime, endTime, cnBlocks, maxPoints, points, out limitsX, out limitsY);
        }

        /// <summary>
        /// Double variant of the unmanaged-buffer reader; the element size chosen here decides how
        /// getDataDirect writes each point.
        /// </summary>
        public bool getData(ValueObjectFormat format, double startTime, double endTime, ICNBLOCK[] cnBlocks, uint[] maxPoints, IntPtr[] points, out DataLimits[] limitsX, out DataLimits[] limitsY) {
            return getDataDirect(DataPoint.Size, format, startTime, endTime, cnBlocks, maxPoints, points, out limitsX, out limitsY);
        }

        /// <summary>
        /// Values is index-aligned with channels; an entry stays null when its channel is not a
        /// numeric, time-synchronised, registered channel, or when its group is skipped. Each
        /// record of a group is read once and decoded for every requested channel of that group.
        /// The timestamp uses the physical master value even when format is raw. A window that
        /// resolves to a single record or none (mEnd ≤ mStart) produces no data for that group.
        /// </summary>
        public void getData(IList<ICNBLOCK> channels, out IList<DataPoint[]> Values, ValueObjectFormat format = ValueObjectFormat.Physical, double startTime = double.MinValue, double endTime = double.MaxValue) {
            Values = new List<DataPoint[]>();
            for (int i = 0; i < channels.Count; ++i)
                Values.Add(null);
            foreach (var dg in OpenChannelGroups) {
                // Keys are positions in the caller's list, so each result lands in the slot of the
                // channel that requested it.
                var candidates = OpenChannels.Where(x => x.SignalType < SignalType.STRING && x.SyncType == SyncType.Time && x.CGBlock == dg && channels.Contains(x)).ToDictionary(x => channels.IndexOf(x), x => x);
                if (candidates.Count < 1 || dg.RecordCount == 0)
                    continue;
                var master = getMasterChannel(dg);
                if (master is null)
                    continue;
                getRecordRange(master, out long mStart, out long mEnd, startTime, endTime);
                if (mEnd <= mStart)
                    continue;
                byte[] rec = new byte[dg.getRecordSize()];
                for (long i = mStart; i < (long)master.CGBlock.RecordCount && i <= mEnd; i++) {
                    long pos = master.getReadPosition(i);
                    master.CGBlock.DGBlock.readData(pos, rec);
                    // A master without bits (virtual time) is computed from the record index
                    // instead of being decoded from the record.
                    double valueM = master.NoOfBits == 0 ? getValueDouble(master, i) : convertAsDouble(master, ValueObjectFormat.Physical, mathParser, rec);
                    foreach (var cn in candidates) {
                        double value = convertAsDouble(cn.Value, format, mathParser, rec);
                        if (Values[cn.Key] is null)
                            Values[cn.Key] = new DataPoint[(mEnd - mStart) + 1];
                        Values[cn.Key][i - mStart] = new DataPoint(valueM, value);
                    }
                }
            }
        }

        /// <summary>
        /// Same traversal as the double overload, but both timestamp and value are narrowed to
        /// float through Convert.ToSingle, which rounds large timestamps and values to single
        /// precision.
        /// </summary>
        public void getDataF(IList<ICNBLOCK> channels, out IList<DataPointF[]> Values, ValueObjectFormat format = ValueObjectFormat.Physical, double startTime = double.MinValue, double endTime = double.MaxValue) {
            Values = new List<DataPointF[]>();
            for (int i = 0; i < channels.Count; ++i)
                Values.Add(null);
            foreach (var dg in OpenChannelGroups) {
                var candidates = OpenChannels.Where(x => x.SignalType < SignalType.STRING && x.SyncType == SyncType.Time && x.CGBlock == dg && channels.Contains(x)).ToDictionary(x => channels.IndexOf(x), x => x);
                if (candidates.Count < 1 || dg.RecordCount == 0)
                    continue;
                var master = getMasterChannel(dg);
                if (master is null)
                    continue;
                getRecordRange(master, out long mStart, out long mEnd, startTime, endTime);
                if (mEnd <= mStart)
                    continue;
                byte[] rec = new byte[dg.getRecordSize()];
                for (long i = mStart; i < (long)master.CGBlock.RecordCount && i <= mEnd; i++) {
                    long pos = master.getReadPosition(i);
                    master.CGBlock.DGBlock.readData(pos, rec);
                    float valueM = Convert.ToSingle(master.NoOfBits == 0 ? getValueDouble(master, i) : convertAsDouble(master, ValueObjectFormat.Physical, mathParser, rec));
                    foreach (var cn in candidates) {
                        float value = Convert.ToSingle((double)convertAsDouble(cn.Value, format, mathParser, rec));
                        if (Values[cn.Key] is null)
                            Values[cn.Key] = new DataPointF[(mEnd - mStart) + 1];
                        Values[cn.Key][i - mStart] = new DataPointF(valueM, value);
                    }
                }
            }
        }

        /// <summary>
        /// Fills one row per channel in the group's direct channel list, in list order, with one
        /// column per record from start to end inclusive. Rows for string channels stay all zero
        /// because they are skipped. The master is always decoded physically and the other channels
        /// in the requested format. Returns false, with channelValues null, when the group has no
        /// records, no master, or a window of one record or fewer.
        /// </summary>
        public bool getData(ICGBLOCK cgBlock, out double[][] channelValues, ValueObjectFormat format = ValueObjectFormat.Physical, double startTime = double.MinValue, double endTime = double.MaxValue) {
            channelValues = null;
            if (cgBlock.RecordCount == 0 || getMasterChannel(cgBlock) is not ICNBLOCK cnMaster)
                return false;
            getRecordRange(cnMaster, out long start, out long end, startTime, endTime);
            if (end <= start)
                return false;
            channelValues = new double[cgBlock.CNBlocks.Count][];
            for (int i = 0; i < cgBlock.CNBlocks.Count; ++i)
                channelValues[i] = new double[end - start + 1];
            byte[] rec = new byte[cgBlock.getRecordSize()];
            // No RecordCount bound is needed here, because getRecordRange returns an end of at
            // most RecordCount − 1.
            for (long j = start; j <= end; ++j) {
                long pos = cnMaster.getReadPosition(j);
                cgBlock.DGBlock.readData(pos, rec);
                for (int i = 0; i < cgBlock.CNBlocks.Count; ++i) {
                    var c = cgBlock.CNBlocks[i];
                    if (c.SignalType >= SignalType.STRING)
                        continue;
                    double value = double.NaN;
                    if (c.SignalType < SignalType.STRING)
                        value = c == cnMaster && c.NoOfBits == 0 ? getValueDouble(cnMaster, j) : convertAsDouble(c, c == cnMaster ? ValueObjectFormat.Physical : format, mathParser, rec);
                    channelValues[i][j - start] = value;
                }
            }
            return true;
        }

        /// <summary>
        /// As an iterator, this method does nothing until enumeration starts. It yields one
        /// (timestamp, value) pair per record in the window, reading each record once for both the
        /// master and the channel.
        /// </summary>
        public IEnumerable<DataPoint> enumSamples(ICNBLOCK cnBlock, ValueObjectFormat format = ValueObjectFormat.Physical, double startTime = double.MinValue, double endTime = double.MaxValue) {
            if (cnBlock.CGBlock.RecordCount == 0 || getMasterChannel(cnBlock.CGBlock) is not ICNBLOCK cnMaster)
                yield break;
            getRecordRange(cnMaster, out long start, out long end, startTime, endTime);
            if (end <= start)
                yield break;
            byte[] rec = new byte[cnBlock.CGBlock.getRecordSize()];
            for (long j = start; j < (long)cnMaster.CGBlock.RecordCount && j <= end; ++j) {
                long pos = cnMaster.getReadPosition(j);
                cnMaster.CGBlock.DGBlock.readData(pos, rec);
                double timeStamp = cnMaster.NoOfBits == 0 ? getValueDouble(cnMaster, j) : convertAsDouble(cnMaster, ValueObjectFormat.Physical, mathParser, rec);
                double value = convertAsDouble(cnBlock, format, mathParser, rec);
                yield return new DataPoint(timeStamp, value);
            }
        }

        /// <summary>
        /// The array-type check throws only when enumeration begins, because the method is an
        /// iterator. Each record yields DimSize points that share one timestamp. Element j is
        /// decoded at byte offset j × NoOfBits / 8 past the channel's own offset; with 16-bit
        /// elements, element 3 starts 6 bytes in.
        /// </summary>
        public IEnumerable<DataPoint[]> enumArraySamples(V4.CNBLOCKV4 cnBlock, ValueObjectFormat format = ValueObjectFormat.Physical, double startTime = double.MinValue, double endTime = double.MaxValue) {
            var cntArray = cnBlock.CABlock;
            if (cntArray?.Type != V4.CAType.Array)
                throw new ArgumentException($"{cnBlock.Name} ({cntArray?.Type}) must be an array type");
            if (cnBlock.CGBlock.RecordCount == 0 || getMasterChannel(cnBlock.CGBlock) is not ICNBLOCK cnMaster)
                yield break;
            getRecordRange(cnMaster, out long start, out long end, startTime, endTime);
            if (end <= start)
                yield break;
            byte[] rec = new byte[cnBlock.CGBlock.getRecordSize()];
            for (long i = start; i < (long)cnMaster.CGBlock.RecordCount && i <= end; i++) {
                long pos = cnMaster.getReadPosition(i);
                cnMaster.CGBlock.DGBlock.readData(pos, rec);
                double timeStamp = cnMaster.NoOfBits == 0 ? getValueDouble(cnMaster, i) : convertAsDouble(cnMaster, ValueObjectFormat.Physical, mathParser, rec);
                var data = new DataPoint[cntArray.DimSize];
                for (int j = 0; j < data.Length; j++) {
                    long posOffset = j * cnBlock.NoOfBits / 8;
                    double value = convertAsDouble(cnBlock, format, mathParser, rec, (int)posOffset);
                    data[j] = new DataPoint(timeStamp, value);
                }
                yield return data;
            }
        }

        /// <summary>
        /// Collects text samples from channels whose signal type lies between STRING and
        /// STRING_UTF16_BE in enum order, pairing each with its group's master value. Every record
        /// is read, with no time window. Records whose master value is NaN are dropped.
        /// VariableData channels and other channel types contribute nothing.
        /// </summary>
        public Annotation[] getAnnotations() {
            var annotations = new List<Annotation>();
            foreach (var dg in OpenChannels) {
                var st = dg.SignalType;
                if (st < SignalType.STRING || st > SignalType.STRING_UTF16_BE)
                    continue;
                var master = getMasterChannel(dg.CGBlock);
                if (master == null)
                    continue;
                switch (dg.ChannelType) {
                    case ChannelType.Data:
                        for (long j = 0; j < (long)dg.CGBlock.RecordCount; j++) {
                            string text = getValueString(dg, j);
                            double m_value = getValueDouble(master, j);
                            if (double.IsNaN(m_value))
                                continue;
                            annotations.Add(new Annotation(m_value, text));
                        }
                        break;
                    case ChannelType.VariableData:
                        break;
                }
            }
            return annotations.ToArray();
        }

        /// <summary>
        /// Multiplies each group's direct channel count by its record count, so nested channels and
        /// array element channels in OpenChannels are not counted.
        /// </summary>
        public ulong getSamplePointCount() {
            ulong count = 0;
            foreach (var dg in OpenChannelGroups)
                count += (ulong)dg.CNBlocks.Count * dg.RecordCount;
            return count;
        }

        /// <summary>
        /// For each record in the window, it builds one entry with the master timestamp and a raw
        /// byte copy of the channel's slice of the record. limitsX takes its Min from the first
        /// record and its Max from the last. Returns false only when the group has no master; an
        /// empty window gives an empty array and true.
        /// </summary>
        public bool getRawData(double startTime, double endTime, ICNBLOCK cnBlock, out IList<RawDataRecord> data, out DataLimits limitsX) {
            data = null;
            limitsX = default(DataLimits);
            var records = new List<RawDataRecord>();
            var master = getMasterChannel(cnBlock.CGBlock);
            if (master is null)
                return false;
            getRecordRange(master, out long start, out long end, startTime, endTime);
            byte[] rec = new byte[master.CGBlock.getRecordSize()];
            for (long j = start; j < (long)master.CGBlock.RecordCount && j <= end; ++j) {
                long pos = cnBlock.getReadPosition(j);
                cnBlock.CGBlock.DGBlock.readData(pos, rec);
                var record = new RawDataRecord();
                for (int i = 0; i < 2; ++i) {
                    var cn = (i == 0) ? master : cnBlock;
                    if (i == 0) {
                        double ts = cn.NoOfBits == 0 ? getValueDouble(cn, j) : convertAsDouble(cn, ValueObjectFormat.Physical, mathParser, rec);
                        record.Timestamp = limitsX.Max = ts;
                        if (j == start)
                            limitsX.Min = ts;
                    }
                    else {
                        // Whole bytes of the bit offset are added to the byte offset; for example,
                        // AddOffset 2 with BitOffset 19 gives byte 4.
                        int realByteOffs = (int)cn.AddOffset + cn.BitOffset / 8;
                        int idx = cn.CGBlock.CNBlocks.IndexOf(cn);
                        // By default the slice runs from the channel's first byte to the end of
                        // the record.
                        long recSize = cn.CGBlock.getRecordSize() - realByteOffs;
                        //first entry is master, second data so not last validates
                        if (idx + 1 < cn.CGBlock.CNBlocks.Count - 1) {
                            var cnnext = cn.CGBlock.CNBlocks[idx + 1];
                            int offsNext = (int)cnnext.AddOffset + cnnext.BitOffset / 8;
                            // The slice ends where the following channel starts; for example,
                            // starting at byte 4 with the next channel at byte 10 gives 6 bytes.
                            // Math.Max keeps at least one byte when the next channel does not
                            // start later.
                            recSize = Math.Max(1, offsNext - realByteOffs);
                        }
                        record.Data = new byte[recSize];
                        Buffer.BlockCopy(rec, realByteOffs, record.Data, 0, (int)recSize);
                        records.Add(record);
                    }
                }
            }
            data = records.ToArray();
            return true;
        }

        /// <summary>
        /// Writes (x, y) points into unmanaged buffers supplied by the caller. On entry,
        /// maxPoints[j] is the capacity of points[j]; on return, it is the number of points
        /// written. Consecutive channels in the same group reuse the previous master and record
        /// range. When the master is the same object, the previous buffer is copied first so that
        /// only the y halves need writing. Returns false at the first channel whose group has no
        /// master, after setting its count to 0; buffers filled for earlier channels keep their
        /// data.
        /// </summary>
        bool getDataDirect(int dataSize, ValueObjectFormat format, double startTime, double endTime, ICNBLOCK[] cnBlocks, uint[] maxPoints, IntPtr[] points, out DataLimits[] limitsX, out DataLimits[] limitsY) {
            if (dataSize != DataPoint.Size && dataSize != DataPointF.Size)
                throw new ArgumentException("dataSize size not supported");
            if (cnBlocks.Length != maxPoints.Length || cnBlocks.Length != points.Length)
                throw new ArgumentException("Array size not unique");

            limitsX = new DataLimits[cnBlocks.Length];
            limitsY = new DataLimits[cnBlocks.Length];
            long mStartLast = -1;
            long mEndLast = -1;
            ICNBLOCK masterLast = null;
            for (int j = 0; j < cnBlocks.Length; j++) {
                // These start at the extremes, so a channel that yields no numeric values reports
                // a DataLimits of MaxValue and MinValue.
                double minV = double.MaxValue, maxV = double.MinValue;
                var cn = cnBlocks[j];
                ICNBLOCK master = null;
                long mStart, mEnd;
                if (masterLast != null && masterLast.CGBlock == cn.CGBlock) {
                    master = masterLast;
                    mStart = mStartLast;
                    mEnd = mEndLast;
                }
                else {
                    master = getMasterChannel(cn.CGBlock);
                    if (master is null) {
                        maxPoints[j] = 0;
                        return false;
                    }
                    getRecordRange(master, out mStart, out mEnd, startTime, endTime);
                }
                byte[] rec = new byte[master.CGBlock.getRecordSize()];
                int startCN = 0;
                // The previous channel's buffer already holds the timestamps, so its maxPoints[j −
                // 1] × dataSize bytes are copied and only y is written; 100 double points copy
                // 1600 bytes, for example. startCN = 1 skips master decoding.
                if (masterLast == master) {
                    limitsX[j] = limitsX[j - 1];
                    bravelia.Helpers.Extensions.copyMemory(points[j], points[j - 1], (uint)(maxPoints[j - 1] * dataSize));
                    startCN = 1;
                }
                long i = mStart;
                long cntRec = 0;
                // Stops at whichever comes first: the record count, the window end, or the buffer
                // capacity.
                for (; i < (long)master.CGBlock.RecordCount && i <= mEnd && cntRec < maxPoints[j]; i++, cntRec++) {
                    long pos = cn.getReadPosition(i);
                    cn.CGBlock.DGBlock.readData(pos, rec);
                    double[] yArr = new double[2];
                    for (int k = startCN; k < 2; k++) {
                        var cn2 = k == 0 ? master : cn;
                        // A string channel ends the inner loop for the record, so no y value is
                        // written for it. When startCN is 1, nothing is written for that record at
                        // all.
                        if (k > 0 && cn2.SignalType >= SignalType.STRING)
                            break;
                        double value = k == 0 && cn2.NoOfBits == 0 ? getValueDouble(cn2, i) : convertAsDouble(cn2, k == 0 ? ValueObjectFormat.Physical : format, mathParser, rec);
                        if (k == 0) {
                            yArr[0] = (limitsX[j].Max = value);
                            if (i == mStart)
                                limitsX[j].Min = value;
                        }
                        else {
                            yArr[1] = value;
                            maxV = Math.Max(maxV, value);
                            minV = Math.Min(minV, value);
                            // With startCN = 1, the write goes to the second half of the element;
                            // for a 16-byte point, record 5's y lands at byte 5 × 16 + 8 = 88.
                            var insertPtr = IntPtr.Add(points[j], ((int)cntRec * dataSize) + (startCN * (dataSize / 2)));
                            switch (dataSize) {
                                case 8:
                                    // The float array always holds both values, and copying from
                                    // index startCN writes just the y value when the timestamp was
                                    // copied earlier.
                                    Marshal.Copy(new float[] { Convert.ToSingle(yArr[0]), Convert.ToSingle(yArr[1]) }, startCN, insertPtr, 2 - startCN);
                                    break;
                                case 16:
                                    Marshal.Copy(yArr, startCN, insertPtr, 2 - startCN);
                                    break;
                            }
                        }
                    }
                }
                maxPoints[j] = (uint)cntRec;
                limitsY[j] = new DataLimits(minV, maxV);
                masterLast = master;
                mStartLast = mStart;
                mEndLast = mEnd;
            }
            return true;
        }

        /// <summary>
        /// Decodes one channel value from a record buffer. The byte position is AddOffset, plus the
        /// whole bytes of BitOffset, plus the caller's byteOffset; the remaining bit offset within
        /// that byte is shifted out. At most 8 bytes are read: bitOffs 3 with 12 bits needs (3 + 12
        /// + 7) / 8 = 2 bytes. Signed values are sign-extended, 32- and 64-bit floats are converted
        /// with BitConverter, and any other type is decoded as an unsigned masked integer. Physical
        /// format then applies the channel's conversion.
        /// </summary>
        internal static double convertAsDouble(ICNBLOCK cn, ValueObjectFormat format, A2LFormulaDict mathParser, byte[] bytes, int byteOffset = 0, bool keepComment = false) {
            int bitOffs = cn.BitOffset % 8;
            int absOffs = (int)cn.AddOffset + cn.BitOffset / 8;
            absOffs += byteOffset;
            if (cn.BitmaskCache == 0)
                cn.BitmaskCache = (ulong)(cn.NoOfBits % 64 > 0 ? (long)bravelia.Helpers.Extensions.buildBitmask((int)cn.NoOfBits) : -1);
            int len = Math.Max(1, Math.Min(8, (bitOffs + (int)cn.NoOfBits + 7) / 8));
            // VirtualData channels are treated as little-endian unsigned integers when deciding
            // whether to reverse the bytes.
            bool swapBytes = len > 1 && isBytesNeedFlip(cn.ChannelType == ChannelType.VirtualData ? SignalType.UINT_LE : cn.SignalType);
            byte[] arr = new byte[len];
            Buffer.BlockCopy(bytes, absOffs, arr, 0, len);

            double retVal;
            switch (cn.SignalType) {
                case SignalType.SINT_LE:
                case SignalType.SINT_BE:
                    // For multi-byte values, the bytes are reversed when the signal type's enum
                    // value is odd, before BigInteger reads them in little-endian order.
                    if (len > 1 && (int)cn.SignalType % 2 != 0)
                        Array.Reverse(arr);
                    var lbu = new BigInteger(arr);
                    if (bitOffs > 0)
                        lbu >>= bitOffs;
                    // Shifting left and then arithmetically right by 64 − NoOfBits sign-extends
                    // the field; for example, a 12-bit raw value 0x800 becomes −2048.
                    retVal = (long)lbu << (64 - (int)cn.NoOfBits) >> (64 - (int)cn.NoOfBits);
                    break;
                case SignalType.FLOAT_BE:
                case SignalType.FLOAT_LE:
                    if (swapBytes)
                        Array.Reverse(arr);
                    switch (cn.NoOfBits) {
                        case 32:
                            retVal = BitConverter.ToSingle(arr, 0);
                            break;
                        case 64:
                            retVal = BitConverter.ToDouble(arr, 0);
                            break;
                        default:
                            // Float widths other than 32 or 64 return NaN at once, without
                            // applying any conversion.
                            return double.NaN;
                    }
                    break;
                default:
                    if (swapBytes)
                        Array.Reverse(arr);
                    // Padding to 8 bytes lets ToUInt64 read fields shorter than 8 bytes; the mask
                    // then removes the bits that belong to the next field.
                    var padded = new byte[8];
                    System.Buffer.BlockCopy(arr, 0, padded, 0, arr.Length);
                    ulong ub = BitConverter.ToUInt64(padded, 0);
                    if (bitOffs > 0)
                        ub >>= bitOffs;
                    ub &= cn.BitmaskCache;
                    retVal = (double)ub;
                    break;
            }
            if (format == ValueObjectFormat.Physical)
                retVal = convertValues(cn, mathParser, retVal, keepComment);
            return retVal;
        }

        /// <summary>
        /// With no conversion block, the raw value is returned unchanged. TextFormula conversions
        /// use the formula compiled under the channel's name, and all other types use the block's
        /// own toPhysical.
        /// </summary>
        static double convertValues(ICNBLOCK cn, A2LFormulaDict mathParser, double valueRaw, bool keepComment = false) {
            double ret = valueRaw;
            if (cn.CCBlock is not null) {
                if (cn.CCBlock.ConversionType == ConversionType.TextFormula)
                    ret = mathParser[cn.Name].toPhysical(valueRaw);
                else
                    ret = cn.CCBlock.toPhysical(valueRaw, keepComment);
            }
            return ret;
        }

        /// <summary>
        /// Returns true when the given data byte order differs from the machine's byte order,
        /// meaning the bytes must be reversed before BitConverter reads them.
        /// </summary>
        static bool isDataBigEndian(BYTEORDER_TYPE ByteOrder) {
            return ((ByteOrder == BYTEORDER_TYPE.BIG_ENDIAN && BitConverter.IsLittleEndian) ||
                    (ByteOrder == BYTEORDER_TYPE.LITTLE_ENDIAN && !BitConverter.IsLittleEndian));
        }

        /// <summary>
        /// String, byte-array, MIME and CANopen types never need reversing. Explicit big- or
        /// little-endian types are compared with the host order, and any other type throws
        /// NotSupportedException.
        /// </summary>
        static bool isBytesNeedFlip(SignalType valDataType) {
            switch (valDataType) {
                case SignalType.STRING:
                case SignalType.STRING_UTF8:
                case SignalType.BYTE_ARRAY:
                case SignalType.MIME_SAMPLE:
                case SignalType.MIME_STREAM:
                case SignalType.CANOPEN_DATA:
                case SignalType.CANOPEN_TIME:
                    return false;
                case SignalType.UINT_BE:
                case SignalType.SINT_BE:
                case SignalType.FLOAT_BE:
                case SignalType.STRING_UTF16_BE:
                    return isDataBigEndian(BYTEORDER_TYPE.BIG_ENDIAN);
                case SignalType.UINT_LE:
                case SignalType.SINT_LE:
                case SignalType.FLOAT_LE:
                case SignalType.STRING_UTF16_LE:
                    return isDataBigEndian(BYTEORDER_TYPE.LITTLE_ENDIAN);
                default:
                    throw new NotSupportedException(valDataType.ToString());
            }
        }

        /// <summary>
        /// Takes the first Master or VirtualMaster in the group's direct channel list, or null when
        /// there is none; every read method depends on this choice.
        /// </summary>
        public static ICNBLOCK getMasterChannel(ICGBLOCK cgBlock) {
            return cgBlock.CNBlocks.FirstOrDefault(x => x.ChannelType == ChannelType.Master || x.ChannelType == ChannelType.VirtualMaster);
        }

        /// <summary>
        /// For a master without bits, a 3.x file yields Rate × index (Rate 0.01 at index 250 gives
        /// 2.5), and a 4.x file yields the converted index. All other channels are read and
        /// converted from the record.
        /// </summary>
        private double getValueDouble(ICNBLOCK cn, long recordIndex) {
            if (cn.NoOfBits == 0) {
                switch (this.ID.Type) {
                    case MDFType.V3:
                        return ((V3.CNBLOCK)cn).Rate * recordIndex;
                    case MDFType.V4:
                        return convertValues(cn, mathParser, recordIndex);
                }
            }
            return getData(ValueObjectFormat.Physical, cn, recordIndex);
        }

        /// <summary>
        /// Upper-bound binary search for the last record whose master value is ≤ value + epsilon.
        /// It assumes the master values do not decrease. It returns 0 when even the first record is
        /// greater. getRecordRange passes 0 and endTime, so the threshold is endTime: for times 0,
        /// 1, 2, 3 and a limit of 1.5, it returns 1. Each probe reads a record from the file.
        /// </summary>
        private long getRecordIndex(ICNBLOCK cn, double value, double epsilon) {
            long left = 0, right = (long)cn.CGBlock.RecordCount;
            while (left < right) {
                long pos = left + ((right - left) / 2);
                double compVal = getValueDouble(cn, pos);
                if (compVal <= value + epsilon)
                    left = pos + 1;
                else
                    right = pos;
            }
            return Math.Max(0, left - 1);
        }

        /// <summary>
        /// start is the last record at or before startTime, so one sample before the window is
        /// included when the window does not start exactly on a sample. For samples at 0, 1, …, 9
        /// and a window from 2.5 to 6.5, end is 6 and start is 2. Without limits the range is 0 to
        /// RecordCount − 1.
        /// </summary>
        private void getRecordRange(ICNBLOCK cnMaster, out long start, out long end, double startTime = double.MinValue, double endTime = double.MaxValue) {
            // get index of the last entry
            end = getRecordIndex(cnMaster, 0, endTime);
            // forward search
            long left = 0, right = end + 1;
            while (left < right) {
                long pos = left + ((right - left) / 2);
                double val = getValueDouble(cnMaster, pos);
                if (val <= startTime)
                    left = pos + 1;
                else
                    right = pos;
            }
            start = Math.Max(0, left - 1);
        }

        /// <summary>
        /// The constructor creates the event list before its first call here. Info messages are
        /// stored and raised but are not counted.
        /// </summary>
        internal void OnParserEvent(ParserEventArgs e) {
            switch (e.Type) {
                case MessageType.Warning:
                    CountWarnings++;
                    break;
                case MessageType.Error:
                    CountErrors++;
                    break;
            }
            _parserEvents.Add(e);
            ParserMessage?.Invoke(this, e);
        }

        /// <summary>
        /// Reads NoOfBits / 8 bytes straight from the file at the record position plus the
        /// channel's byte offset. The bytes are decoded with the static encoding taken from the
        /// most recently opened file.
        /// </summary>
        static string getValueString(ICNBLOCK cn, long recordIndex) {
            long newPtrOffs = cn.getReadPosition(recordIndex);
            newPtrOffs += cn.AddOffset + cn.BitOffset / 8;
            byte[] rec = new byte[cn.NoOfBits / 8];
            cn.CGBlock.DGBlock.readData(newPtrOffs, rec);
            return Common.getEncodedString(rec, encodingFoundInIDBLOCK);
        }

        /// <summary>
        /// Walks channels recursively through each channel's children. A 4.x array channel goes
        /// into OpenArrays and is replaced in OpenChannels by DimSize element channels; any other
        /// channel is added as is. Text formulas are registered under the original channel's name.
        /// </summary>
        private void initChannels(IEnumerable<ICNBLOCK> cnBlocks) {
            if (cnBlocks == null)
                return;
            foreach (ICNBLOCK cn in cnBlocks) {
                if (cn is V4.CNBLOCKV4 cn4 && cn4.CABlock != null && cn4.CABlock.Type == V4.CAType.Array) {
                    var cnA = cn4.CABlock;
                    OpenArrays.Add(cn4);
                    for (ulong i = 0; i < cnA.DimSize; i++)
                        OpenChannels.Add(new V4.CNBLOCKV4(cn4, i));
                }
                else
                    OpenChannels.Add(cn);
                if (cn.CCBlock?.ConversionType == ConversionType.TextFormula)
                    mathParser.add(null, cn.Name, cn.CCBlock.Formula);
                initChannels(cn.CNBlocks);
            }
        }

        /// <summary>
        /// Converts the rational parameters to fit the asam specified create formula
        /// </summary>
        /// <returns>-2: Creator MDF not suppored, -1: Files already fixed, 0..n: Count of fixed conversion blocks</returns>
        public int fixRationalParameters() {
            // Returns −2 when the creator id is not in Common.exclude, and −1 when it already
            // equals the last entry. Otherwise it sets the id to that last entry before scanning,
            // so a second call returns −1 even if nothing changed; the changes stay in memory
            // until save writes them. For each non-identity rational block, it sets P6 to 1/P2 and
            // P2 to 1/P6, both from the original values: P2 = 2 and P6 = 4 become P6 = 0.5 and P2
            // = 0.25.
            if (!Common.exclude.Contains(ID.ProgramId))
                return -2;
            string asamCreatorID = Common.exclude.Last();
            if (ID.ProgramId == asamCreatorID)
                return -1;
            ID.ProgramId = asamCreatorID;
            int cntFix = 0;
            foreach (var cn in OpenChannels) {
                var cc = cn.CCBlock;
                if (cc == null || cc.ConversionType != ConversionType.Rational)
                    continue;
                var ccParams = cc.Params;
                if (ccParams != null && !ccParams.SequenceEqual(RationalCoeffs.IdentityCoeffs)) {
                    var param = (double[])ccParams.Clone();
                    param[(int)RationFormulaCoeffs.cfdprbP6] = 1 / ccParams[(int)RationFormulaCoeffs.cfdprbP2];
                    param[(int)RationFormulaCoeffs.cfdprbP2] = 1 / ccParams[(int)RationFormulaCoeffs.cfdprbP6];
                    // Only blocks whose parameters actually changed are written back, recalculated
                    // and counted.
                    if (!param.SequenceEqual(ccParams)) {
                        cc.Params = param;
                        cc.recalcCoeffs();
                        cntFix++;
                    }
                }
            }
            return cntFix;
        }

        /// <summary>
        /// Export all channels of one channelGroup into a csv file
        /// </summary>
        /// <param name="targetPath">Path of csv file</param>
        /// <param name="masterDecimalPlaces">Decimal places of the master channel (usually: Time [s])</param>
        public bool ToCSV(string targetPath, byte masterDecimalPlaces, List<ICNBLOCK> channels = null, EventHandler<ProgressArgs> progressHandler = null) {
            // Writes one section per channel group into the same file, each with its own header
            // row of quoted "name[unit]" columns separated by semicolons. Data channels are
            // filtered by the list when one is given, while non-Data channels of the group are
            // always included. Groups with fewer than two candidates are skipped. Returns false at
            // the first NaN value, leaving earlier rows already written.
            using (FileStream fsO = new FileStream(targetPath, FileMode.Create, FileAccess.Write, FileShare.None, bravelia.Helpers.Constants.FILE_CACHE, FileOptions.WriteThrough))
            using (StreamWriter twO = new(fsO)) {
                // Export all channel groups
                foreach (var dg in OpenChannelGroups) {
                    var candidates = new HashSet<ICNBLOCK>();
                    foreach (var cn in OpenChannels) {
                        if (cn.ChannelType != ChannelType.Data || channels is null || channels.Contains(cn)) {
                            if (cn.CGBlock == dg)
                                candidates.Add(cn);
                        }
                    }
                    if (candidates.Count < 2)
                        continue;
                    var candidatesList = new List<ICNBLOCK>(candidates);
                    // Puts the Master channel first and orders the rest by Comment.
                    candidatesList.Sort((x, y) => x.ChannelType == ChannelType.Master ? -1 : y.ChannelType == ChannelType.Master ? 1 : x.Comment.CompareTo(y.Comment));
                    var line = new StringBuilder();
                    foreach (var cn in candidatesList)
                        line.Append('\"' + cn.Name + '[' + cn.Unit + "]\";");
                    line.Remove(line.Length - 1, 1);
                    twO.WriteLine(line);
                    var group = candidatesList[0].CGBlock;
                    // A group without records still gets its header row.
                    if (group.RecordCount == 0)
                        continue;
                    int numSamples = (int)group.RecordCount;
                    // Write samples
                    for (int sampleIndex = 0; sampleIndex < numSamples; ++sampleIndex) {
                        line.Clear();
                        foreach (ICNBLOCK cn in candidatesList) {
                            double value;
                            switch (cn.ChannelType) {
                                case ChannelType.Master:
                                case ChannelType.VirtualMaster:
                                    value = getValueDouble(cn, sampleIndex);
                                    if (double.IsNaN(value))
                                        return false;
                                    // Only master values are rounded; other values are written at
                                    // full precision in invariant culture, so the decimal
                                    // separator is always '.'.
                                    value = Math.Round(value, masterDecimalPlaces);
                                    break;
                                default:
                                    if (cn.SignalType == SignalType.STRING) {
                                        // String channels are written as quoted text and skip the
                                        // numeric formatting below.
                                        line.Append('\"' + getValueString(cn, sampleIndex) + "\";");
                                        continue;
                                    }
                                    value = getData(ValueObjectFormat.Physical, cn, sampleIndex);
                                    if (double.IsNaN(value))
                                        return false;
                                    break;
                            }
                            // value is double
                            line.AppendFormat(CultureInfo.InvariantCulture, "{0};", value);
                        }
                        line.Remove(line.Length - 1, 1);
                        twO.WriteLine(line);
                    }
                }
                return true;
            }
        }

        public override string ToString() => SourceFile != null ? Path.GetFileName(SourceFile) : string.Empty;

        #region IDisposable
        /// <summary>
        /// Disposes the stream and the header; the read methods cannot be used afterwards.
        /// </summary>
        public void Dispose() {
            mf4Stream?.Dispose();
            mf4Stream = null;
            Header?.Dispose();
        }
        #endregion
    }
}
