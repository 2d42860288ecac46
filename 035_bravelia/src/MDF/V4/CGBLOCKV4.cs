/*
 * Reads a channel group block from a binary reader. After the shared header and link list it reads
 * the fixed fields, then follows the channel chain and the sample reduction chain by seeking to
 * each link. It also reads an optional acquisition source and two text blocks, and sorts the
 * channels by their start byte. writeBlock lays the same structure back out: it writes the
 * children first behind a reserved header area, then goes back to fill in the header with their
 * offsets. getRecordSize combines the group's sizes with the parent data group's record ID type,
 * and Dispose releases the children.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;

namespace bravelia.MDF.V4
{
    public sealed class CGBLOCKV4 : BLOCKBASEV4, ICGBLOCK, IMDFComment, IMDFBlock, IDisposable
    {
        #region Fields

        /// <summary>
        /// Offset of the following channel group. It is filled from link 0 when read, and
        /// writeBlock sets it to the end of this block's written data when the block is not the
        /// last.
        /// </summary>
        internal long nextLink;
        private readonly ulong recordID;
        private uint recordSize;
        private ulong recordCount;
        private string acquisitionName;
        private string commentText;
        private readonly ChannelGroupFlags flags;
        private readonly uint invalSize;
        private readonly char pathSeparator;
        private SIBLOCKV4 acquisitionSource;
        private readonly List<ICNBLOCK> cnBlocks;
        private readonly List<ISRBLOCK> srBlocks;

        #endregion

        #region Constructor

        /// <summary>
        /// The reader must be positioned on this block's header. The references map is passed to
        /// every CNBLOCKV4 and gains an entry for each channel block, keyed by its file offset.
        /// </summary>
        internal CGBLOCKV4(
            IDGBLOCK dgBlock,
            BinaryReader br,
            IDictionary<long, IMDFBlock> references)
        {
            cnBlocks = new List<ICNBLOCK>();
            srBlocks = new List<ISRBLOCK>();
            Parent = dgBlock;
            readHeader(br);

            long comment = 0L, acquisitionSrc = 0L,
                sr = 0L, cn = 0L, tx = 0L;
            // Links are matched by position: 0 is the next group, 1 the first channel, 2 the
            // acquisition name text, 3 the acquisition source, 4 the first sample reduction block
            // and 5 the comment text. Extra links are ignored and absent ones stay 0.
            for (int i = 0; i < links.Length; i++)
            {
                long link = links[i];
                switch (i)
                {
                    case 0: nextLink = link; break;
                    case 1: cn = link; break;
                    case 2: comment = link; break;
                    case 3: acquisitionSrc = link; break;
                    case 4: sr = link; break;
                    case 5: tx = link; break;
                    default: break;
                }
            }

            recordID = br.ReadUInt64();
            RecordCount = br.ReadUInt64();
            flags = (ChannelGroupFlags)br.ReadUInt16();
            // Convert.ToChar accepts any 16-bit value, so this conversion cannot fail.
            pathSeparator = Convert.ToChar(br.ReadUInt16());
            // Four bytes between the separator and the record size are read and discarded;
            // writeBlock writes zeros in their place.
            br.ReadUInt32();
            RecordSize = br.ReadUInt32();
            invalSize = br.ReadUInt32();

            long nextReference = cn;
            var visitedCN = new HashSet<long>();
            // A link of 0 ends the walk normally, and the visited set also ends it if the chain
            // loops back to an offset already read.
            while (nextReference > 0 && visitedCN.Add(nextReference))
            {
                br.BaseStream.Position = nextReference;
                var newCNBlock = new CNBLOCKV4(this, br, references);
                references[nextReference] = newCNBlock;
                CNBlocks.Add(newCNBlock);
                nextReference = newCNBlock.nextBlockLink;
            }
            // Sorts by start byte, which is AddOffset plus BitOffset divided by 8: AddOffset 4
            // with BitOffset 16 gives 6. List.Sort is not stable, so channels with the same start
            // byte may change order.
            CNBlocks.Sort(
                delegate (ICNBLOCK x, ICNBLOCK y) {
                    return (x.AddOffset + (x.BitOffset / 8))
                        .CompareTo((y.AddOffset + (y.BitOffset / 8)));
                });

            // Link 2 supplies AcquisitionName, not Comment; the comment comes from link 5 at the
            // end.
            AcquisitionName = new TXBLOCKV4(br, comment).Text;

            nextReference = acquisitionSrc;
            if (nextReference > 0)
            {
                br.BaseStream.Position = nextReference;
                AcquisitionSource = new SIBLOCKV4(br);
            }

            nextReference = sr;
            var visitedSR = new HashSet<long>();
            while (nextReference > 0 && visitedSR.Add(nextReference))
            {
                br.BaseStream.Position = nextReference;
                SRBLOCKV4 newSRBlock = new SRBLOCKV4(br);
                SRBlocks.Add(newSRBlock);
                nextReference = newSRBlock.NextLink;
            }

            Comment = new TXBLOCKV4(br, tx).Text;
        }

        /// <summary>
        /// Builds an empty group attached to dgBlock for writing. The comment may be null, and in
        /// that case writeBlock writes no comment text block when links are absent.
        /// </summary>
        public CGBLOCKV4(IDGBLOCK dgBlock, string comment = null) : base("CG", 104, 6)
        {
            cnBlocks = new List<ICNBLOCK>();
            srBlocks = new List<ISRBLOCK>();
            DGBlock = dgBlock;
            this.Comment = comment;
        }

        #endregion

        #region Properties

        [Category("Data"), DisplayName("Record Id"), ReadOnly(true)]
        public ulong RecordID { get { return recordID; } }

        [Category("Data"), DisplayName("Record size"), ReadOnly(true)]
        public uint RecordSize { get { return recordSize; } set { recordSize = value; } }

        [Category("Data"), DisplayName("Record count"), ReadOnly(true)]
        public ulong RecordCount { get { return recordCount; } set { recordCount = value; } }

        [Browsable(false)]
        public override string Name { get { return "Channel group"; } }

        [Category("Data")]
        public string AcquisitionName { get { return acquisitionName; } set { acquisitionName = value; } }

        [Category("Data")]
        public string Comment { get { return commentText; } set { commentText = value; } }

        [Category("Data")]
        public ChannelGroupFlags Flags { get { return flags; } }

        [Category("Data")]
        public uint InvalSize { get { return invalSize; } }

        [Category("Data")]
        public char PathSeparator { get { return pathSeparator; } }

        [Category("Navigation")]
        public IDGBLOCK DGBlock { get { return (IDGBLOCK)Parent; } internal set { Parent = value; } }

        [Category("Data.Link")]
        public SIBLOCKV4 AcquisitionSource { get { return acquisitionSource; } set { acquisitionSource = value; } }

        [Browsable(false)]
        public List<ICNBLOCK> CNBlocks { get { return cnBlocks; } }

        [Category("Data.Link")]
        public List<ISRBLOCK> SRBlocks { get { return srBlocks; } }

        #endregion

        #region Methods

        /// <summary>
        /// Reserves BlockSize bytes for the header and writes the channels, name text, acquisition
        /// source, sample reduction blocks and comment after it. It then seeks back to fill in the
        /// header with the offsets now known, returns to the end position, and returns the header's
        /// start offset.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long startPos = bw.BaseStream.Position,
                endPos = startPos, commentPos = 0L,
                srcPos = 0L, acqNamePos = 0L,
                srPos = 0L, cnPos = 0L;
            startPos = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;

            // Write linked blocks
            if (CNBlocks.Count > 0)
                cnPos = bw.BaseStream.Position;
            // isLast is true only for the final channel; with no channels, the channel link stays
            // 0.
            for (int i = 0; i < CNBlocks.Count; i++)
            {
                CNBlocks[i].writeBlock(bw, i == CNBlocks.Count - 1);
            }
            if (!string.IsNullOrEmpty(AcquisitionName))
            {
                acqNamePos = new TXBLOCKV4(AcquisitionName, false).writeBlock(bw, true);
            }
            if (AcquisitionSource != null)
            {
                srcPos = AcquisitionSource.writeBlock(bw, true);
            }
            if (SRBlocks.Count > 0)
                srPos = bw.BaseStream.Position;
            for (int i = 0; i < SRBlocks.Count; i++)
            {
                SRBlocks[i].writeBlock(bw, i == SRBlocks.Count - 1);
            }
            // A block read from a file still has its links array, so its comment is stepped over
            // with skipBlock instead of being written, and its link slots are not rewritten below.
            if (links == null)
            {
                if (!string.IsNullOrEmpty(Comment))
                {
                    commentPos = new TXBLOCKV4(Comment, false).writeBlock(bw, true);
                }
            }
            else
            {
                TXBLOCKV4.skipBlock(bw, Comment, false);
            }
            endPos = bw.BaseStream.Position;

            // The last group keeps whatever nextLink it already holds.
            if (!isLast)
                nextLink = endPos;

            // Write header
            bw.BaseStream.Position = startPos;
            base.writeBlock(bw);
            if (links == null)
            {
                bw.Write(nextLink);
                bw.Write(cnPos);
                bw.Write(acqNamePos);
                bw.Write(srcPos);
                bw.Write(srPos);
                bw.Write(commentPos);
            }
            // The group's own record ID, which assigns its records in an unsorted data group.
            bw.Write(RecordID);
            bw.Write(RecordCount);
            bw.Write((ushort)Flags);
            bw.Write((ushort)PathSeparator);
            bw.Write((uint)0);
            bw.Write(RecordSize);
            bw.Write(InvalSize);
            bw.BaseStream.Position = endPos;
            return startPos;
        }

        /// <summary>
        /// Total bytes per record: data bytes plus invalidation bytes plus the record ID bytes set
        /// by the parent group's RecordIDType. For example, RecordSize 20, InvalSize 2 and
        /// Before16Bit give 24, and BeforeAndAfter8Bit adds 2 while any other type adds nothing.
        /// The sum is computed as uint and widened to long only on return.
        /// </summary>
        long ICGBLOCK.getRecordSize()
        {
            uint size = RecordSize + InvalSize;
            switch (DGBlock.RecordIDType)
            {
                case RecordIDType.Before8Bit:
                    size += 1;
                    break;
                case RecordIDType.Before16Bit:
                    size += 2;
                    break;
                case RecordIDType.Before32Bit:
                    size += 4;
                    break;
                case RecordIDType.Before64Bit:
                    size += 8;
                    break;
                case RecordIDType.BeforeAndAfter8Bit:
                    size += 2;
                    break;
                default: break;
            }
            return size;
        }

        /// <summary>
        /// Disposes the sample reduction blocks, then the channel blocks, wherever they implement
        /// IDisposable, and empties both lists, so a second call finds nothing to dispose.
        /// </summary>
        public void Dispose()
        {
            foreach (var block in SRBlocks)
                if (block is IDisposable d)
                    d.Dispose();
            SRBlocks.Clear();
            foreach (var block in CNBlocks)
                if (block is IDisposable d)
                    d.Dispose();
            CNBlocks.Clear();
        }

        #endregion

    }
}
