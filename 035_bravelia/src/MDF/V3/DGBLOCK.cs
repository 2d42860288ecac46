using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using bravelia.Helpers;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// DG - data group block (MDF 3.x): links to the next data group, the first channel group,
    /// the trigger block and the records, then the group count and the number of record IDs
    /// (0, 1 before each record, 2 before and after).
    /// </summary>
    public sealed class DGBLOCK : BLOCKBASE, IDGBLOCK, IDisposable
    {
        private uint mNextDG;
        private uint mFirstCG;
        private uint mTrigger;
        private uint mData;
        private readonly BinaryReader mBr;
        private readonly List<ICGBLOCK> mCGBlocks = new List<ICGBLOCK>();

        /// <summary>
        /// Raised while the block is written, with the writer at the place of the records.
        /// </summary>
        public event EventHandler<WriteRawDataEventArgs> OnWriteRawData;

        internal DGBLOCK() : base("DG", 28) { }

        /// <summary>
        /// Reads the block at the current position and its channel groups.
        /// </summary>
        internal DGBLOCK(HDBLOCK parent, BinaryReader br, IDictionary<long, IMDFBlock> references, BYTEORDER_TYPE byteOrder, Encoding encoding)
        {
            Parent = parent;
            mBr = br;
            readData(br);
            mNextDG = br.ReadUInt32();
            mFirstCG = br.ReadUInt32();
            mTrigger = br.ReadUInt32();
            mData = br.ReadUInt32();
            if (mTrigger > 0) TRBlock = new TRBLOCK(br, mTrigger);
            br.ReadUInt16(); // number of channel groups, taken from the chain
            ushort recordIds = br.ReadUInt16();
            RecordIDType = recordIds == 2 ? RecordIDType.BeforeAndAfter8Bit : (RecordIDType)recordIds;

            long cgPointer = mFirstCG;
            var visited = new HashSet<long>();
            while (cgPointer > 0 && visited.Add(cgPointer))
            {
                br.BaseStream.Position = cgPointer;
                var cg = new CGBLOCK(this, br, references, byteOrder, encoding);
                references[cgPointer] = cg;
                mCGBlocks.Add(cg);
                cgPointer = cg.NextCGLink;
            }
        }

        /// <summary>
        /// Position of the next data group, 0 for the last one.
        /// </summary>
        [Browsable(false)]
        public long NextDataGroup => mNextDG;

        [Category("Data")]
        public RecordIDType RecordIDType { get; private set; }

        [Browsable(false)]
        public List<ICGBLOCK> CGBlocks => mCGBlocks;

        /// <summary>
        /// The group's trigger block, null when it has none.
        /// </summary>
        public TRBLOCK TRBlock { get; private set; }

        /// <summary>
        /// MDF 3 data groups carry no comment.
        /// </summary>
        [Browsable(false)]
        public string Comment => null;

        public override string Name => "Data group";

        /// <summary>
        /// The data groups this block stands for when read; records of several channel groups
        /// stay in this one group.
        /// </summary>
        internal IEnumerable<IDGBLOCK> getDataGroups() => new IDGBLOCK[] { this };

        /// <summary>
        /// Reads buffer.Length bytes of the records from offset on.
        /// </summary>
        public void readData(long offset, byte[] buffer)
        {
            mBr.BaseStream.Position = mData + offset;
            mBr.Read(buffer, 0, buffer.Length);
        }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long start = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;
            mFirstCG = CGBlocks.Count > 0 ? (uint)bw.BaseStream.Position : 0;
            for (int i = 0; i < CGBlocks.Count; i++)
                CGBlocks[i].writeBlock(bw, i == CGBlocks.Count - 1);
            if (OnWriteRawData != null)
            {
                mData = (uint)bw.BaseStream.Position;
                OnWriteRawData(this, new WriteRawDataEventArgs(this, bw));
            }
            long end = bw.BaseStream.Position;
            mNextDG = isLast ? 0 : (uint)end;
            bw.BaseStream.Position = start;
            base.writeBlock(bw, isLast);
            bw.Write(mNextDG);
            bw.Write(mFirstCG);
            bw.Write(mTrigger);
            bw.Write(mData);
            bw.Write((ushort)CGBlocks.Count);
            bw.Write((ushort)(RecordIDType == RecordIDType.BeforeAndAfter8Bit ? 2 : (int)RecordIDType));
            bw.Write((uint)0);
            bw.BaseStream.Position = end;
            return start;
        }

        public void Dispose()
        {
            foreach (var cg in CGBlocks)
                (cg as IDisposable)?.Dispose();
        }
    }

    /// <summary>
    /// CG - channel group block (MDF 3.x): links to the next group, the first channel and the
    /// comment, the record ID, channel count, record size (without record IDs), record count and
    /// the first sample reduction block.
    /// </summary>
    public sealed class CGBLOCK : BLOCKBASE, ICGBLOCK, IDisposable
    {
        internal uint NextCGLink;
        private uint mFirstCN;
        private uint mComment;
        private uint mFirstSR;
        private readonly ushort mRecordID;
        private readonly List<ICNBLOCK> mCNBlocks = new List<ICNBLOCK>();
        private readonly List<ISRBLOCK> mSRBlocks = new List<ISRBLOCK>();

        internal CGBLOCK(IDGBLOCK dgBlock, string comment = null) : base("CG", 30)
        {
            Parent = dgBlock;
            Comment = comment;
        }

        internal CGBLOCK(IDGBLOCK dgBlock, BinaryReader br, IDictionary<long, IMDFBlock> references, BYTEORDER_TYPE byteOrder, Encoding encoding)
        {
            Parent = dgBlock;
            long start = br.BaseStream.Position;
            readData(br);
            NextCGLink = br.ReadUInt32();
            mFirstCN = br.ReadUInt32();
            mComment = br.ReadUInt32();
            mRecordID = br.ReadUInt16();
            br.ReadUInt16(); // number of channels, taken from the chain
            RecordSize = br.ReadUInt16();
            RecordCount = br.ReadUInt32();
            if (br.BaseStream.Position - start < BlockSize)
                mFirstSR = br.ReadUInt32();

            long pointer = mFirstCN;
            var visited = new HashSet<long>();
            while (pointer > 0 && visited.Add(pointer))
            {
                br.BaseStream.Position = pointer;
                var cn = new CNBLOCK(this, br, byteOrder, encoding);
                references[pointer] = cn;
                mCNBlocks.Add(cn);
                pointer = cn.nextBlockLink;
            }
            pointer = mFirstSR;
            visited.Clear();
            while (pointer > 0 && visited.Add(pointer))
            {
                br.BaseStream.Position = pointer;
                var sr = new SRBLOCK(br);
                mSRBlocks.Add(sr);
                pointer = sr.nextBlockLink;
            }
            Comment = new TXBLOCK(br, mComment, encoding).Text;
        }

        [Category("Data"), DisplayName("Record Id"), ReadOnly(true)]
        public ulong RecordID => mRecordID;

        [Category("Data"), DisplayName("Record size"), ReadOnly(true)]
        public uint RecordSize { get; set; }

        [Category("Data"), DisplayName("Record count"), ReadOnly(true)]
        public ulong RecordCount { get; set; }

        [Category("Data")]
        public string Comment { get; set; }

        public override string Name => "Channel group";

        [Category("Navigation")]
        public IDGBLOCK DGBlock => (IDGBLOCK)Parent;

        [Browsable(false)]
        public List<ICNBLOCK> CNBlocks => mCNBlocks;

        [Browsable(false)]
        public List<ISRBLOCK> SRBlocks => mSRBlocks;

        /// <summary>
        /// Bytes of one record in the data block, record IDs included.
        /// </summary>
        public long getRecordSize()
        {
            switch (DGBlock.RecordIDType)
            {
                case RecordIDType.Before8Bit: return RecordSize + 1;
                case RecordIDType.BeforeAndAfter8Bit: return RecordSize + 2;
                default: return RecordSize;
            }
        }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long start = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;
            mFirstCN = CNBlocks.Count > 0 ? (uint)bw.BaseStream.Position : 0;
            for (int i = 0; i < CNBlocks.Count; i++)
                CNBlocks[i].writeBlock(bw, i == CNBlocks.Count - 1);
            mComment = 0;
            if (!string.IsNullOrEmpty(Comment))
                mComment = (uint)new TXBLOCK(Comment).writeBlock(bw, true);
            mFirstSR = SRBlocks.Count > 0 ? (uint)bw.BaseStream.Position : 0;
            for (int i = 0; i < SRBlocks.Count; i++)
                SRBlocks[i].writeBlock(bw, i == SRBlocks.Count - 1);
            long end = bw.BaseStream.Position;
            NextCGLink = isLast ? 0 : (uint)end;
            bw.BaseStream.Position = start;
            base.writeBlock(bw, isLast);
            bw.Write(NextCGLink);
            bw.Write(mFirstCN);
            bw.Write(mComment);
            bw.Write(mRecordID);
            bw.Write((ushort)CNBlocks.Count);
            bw.Write((ushort)RecordSize);
            bw.Write((uint)RecordCount);
            bw.Write(mFirstSR);
            bw.BaseStream.Position = end;
            return start;
        }

        public void Dispose()
        {
            foreach (var cn in CNBlocks)
                (cn as IDisposable)?.Dispose();
        }
    }
}
