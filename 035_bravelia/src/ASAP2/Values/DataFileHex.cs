/*
 * Reads and writes Intel HEX images. load parses each record, tracks the current base address from
 * extended address records and verifies each data record's checksum. It passes the (address,
 * bytes) lines to generateMemSegsFromData and remembers the longest data record. save writes the
 * initialized segments in address order as data records. It emits an extended linear address
 * record at each segment start and 64 KiB boundary, and ends with an end-of-file record.
 */
namespace bravelia.ASAP2.Values;

using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

public sealed partial class DataFileHex(string filename, MemorySegmentList segments) : DataFile(filename, segments), IDataFile
{
    HashSet<A2LRECORD_LAYOUT_REF> IDataFile.ChangedValues
    {
        get { return ChangedValues; }
    }
    MemorySegment IDataFile.findMemSeg(uint address)
    {
        return findMemSeg(address, 1);
    }
    bool IDataFile.IsDirty
    {
        get { return IsDirty; }
        set { IsDirty = value; }
    }
    string IDataFile.SourceFilename
    {
        get { return SourceFilename; }
    }
    bool IDataFile.checkEPK(uint epkAddress, string expectedEPK)
    {
        return EPKCheck(epkAddress, expectedEPK);
    }
    bool IDataFile.setEPK(uint epkAddress, string epkToSet)
    {
        return setEPK(epkAddress, epkToSet);
    }
    bool IDataFile.save(string fileName, bool onlyDataSegments, int dataBytesPerLine)
    { 
        // Uninitialized segments are never written; with onlyDataSegments, non-data segments are
        // skipped too. If nothing is left, no file is written, yet true is returned.
        var segments = SegmentList?.Where(e => e.IsInitialized && (e.IsDataSegment || !onlyDataSegments))?.ToList();
        if (segments == null || segments.Count == 0)
            return true;
        segments.Sort((x, y) => x.Address.CompareTo(y.Address));
        // An explicit line length wins and is kept for later saves; otherwise the length from the
        // last load or save is reused, falling back to 32.
        if (dataBytesPerLine > 0)
            DataBytesPerLine = dataBytesPerLine;
        else if (DataBytesPerLine == 0)
            DataBytesPerLine = DEFAULT_DATA_BYTES_PER_LINE;
        bool reverseEndian = !BitConverter.IsLittleEndian;
        using var sw = new StreamWriter(fileName, false, Encoding.ASCII, Constants.FILE_CACHE);
        foreach (var memorySegment in segments)
        {
            long index = 0L;
            long segmentBaseAddress = memorySegment.Address;
            long endAddress = memorySegment.Address + memorySegment.Size;            
            while (segmentBaseAddress < endAddress)
            {
                // A type 04 record carries address bits 16-31; it is repeated at the segment start
                // and at every 64 KiB boundary, since data records hold only 16 address bits.
                if (segmentBaseAddress == memorySegment.Address || (segmentBaseAddress & 65535L) == 0L)
                {
                    ushort usNum = reverseEndian ? ((ushort)(segmentBaseAddress >> 16)).changeEndianess() : (ushort)(segmentBaseAddress >> 16);
                    byte[] dataForLine = new byte[]{2, 0, 0, 4, (byte)(usNum >> 8), (byte)(usNum & 255u) };
                    _write(sw, dataForLine);
                }
                ++index;
                ++segmentBaseAddress;
                // A line is flushed when full, at a 64 KiB boundary or at the segment end. With 32
                // bytes per line, a segment at 0x8001FFF0 of 0x20 bytes gives record 04 with
                // 0x8001, a 16-byte line at 0xFFF0, record 04 with 0x8002, then a 16-byte line at
                // 0x0000.
                if (index % DataBytesPerLine == 0 || (segmentBaseAddress & 65535L) == 0L || segmentBaseAddress == endAddress)
                {
                    // This is the address of the line's first byte; its distance from the segment
                    // start indexes the segment data.
                    uint segmentBaseAddressLow = (uint)(segmentBaseAddress - index);
                    var dataForLine = _composeLineData(reverseEndian, segmentBaseAddressLow, memorySegment.Data, (int)index, (int)(segmentBaseAddressLow - memorySegment.Address));
                    _write(sw, dataForLine);
                    index = 0L;
                }
            }
        }        
        // End-of-file record.
        sw.WriteLine(":00000001FF");
        IsDirty = false;
        ChangedValues.Clear();
        // Switching SourceFilename makes a later reLoad read the saved file.
        SourceFilename = fileName;
        return true;
    }
    void IDataFile.import(IEnumerable<ICharValue> values)
    {
        import(this, values);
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
    /// Writes ascii hex representation of data to stream.
    /// </summary>
    /// <param name="sw">Output stream</param>
    /// <param name="Data">Data for one line ([0x04[0x00][0x00][0x04][xx][xx]] or [DataBytesPerLine][AddressLow][AddressLow][0x00][Bytes0xDataBytes])</param>
    private static void _write(StreamWriter sw, IEnumerable<byte> Data)
    {
        // The checksum is the two's complement of the low byte of the record's byte sum: 02 00 00
        // 04 80 01 sum to 0x87, giving 0x79; a low byte of 0 gives 00.
        ushort checksum = 0;
        sw.Write(":");
        foreach (var d in Data)
        {
            checksum += d;
            sw.Write(mStrByteFormat, d);
        }
        sw.WriteLine(mStrByteFormat, (byte)(256 - (checksum & 255)));
    }

    /// <summary>
    /// Builds a type 00 record: byte count, the low 16 bits of the address, type 0, then index
    /// bytes taken from b starting at step.
    /// </summary>
    private static IEnumerable<byte> _composeLineData(bool reverseEndian, uint valueUpper, byte[] b, int index, int step)
    {
        var usNum = reverseEndian ? ((ushort)valueUpper).changeEndianess() : (ushort)valueUpper;
        var dataForLine = new byte[4 + index];
        dataForLine[0] = (byte)index;
        dataForLine[1] = (byte)(usNum >> 8);
        dataForLine[2] = (byte)(usNum & 0xFF);
        dataForLine[3] = 0;
        Buffer.BlockCopy(b, step, dataForLine, 4, index);
        return dataForLine;
    }

    public override void load(Stream fs)
    {
        // Reset so that it ends as the longest data record in this file.
        DataBytesPerLine = 0;
        var reader = new StreamReader(fs);
        var data = new List<Tuple<uint, byte[]>>();
        string line;
        int lineCnt = 1;
        uint segmentBaseAddress = 0;
        while ((line = reader.ReadLine()?.Trim()) != null)
        {
            lineCnt++;
            // Blank lines, lines without a leading colon and lines too short to hold count,
            // address and type are skipped.
            if (string.IsNullOrEmpty(line) || line.Length <= 7 || line[0] != ':')
                continue;
            ushort checksum = 0;
            byte recordCount = line.toByte(1);
            // Records with a zero byte count, the end-of-file record among them, are ignored.
            if (recordCount == 0)
                continue;
            checksum += recordCount;
            HEX_LINE_RECORD_TYPE type;
            // A line whose type digits cannot be parsed is skipped; a type the switch does not
            // handle is ignored.
            try
            {
                var val = line.toByte(7);
                checksum += val;
                type = (HEX_LINE_RECORD_TYPE)val;
            }
            catch
            {
                continue;
            }
            switch (type)
            {
                case HEX_LINE_RECORD_TYPE.Extended_Segment_Address:
                    byte upper1 = line.toByte(9);
                    byte lower1 = line.toByte(11);
                    // Type 02: the 16-bit value times 16 becomes the base, e.g. 0x1234 gives
                    // 0x12340.
                    segmentBaseAddress = (uint)(upper1 << 12) + (uint)(lower1 << 4);
                    break;
                case HEX_LINE_RECORD_TYPE.Start_Segment_Address:
                case HEX_LINE_RECORD_TYPE.Start_Linear_Address:
                    byte upper2 = line.toByte(9);
                    byte lower2 = line.toByte(11);
                    byte lower3 = line.toByte(13);
                    byte lower4 = line.toByte(15);
                    segmentBaseAddress = (uint)(upper2) + ((uint)(lower2) << 16) + (uint)(lower3 << 8) + (uint)(lower4);
                    break;
                case HEX_LINE_RECORD_TYPE.Extended_Linear_Address:
                    byte upper3 = line.toByte(9);
                    byte lower5 = line.toByte(11);
                    // Type 04: the 16-bit value becomes the upper half, e.g. 0x8001 gives
                    // 0x80010000.
                    segmentBaseAddress = (uint)(upper3 << 24) + (uint)(lower5 << 16);
                    break;
                case HEX_LINE_RECORD_TYPE.Data:
                    byte upper = line.toByte(3);
                    byte lower = line.toByte(5);
                    checksum += upper;
                    checksum += lower;
                    // A data record's address is the base plus the record's 16-bit offset.
                    var startAddress = segmentBaseAddress + ((uint)(upper) << 8) + lower;
                    byte[] dataOfLine = new byte[recordCount];
                    // Data hex digits start at character 9, two per byte.
                    int dataEnd = 9 + (recordCount << 1);
                    DataBytesPerLine = Math.Max(DataBytesPerLine, dataOfLine.Length);
                    for (int i = 9, j = 0; i < dataEnd; i += 2, j++)
                    {
                        var b = line.toByte(i);
                        dataOfLine[j] = b;
                        checksum += b;
                    }
                    // Only data records are checked; the last two characters hold the expected
                    // checksum, and a mismatch stops loading with the line counter in the message.
                    if ((byte)(256 - (checksum & 255)) != line.toByte(line.Length - 2))
                        throw new Exception(string.Format(Properties.Resources.strDataFileChecksumFailure, lineCnt));
                    data.Add(new(startAddress, dataOfLine));
                    break;
            }
        }
        // All lines are collected first, then turned into segments in one pass.
        generateMemSegsFromData(data);
    }
    public override void load(string fileName)
    {
        using var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read, Constants.FILE_CACHE, FileOptions.SequentialScan);
        load(fs);
    }

    public override object Clone()
    {
        // The copy keeps DataBytesPerLine so it saves with the same line length; it is not loaded.
        return new DataFileHex(SourceFilename, SegmentList) { DataBytesPerLine = DataBytesPerLine };
    }
}
