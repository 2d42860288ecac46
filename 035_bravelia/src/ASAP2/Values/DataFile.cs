/*
 * Holds a calibration data image as a list of memory segments and provides the shared machinery
 * for its Intel HEX, Motorola S-record and binary subclasses. The static open methods pick a
 * subclass from the file extension or a DataFileType, construct it over a copy of the caller's
 * segment list and call its load. Loaders fill SegmentList; the hex loader does so by handing
 * parsed (address, bytes) lines to generateMemSegsFromData. Edits flow back through recordChanged,
 * setEPK and setSegmentsData, which set IsDirty. A completed merge of loaded data clears IsDirty
 * and ChangedValues.
 */
namespace bravelia.ASAP2.Values;

using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using braveliaResources = Properties.Resources;

public abstract class DataFile : ICloneable
{
    /// <summary>
    /// Line length used by the hex writer when neither the caller nor a previous load or save
    /// supplied one.
    /// </summary>
    protected internal const int DEFAULT_DATA_BYTES_PER_LINE = 32;
    /// <summary>
    /// Composite format for one byte as two uppercase hex digits, shared by the writers.
    /// </summary>
    protected const string mStrByteFormat = "{0:X2}";

    public abstract object Clone();
    public abstract void load(string fileName);
    public abstract void load(Stream stream);

    protected DataFile(string filename, MemorySegmentList segments)
    {
        SourceFilename = filename;
        // Works on a clone of the passed list rather than the list itself; a null list gives an
        // empty one.
        SegmentList = segments != null ? (MemorySegmentList)segments.Clone() : new MemorySegmentList();        
    }
    /// <summary>
    /// Last used dataBytesPerLine parameter when saving to file
    /// </summary>
    public int DataBytesPerLine { get; protected internal set; }
    protected string SourceFilename { get; set; }
    protected bool IsDirty { get; set; }
    protected HashSet<A2LRECORD_LAYOUT_REF> ChangedValues
    {
        get { return mChangedValues; }
    }
    public object Tag { get; set; }

    /// <summary>
    /// Called when a value in this image is edited; the set ignores a record already listed, so
    /// repeated edits of one record count once.
    /// </summary>
    internal void recordChanged(A2LRECORD_LAYOUT_REF rec)
    {
        IsDirty = true;
        ChangedValues.Add(rec);
    }

    public static IDataFile open(string filename, MemorySegmentList segments, uint epkAddress = 0u, string epk = null)
    {
        // Splitting the wildcard resource on "*" and ";*" leaves just the extensions, in resource
        // order; that order decides the format below.
        var exts = braveliaResources.strDataFileWildCards.Split(new[] { "*", ";*" }, StringSplitOptions.RemoveEmptyEntries);
        var ext = Path.GetExtension(filename).ToLower();
        int i = Array.IndexOf(exts, ext);
        DataFile cDataFile;
        if (i >= 0)
        {
            // Extensions at positions 0 and 1 of that list are read as Intel HEX and all later
            // ones as S-records; an extension not in the list falls back to the binary reader,
            // which needs epkAddress and epk to place its data.
            cDataFile = i switch
            {
                >= 2 => new DataFileS19(filename, segments),
                _ => new DataFileHex(filename, segments),
            };
        }
        else
            cDataFile = new DataFileBin(filename, segments, epkAddress, epk);
        // The file is loaded before it is returned, so read and checksum errors surface from open.
        cDataFile.load(filename);
        return (IDataFile)cDataFile;
    }
    public static IDataFile open(DataFileType type, Stream stream, MemorySegmentList segments, uint epkAddress = 0u, string epk = null)
    {
        // Stream variant: the caller names the format, and the file gets no SourceFilename.
        DataFile cDataFile = type switch
        {
            DataFileType.IntelHex => new DataFileHex(null, segments),
            DataFileType.MotorolaS => new DataFileS19(null, segments),
            DataFileType.Binary => new DataFileBin(null, segments, epkAddress, epk),
            _ => throw new NotSupportedException(type.ToString()),
        };
        cDataFile.load(stream);
        return (IDataFile)cDataFile;
    }
    /// <summary>
    /// Reloads from SourceFilename; the cast fails for an IDataFile that does not derive from
    /// DataFile.
    /// </summary>
    public static void open(IDataFile dataFile)    // reload
    {
        ((DataFile)dataFile).load(dataFile.SourceFilename);
    }
    public static string getNearestDataFile(string srcFile, string epk = null)
    {
        // Looks only in the source file's own directory, not in subfolders.
        string dir = Path.GetDirectoryName(srcFile);
        var wildCards = braveliaResources.strDataFileWildCards.Split(';');
        var files = new List<string>();
        foreach (var wildCard in wildCards)
            files.AddRange(Directory.EnumerateFiles(dir, wildCard, SearchOption.TopDirectoryOnly));
        // Binary images are candidates only when an EPK is given, since the binary reader needs it
        // to place its data.
        if (!string.IsNullOrEmpty(epk))
            files.AddRange(Directory.GetFiles(dir, braveliaResources.strBinExtWildcard, SearchOption.TopDirectoryOnly));
        if (files.Count == 0)
            return null;
        var refFile = Path.GetFileNameWithoutExtension(srcFile);
        // First choice is an exact base-name match, compared case-sensitively, e.g. calib.a2l
        // finds calib.hex.
        var matchedFile = files.FirstOrDefault(e => Path.GetFileNameWithoutExtension(e) == refFile);
        if (matchedFile != null)
            return matchedFile;
        // Second choice is a file where either base name is a case-insensitive prefix of the
        // other, e.g. calib.a2l and calib_v2.hex; otherwise the first file found is returned.
        matchedFile = files.FirstOrDefault(e =>
                Path.GetFileNameWithoutExtension(e).StartsWith(refFile, StringComparison.OrdinalIgnoreCase) ||
                refFile.StartsWith(Path.GetFileNameWithoutExtension(e), StringComparison.OrdinalIgnoreCase)
        );
        return matchedFile ?? files[0];
    }

    /// <summary>
    /// Turns loaded lines into segments and merges them into SegmentList; the caller's list is
    /// sorted in place.
    /// </summary>
    private protected void generateMemSegsFromData(List<Tuple<uint, byte[]>> Data)
    {
        // Sorting lets contiguity be tested by comparing each line's address with the end of the
        // previous line.
        Data.Sort((x, y) => x.Item1.CompareTo(y.Item1));
        var segments = new List<MemorySegment>();
        var bytes = new List<byte>();
        // uint.MaxValue marks both "no previous line" and "no segment started yet".
        uint address_1 = uint.MaxValue;
        uint segstart = uint.MaxValue;
        foreach (var DataOfLine in Data)
        {
            uint address_2 = DataOfLine.Item1;
            if (segstart == uint.MaxValue)
                segstart = address_2;
            int byteCount = DataOfLine.Item2.Length;
            // A line that does not start exactly where the previous one ended closes the current
            // segment: lines at 0x100 (16 bytes) and 0x110 continue one segment, and a following
            // line at 0x200 starts another.
            if (address_1 != uint.MaxValue && address_2 != address_1)
            {
                segments.Add(new MemorySegment((IDataFile)this, (long)segstart, bytes));
                segstart = address_2;
            }
            // The end is computed in 64 bits before narrowing to uint.
            address_1 = (uint)((ulong)address_2 + (ulong)byteCount);
            bytes.AddRange(DataOfLine.Item2);
        }
        if (bytes.Count > 0)
        {
            var memorySegment = new MemorySegment((IDataFile)this, (long)segstart, bytes);
            segments.Add(memorySegment);
        }
        var codeSegments = new Dictionary<MemorySegment, long>();
        // Walks backwards so RemoveAt below does not shift entries not yet visited; an imported
        // segment that overlaps any known segment is consumed, and only unmatched ones are
        // appended later.
        for (int index = segments.Count - 1; index >= 0; index--)
        {
            var importSegment = segments[index];
            bool merged = false;
            for (int j = SegmentList.Count - 1; j >= 0; j--)
            {
                var memSeg = SegmentList[j];
                memSeg.DataFile = (IDataFile)this;
                // The half-open ranges [Address, Address+Size) of both segments overlap.
                if (memSeg.Address + memSeg.Size > importSegment.Address && memSeg.Address < importSegment.Address + importSegment.Size)
                {
                    merged = true;
                    // idx is the offset in the imported data and idx2 the offset in the existing
                    // segment: existing at 0x1000 size 0x100 and import at 0x1080 size 0x200 give
                    // idx 0, idx2 0x80, len 0x80, filling the existing segment's upper half.
                    int idx = (int)Math.Max(0L, memSeg.Address - importSegment.Address);
                    int idx2 = (int)Math.Max(0L, importSegment.Address - memSeg.Address);
                    int len = Math.Min(memSeg.Size - idx2, importSegment.Size - idx);
                    Buffer.BlockCopy(importSegment.Data, idx, memSeg.Data, idx2, len);
                    // For code segments, the furthest end offset written is remembered so they can
                    // be trimmed below.
                    if (memSeg.PrgType == MEMORYPRG_TYPE.CODE)
                        codeSegments[memSeg] = !codeSegments.TryGetValue(memSeg, out var codeLen) ? idx2 + len : Math.Max(codeLen, idx2 + len);
                    memSeg.IsInitialized = true;
                }
            }
            // merge segment, remove from new segments if it was merged
            if (merged)
                segments.RemoveAt(index);
        }
        // shrink existing memseg if only merged partially
        foreach (var kvp in codeSegments)
        {
            var seg = kvp.Key;
            // A code segment whose loaded data ends before its size is replaced by a shorter one
            // running from its start to that end: size 0x100 filled up to offset 0x80 becomes 0x80
            // bytes. A gap at the front is not trimmed.
            if (seg.Size > kvp.Value)
            {
                uint size = (uint)kvp.Value;
                var newSeg = new MemorySegment(seg.Address, size, seg.PrgType) { DataFile = seg.DataFile };
                newSeg.setDataBytes(0, seg.getDataBytes(seg.Address, size));
                SegmentList.Remove(seg);
                SegmentList.Add(newSeg);
            }
        }
        SegmentList.AddRange(segments);
        SegmentList.Sort(new Comparison<MemorySegment>(MemorySegmentList.sortDataSegsToFront));
        // The freshly loaded image counts as unchanged.
        ChangedValues.Clear();
        IsDirty = false;
    }

    private MemorySegmentList mSegmentList;
    private readonly HashSet<A2LRECORD_LAYOUT_REF> mChangedValues = new();

    public MemorySegmentList SegmentList
    {
        get { return mSegmentList; }
        private protected set { mSegmentList = value; }
    }

    protected MemorySegment findMemSeg(uint address, int len)
    {
        return SegmentList.findMemSeg(address, len);
    }
    protected bool EPKCheck(uint epkAddress, string expectedEPK)
    {
        if (string.IsNullOrEmpty(expectedEPK))
            return true;
        // An empty expected EPK passes; no segment covering all its characters fails; otherwise
        // the bytes at epkAddress are compared.
        return findMemSeg(epkAddress, expectedEPK.Length)?.matchesString(epkAddress, expectedEPK) ?? false;
    }
    protected bool setEPK(uint epkAddress, string epkToSet)
    {
        // Fails when the text is empty or no segment covers all its bytes at epkAddress; the EPK
        // is written as ASCII.
        if (string.IsNullOrEmpty(epkToSet) || findMemSeg(epkAddress, epkToSet.Length) is not MemorySegment memSeg)
            return false;
        memSeg.setDataBytes(System.Text.Encoding.ASCII.GetBytes(epkToSet), epkAddress);
        memSeg.DataFile = (IDataFile)this;
        IsDirty = true;
        return true;
    }
    protected void setSegmentsData(MemorySegmentList segments)
    {
        foreach (var seg in segments)
        {
            foreach (var memseg in SegmentList)
            {
                // Data is copied only into the first segment with the same address and size; a
                // source segment with no match is ignored and does not set IsDirty.
                if (memseg.Address == seg.Address && memseg.Size == seg.Size)
                {
                    Buffer.BlockCopy(seg.Data, 0, memseg.Data, 0, memseg.Size);
                    IsDirty = true;
                    break;
                }
            }
        }
    }
    private protected static void import(IDataFile file, IEnumerable<ICharValue> values)
    {
        // Each value is written into this file through CharacteristicValue.setValue.
        foreach (var value in values)
            CharacteristicValue.setValue(file, value, null);
    }
    public override string ToString()
    {
        // The summary is prefixed with a count of changed values when there are any.
        return mChangedValues.Count > 0 ?
            $"{mChangedValues.Count} changed values\n\n{SegmentList}" :
            SegmentList.ToString();
    }
}
