/*
 * Reads a raw binary image into the one data segment located by an EPK string, and writes segments
 * back into a copy of the source file. load scans the whole file for the EPK and accepts an
 * occurrence only where its file offset and the EPK address agree in the low 16 bits. From that
 * occurrence it derives the file-to-address offset, stores it in BinFileOffset and keeps only that
 * segment. save uses BinFileOffset to place each segment's bytes, and the IDataFile members
 * forward to the shared DataFile logic.
 */
namespace bravelia.ASAP2.Values;

using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

public class DataFileBin(string filename, MemorySegmentList segments, uint epkAddress, string epk) : DataFile(filename, segments), IDataFile
{
    private readonly uint mEPKAddress = epkAddress;
    private readonly string mEPK = epk;

    HashSet<A2LRECORD_LAYOUT_REF> IDataFile.ChangedValues
    {
        get { return ChangedValues; }
    }
    public uint EPKAddress
    {
        get { return mEPKAddress; }
    }
    public string EPK
    {
        get { return mEPK; }
    }

    MemorySegment IDataFile.findMemSeg(uint address)
    {
        // Looks up with length 1, so the segment must hold that single address.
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
        // Saving under another name first copies the source file, setting the source's attributes
        // to Normal so a read-only flag is not carried to the copy; segments are then patched into
        // the copy, and every other byte of the image stays as it was.
        if (!SourceFilename.Equals(fileName, StringComparison.OrdinalIgnoreCase))
        {
            File.SetAttributes(SourceFilename, FileAttributes.Normal);
            File.Copy(SourceFilename, fileName, true);
        }
        using FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Write, FileShare.Read);
        foreach (MemorySegment memSeg in SegmentList)
        {
            // BinFileOffset, set by load, maps a memory address back to a file position.
            fs.Position = memSeg.Address - memSeg.BinFileOffset;
            fs.Write(memSeg.Data, 0, memSeg.Data.Length);
        }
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

    public override void load(Stream fs)
    {
        byte[] fileData = new byte[fs.Length];
        fs.Read(fileData, 0, fileData.Length);
        // Without an EPK nothing is located and SegmentList is left unchanged.
        if (string.IsNullOrEmpty(EPK))
            return;
        var memorySegment = SegmentList.findMemSeg(EPKAddress, EPK.Length);
        // The EPK must lie inside a known data segment, otherwise loading fails.
        if (memorySegment?.PrgType != MEMORYPRG_TYPE.DATA)
            throw new Exception(string.Format(Properties.Resources.strBinMissingDatasegment, EPKAddress.ToString("X")));
        // Example: an EPK at 0x80012340 found at file offset 0x52340 shares the low bits 0x2340
        // and gives offset 0x7FFC0000; a segment at 0x80010000 then starts at file index 0x50000.
        var low = EPKAddress % 65536u;
        foreach (var startOffset in patternSearch(fileData, EPK))
        {
            if (startOffset % 65536L == low)
            {
                long offset = EPKAddress - startOffset;
                var newData = new byte[memorySegment.Size];
                long memSegStartIndex = memorySegment.Address - offset;
                // A candidate whose segment would run past either end of the file is skipped and
                // the next is tried; if none fits, nothing changes and no error is raised.
                if (memSegStartIndex < 0 || memSegStartIndex + memorySegment.Size > fileData.Length)
                    continue;
                Array.Copy(fileData, memSegStartIndex, newData, 0L, memorySegment.Size);
                memorySegment.setDataBytes(0, newData);
                memorySegment.BinFileOffset = offset;
                memorySegment.DataFile = this;
                // After a match, the list keeps only the located segment.
                for (int index = SegmentList.Count - 1; index >= 0; index--)
                {
                    if ((object)SegmentList[index] != memorySegment)
                        SegmentList.RemoveAt(index);
                }
                ChangedValues.Clear();
                IsDirty = false;
                return;
            }
        }
    }
    public override void load(string fileName)
    {
        using FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
        load(fileStream);
    }

    /// <summary>
    /// Searches all occurrences of the encoded pattern in data (last occurrence first).
    /// </summary>
    private static IList<long> patternSearch(byte[] data, string pattern, Encoding encoding = null)
    {
        // Compares right to left at each alignment; a mismatch moves the alignment one byte right,
        // and after a full match the search resumes just past it, so overlapping matches are not
        // reported.
        var offsets = new List<long>();
        if (string.IsNullOrEmpty(pattern))
            return offsets;
        var patternBytes = encoding?.GetBytes(pattern) ?? Encoding.ASCII.GetBytes(pattern);
        int lastIndex = patternBytes.Length - 1;
        int dataIndex = lastIndex;
        int patternIndex = lastIndex;
        while (dataIndex < data.Length)
        {
            if (patternIndex < 0)
            {
                // patternIndex below zero leaves dataIndex one before the match, so the increment
                // yields its start; adding length+lastIndex then tests the end of the next
                // non-overlapping alignment. For "AB", a match at 0 records 0 and next tests
                // data[3].
                dataIndex++;
                offsets.Add(dataIndex);
                dataIndex += patternBytes.Length + lastIndex;
                patternIndex = lastIndex;
            }
            else if (data[dataIndex] != patternBytes[patternIndex])
            {
                // After k matched bytes patternIndex is lastIndex-k, so adding k+1 undoes the
                // backward steps and advances the alignment by one byte.
                dataIndex += patternBytes.Length - patternIndex;
                patternIndex = lastIndex;
            }
            else
            {
                patternIndex--;
                dataIndex--;
            }
        }
        offsets.Reverse();
        return offsets;
    }

    public override object Clone()
    {
        // The new instance is not loaded; the base constructor clones the segment list.
        return new DataFileBin(SourceFilename, SegmentList, EPKAddress, EPK);
    }
}
