/*
 * Reads and writes Motorola S-record files (S0 header, S1/S2/S3 data, S7/S8/S9 end records) as
 * memory segments for parameter data. load parses each data line into an address and byte array,
 * checks its length and checksum, then hands all pairs to generateMemSegsFromData. save goes the
 * other way: it takes the initialized segments in ascending address order and cuts each into
 * records of DataBytesPerLine bytes, each built by getS19 and written with a checksum by
 * WriteLine. The last loaded header line and address width are kept, so a file written after
 * loading uses the same header and record type.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;

namespace bravelia.ASAP2.Values
{
    public sealed class DataFileS19 : DataFile, IDataFile, ICloneable
    {
        /// <summary>S-record types (value equals the digit following the 'S')</summary>
        enum S19RecordType
        {
            Header = 0,
            Address16 = 1,
            Address24 = 2,
            Address32 = 3,
        }

        /// <summary>
        /// Written verbatim as the first line on save; load overwrites it with the file's own S0
        /// line.
        /// </summary>
        string mHeaderLine;
        MotorolaFileType mWriteFileType;

        /// <summary>
        /// Until a file is loaded, saving writes a default header and 32-bit-address records.
        /// </summary>
        public DataFileS19(string filename, MemorySegmentList segments)
            : base(filename, segments)
        {
            mHeaderLine = "S0030000FC";
            mWriteFileType = MotorolaFileType._4Byte;
        }

        [DefaultValue(MotorolaFileType._4Byte)]
        public MotorolaFileType WriteFileType { get => mWriteFileType; set => mWriteFileType = value; }

        HashSet<A2LRECORD_LAYOUT_REF> IDataFile.ChangedValues { get => ChangedValues; }
        /// <summary>
        /// Looks up the segment that holds at least one byte at the given address.
        /// </summary>
        MemorySegment IDataFile.findMemSeg(uint address) { return findMemSeg(address, 1); }
        bool IDataFile.IsDirty { get => IsDirty; set => IsDirty = value; }
        string IDataFile.SourceFilename { get => SourceFilename; }
        bool IDataFile.checkEPK(uint epkAddress, string expectedEPK) { return EPKCheck(epkAddress, expectedEPK); }
        bool IDataFile.setEPK(uint epkAddress, string epkToSet) { return setEPK(epkAddress, epkToSet); }

        /// <summary>
        /// Returns true even when no segment qualifies; in that case no file is written and
        /// IsDirty, ChangedValues and SourceFilename stay unchanged.
        /// </summary>
        bool IDataFile.save(string fileName, bool onlyDataSegments, int dataBytesPerLine)
        {
            var segments = SegmentList?.Where(x => x.IsInitialized && (x.IsDataSegment || !onlyDataSegments))?.ToList();

            if (segments == null || segments.Count == 0)
                return true;

            // Sorting gives ascending addresses in the file regardless of segment list order.
            segments.Sort((x, y) => x.Address.CompareTo(y.Address));

            // A positive argument overrides the width; otherwise the width found by load is kept,
            // with the default used only when none is known.
            if (dataBytesPerLine > 0)
                DataBytesPerLine = dataBytesPerLine;
            else if (DataBytesPerLine == 0)
                DataBytesPerLine = DEFAULT_DATA_BYTES_PER_LINE;

            bool litteEndian = BitConverter.IsLittleEndian;
            // The enum value selects the record type directly, so the address width decides both
            // the data record type and the footer.
            var fileType = (S19RecordType)(WriteFileType == default(MotorolaFileType) ? MotorolaFileType._4Byte : WriteFileType);

            using (var w = new StreamWriter(fileName, false, Encoding.ASCII, Constants.FILE_CACHE))
            {
                w.WriteLine(mHeaderLine); // Header

                foreach (var segment in segments)
                {
                    long address = segment.Address;
                    int dataIndex = 0;

                    while (dataIndex < segment.Size)
                    {
                        // The last line of a segment takes only the remaining bytes: a 40-byte
                        // segment at 16 bytes per line gives lines of 16, 16 and 8 bytes.
                        int dataByteCount = Math.Min(segment.Size - dataIndex, DataBytesPerLine);

                        // The last argument is the offset into the segment's data, which moves
                        // forward by one line width with each record.
                        var s19 = getS19(litteEndian, fileType, (uint)address, segment.Data, dataByteCount, (int)(address - segment.Address));

                        WriteLine(w, s19);
                        dataIndex += DataBytesPerLine;
                        address += DataBytesPerLine;
                    }
                }

                // footer
                byte[] lineBuffer = new byte[2 + (int)fileType + 1];
                switch (fileType)
                {
                    case S19RecordType.Address16: lineBuffer[0] = 0x9; lineBuffer[1] = 0x3; break;
                    case S19RecordType.Address24: lineBuffer[0] = 0x8; lineBuffer[1] = 0x4; break;
                    case S19RecordType.Address32: lineBuffer[0] = 0x7; lineBuffer[1] = 0x5; break;
                }
                WriteLine(w, lineBuffer);
            }

            IsDirty = false;
            ChangedValues.Clear();
            SourceFilename = fileName;
            return true;
        }

        void IDataFile.import(IEnumerable<ICharValue> values)
        {
            DataFile.import(this, values);
        }

        void IDataFile.reLoad()
        {
            load(SourceFilename);
        }

        void IDataFile.setSegmentsData(MemorySegmentList segments)
        {
            setSegmentsData(segments);
        }

        /// <summary>
        /// writes a byte array as a string
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="dataByte"></param>
        static void WriteLine(StreamWriter writer, byte[] dataByte)
        {
            int checksum = 0;
            writer.Write($"S{dataByte[0]}");
            for (int i = 1; i < dataByte.Length; i++)
            {
                byte b = dataByte[i];
                checksum += b;
                writer.Write(mStrByteFormat, b);
            }
            writer.WriteLine(mStrByteFormat, (byte)(~checksum & 0xff));
        }

        /// <summary>
        /// returns the S19 equivalent of the given byte array
        /// </summary>
        static byte[] getS19(bool isLittleEndian, S19RecordType fileType, uint address, byte[] data, int dataLength, int dataIndex)
        {
            // The address is 2, 3 or 4 bytes for S1, S2 or S3, and the count byte covers address,
            // data and the checksum WriteLine appends.
            byte addressBytes = (byte)((int)fileType + 1);
            byte[] arr = new byte[1 + 1 + addressBytes + dataLength];

            arr[0] = (byte)fileType;
            arr[1] = (byte)(1 + addressBytes + dataLength);

            if (fileType == S19RecordType.Address16)
            {
                // On a little-endian host the swap puts the high byte into the low position, so
                // 0x1234 is stored as 0x12 then 0x34 (big-endian, as records require).
                ushort address16 = isLittleEndian ? ((ushort)address).changeEndianess() : (ushort)address;
                arr[2] = (byte)address16;
                arr[3] = (byte)(address16 >> 8);
            }
            else if (fileType == S19RecordType.Address24)
            {
                // The 24-bit address is split into its low 16 bits and bits 16 to 23; for 0x123456
                // this gives the bytes 0x12, 0x34, 0x56.
                ushort address7 = isLittleEndian ? ((ushort)address).changeEndianess() : (ushort)address;
                ushort address23 = isLittleEndian ? ((ushort)(address >> 16)).changeEndianess() : (ushort)(address >> 16);
                arr[2] = (byte)(address23 >> 8);
                arr[3] = (byte)address7;
                arr[4] = (byte)(address7 >> 8);
            }
            else if (fileType == S19RecordType.Address32)
            {
                var address32 = isLittleEndian ? address.changeEndianess() : address;
                arr[2] = (byte)address32;
                arr[3] = (byte)(address32 >> 8);
                arr[4] = (byte)(address32 >> 16);
                arr[5] = (byte)(address32 >> 24);
            }

            // Data bytes follow the address, taken from the segment's data starting at dataIndex.
            Buffer.BlockCopy(data, dataIndex, arr, 2 + addressBytes, dataLength);
            return arr;
        }

        public override void load(Stream fs)
        {
            // Reset so the width becomes the largest data length seen in this file.
            DataBytesPerLine = 0;

            var reader = new StreamReader(fs);
            var list = new List<Tuple<uint, byte[]>>();

            int lineNo = 1;
            // lineNo grows on every line, skipped or empty ones included, so the checksum error
            // names the physical line.
            for (string line = reader.ReadLine()?.Trim(); line != null; line = reader.ReadLine()?.Trim(), lineNo++)
            {
                if (string.IsNullOrEmpty(line))
                    continue;

                if (char.ToUpper(line[0]) != 'S')
                    continue;

                S19RecordType motorolaType;
                try
                {
                    // A line of only "S" throws here and is skipped; digits outside 0 to 3, such
                    // as end records, fall to the default case below.
                    motorolaType = (S19RecordType)(line[1] - '0');
                }
                catch
                {
                    continue;
                }

                switch (motorolaType)
                {
                    case S19RecordType.Header:
                        mHeaderLine = line;
                        continue;

                    case S19RecordType.Address16:
                    case S19RecordType.Address24:
                    case S19RecordType.Address32: break;

                    default:
                        continue;
                }

                // The count covers address, data and checksum bytes, so an S1 line with 16 data
                // bytes has count 19 and must be 4 + 38 = 42 characters long.
                byte byteCount = line.toByte(2);
                int stringIndex = 4;

                // Check validity with line length
                if (stringIndex + byteCount * 2 != line.Length)
                    continue;

                int checksum = byteCount;

                uint address = 0;
                byte[] data = null;

                switch (motorolaType)
                {
                    case S19RecordType.Address16:

                        byte addr1 = line.toByte(stringIndex);
                        byte addr2 = line.toByte(stringIndex + 2);
                        address = ((uint)addr1 << 8) + addr2;
                        // Two address bytes and the checksum are part of the count, leaving count
                        // - 3 data bytes.
                        data = new byte[byteCount - 3];

                        stringIndex += 4;
                        checksum += addr1;
                        checksum += addr2;

                        // The width of the last data record read decides the record type used when
                        // saving.
                        WriteFileType = MotorolaFileType._2Byte;
                        break;

                    case S19RecordType.Address24:
                        addr1 = line.toByte(stringIndex);
                        addr2 = line.toByte(stringIndex + 2);
                        byte addr3 = line.toByte(stringIndex + 4);
                        address = ((uint)addr1 << 16) + ((uint)addr2 << 8) + addr3;
                        data = new byte[byteCount - 4];

                        stringIndex += 6;
                        checksum += addr1;
                        checksum += addr2;
                        checksum += addr3;

                        WriteFileType = MotorolaFileType._3Byte;
                        break;

                    case S19RecordType.Address32:
                        addr1 = line.toByte(stringIndex);
                        addr2 = line.toByte(stringIndex + 2);
                        addr3 = line.toByte(stringIndex + 4);
                        byte addr4 = line.toByte(stringIndex + 6);
                        address = ((uint)addr1 << 24) + ((uint)addr2 << 16) + ((uint)addr3 << 8) + addr4;
                        data = new byte[byteCount - 5];

                        stringIndex += 8;
                        checksum += addr1;
                        checksum += addr2;
                        checksum += addr3;
                        checksum += addr4;

                        WriteFileType = MotorolaFileType._4Byte;
                        break;
                }

                int end = stringIndex + 2 * data.Length;
                DataBytesPerLine = Math.Max(DataBytesPerLine, data.Length);

                for (int i = stringIndex, j = 0; i < end; i += 2, j++)
                {
                    byte b = line.toByte(i);
                    data[j] = b;
                    checksum += b;
                }

                // Sum 0x1A3 gives low byte 0xA3 and expected checksum 0x5C; any mismatch aborts
                // the whole load.
                checksum = (byte)~(checksum & 0xff);
                if (checksum != line.toByte(end))
                    throw new Exception(string.Format(Properties.Resources.strDataFileChecksumFailure, lineNo));

                list.Add(Tuple.Create(address, data));
            }

            // Segment building is left to the base class, given the records in file order.
            generateMemSegsFromData(list);
        }

        public override void load(string fileName)
        {
            // The file is opened read-only, and other readers may open it at the same time.
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read, Constants.FILE_CACHE, FileOptions.SequentialScan))
                load(fs);
        }

        /// <summary>
        /// The clone gets the same source file name and segment list plus this instance's header,
        /// line width and write type.
        /// </summary>
        public override object Clone()
        {
            return new DataFileS19(SourceFilename, SegmentList)
            {
                DataBytesPerLine = DataBytesPerLine,
                mHeaderLine = mHeaderLine,
                WriteFileType = WriteFileType,
            };
        }
    }
}
