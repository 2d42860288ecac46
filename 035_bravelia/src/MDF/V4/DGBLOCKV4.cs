/*
 * Models an MDF 4 data group block: the reading constructor takes the first channel group and
 * comment addresses from its links, then walks the chain of channel group blocks and registers
 * each one in the shared address-to-block map. writeBlock first reserves the header space and
 * writes the channel groups after it. It then writes or skips the raw data, writes or skips the
 * comment, and finally seeks back to fill in the header, leaving the stream where the next data
 * group belongs. Resort_Remove scans a multi-group record stream by record ID and builds one new
 * single-group data group per group that ResortGroup reports as counted.
 */
using bravelia.ASAP2;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace bravelia.MDF.V4
{
    public sealed class DGBLOCKV4 : DataContainerV4, IDGBLOCK, IMDFComment
    {
        #region Fields

        /// <summary>
        /// Backing list for CGBlocks: the reading constructor fills it in chain order, and the
        /// resort copy constructor puts in only the group's representative.
        /// </summary>
        readonly List<ICGBLOCK> _cgBlocks = new List<ICGBLOCK>();

        #endregion Fields

        #region Events

        /// <summary>
        /// When a handler is attached, writeBlock calls it to write the raw data right after the
        /// channel groups, instead of stepping over the existing last data block.
        /// </summary>
        public event EventHandler<WriteRawDataEventArgs> OnWriteRawData;

        #endregion Events

        #region Ctors

        /// <summary>
        /// Reading constructor; br must already point at the block start. Link 1 is the first
        /// channel group and link 3 is the comment; the other links are not used here.
        /// </summary>
        internal DGBLOCKV4(IMDFBlock parent, BinaryReader br, IDictionary<long, IMDFBlock> references)
        {
            Parent = parent;
            mBr = br;
            readDataContainer(br, 2);
            long cmtAdr = 0;
            long cgAdr = 0;
            for (int i = 1; i < this.links.Length; i++)
            {
                long address = this.links[i];
                switch (i)
                {
                    case 1:
                        cgAdr = address;
                        break;
                    case 3:
                        cmtAdr = address;
                        break;
                    default:
                        break;
                }
            }
            // The record ID byte comes right after the container data; Resort_Remove uses its
            // numeric value as the record ID width in bytes.
            RecordIDType = (RecordIDType)br.ReadByte();
            // read CG blocks
            long dataPtr = cgAdr;
            // A zero or negative link ends the chain, and an already visited address also ends it,
            // so a chain that points back on itself cannot loop forever.
            var visitedCG = new HashSet<long>();
            while (dataPtr > 0 && visitedCG.Add(dataPtr))
            {
                br.BaseStream.Position = dataPtr;
                var b = new CGBLOCKV4(this, br, references);
                // Registering each block under its file address lets other blocks resolve links to
                // it.
                references[dataPtr] = b;
                CGBlocks.Add(b);
                dataPtr = b.nextLink;
            }
            // The comment is read last, after the channel group reads have moved the stream.
            Comment = new TXBLOCKV4(br, cmtAdr).Text;
        }

        public DGBLOCKV4() : base("DG", 64, 4) { }

        /// <summary>
        /// Resort copy: the new group holds only the representative channel group, which is
        /// re-parented to it, and its comment is built from a resource format string and that
        /// group's record ID.
        /// </summary>
        DGBLOCKV4(DGBLOCKV4 src, ResortGroup group) : base(group) // copy for resort
        {
            RecordIDType = src.RecordIDType;
            CGBlocks.Add(group.Representative);
            ((CGBLOCKV4)group.Representative).DGBlock = this;
            Comment = string.Format(bravelia.ASAP2.Properties.Resources.strMDFResortMsg, group.Representative.RecordID);
        }

        #endregion Ctors

        #region Properties

        [Category("Data")]
        public RecordIDType RecordIDType { get; private set; }

        [Category("Data")]
        public string Comment { get; private set; }

        public override string Name => "Data group";

        [Browsable(false)]
        public List<ICGBLOCK> CGBlocks => _cgBlocks;

        #endregion Properties

        #region Methods

        /// <summary>
        /// Returns the block's start address and leaves the stream at the position where the next
        /// data group starts.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long result = bw.BaseStream.Position;    // block address
            // The header space is skipped first so the children can be written after it and their
            // addresses are known before the header is filled in.
            bw.BaseStream.Position += BlockSize;        // no block header

            // write CG
            long dataLink = CGBlocks.Count <= 0 ? 0 : bw.BaseStream.Position;    // CG block link
            // Only the final channel group gets isLast true; with 3 groups, indices 0 and 1 pass
            // false and index 2 passes true.
            for (int i = 0; i < CGBlocks.Count; i++)
            {
                CGBlocks[i].writeBlock(bw, i == CGBlocks.Count - 1);
            }

            long dataPtr = bw.BaseStream.Position;

            if (OnWriteRawData != null)
                OnWriteRawData(this, new WriteRawDataEventArgs(this, bw));
            else if (isLast)
            {
                var lastBlock = Blocks.Last();
                if (lastBlock is DTBLOCKV4 || lastBlock is DZBLOCKV4)
                {
                    bw.BaseStream.Position += lastBlock.BlockSize;
                    // Pads to an 8-byte boundary; for example, position 1003 gives remainder 3, so
                    // 5 is added to reach 1008.
                    long remainder = bw.BaseStream.Position % 8;
                    bw.BaseStream.Position += remainder > 0 ? 8 - remainder : 0;
                }
                else if (lastBlock is HLBLOCKV4)
                    bw.BaseStream.Position += lastBlock.BlockSize;
                else
                    throw new NotSupportedException();
            }

            // Write or skip comment
            long cmtLink = 0;
            // A null this.links marks a newly built block, which gets a fresh comment block and
            // link.
            if (this.links == null)
            {
                if (!string.IsNullOrEmpty(Comment))
                    cmtLink = new TXBLOCKV4(Comment, false).writeBlock(bw);
            }
            else
            {
                TXBLOCKV4.skipBlock(bw, Comment, false);
            }

            // An existing group that is not last keeps its stored next-group address from link 0;
            // otherwise the next group starts where this group's trailing blocks end.
            long nextDGPosition = (this.links != null && !isLast) ? this.links[0] : bw.BaseStream.Position;
            if (!isLast)
                NextLink = nextDGPosition;

            // save position & return to block end
            bw.BaseStream.Position = result;
            base.writeBlock(bw);              // first block

            // Only a new block writes its links, in the order next group, first channel group,
            // data, comment.
            if (this.links == null)
            {
                bw.Write(NextLink);
                bw.Write(dataLink);
                bw.Write(dataPtr);
                bw.Write(cmtLink);
            }

            bw.Write((byte)RecordIDType);
            // Leaves the stream at the start of the next data group so the caller can write it
            // there.
            bw.BaseStream.Position = nextDGPosition;
            return result;
        }

        /// <summary>
        /// Returns only this block when there is nothing to split, meaning fewer than two channel
        /// groups or a zero record ID width. Otherwise it counts records per record ID and returns
        /// the new per-group data groups.
        /// </summary>
        internal IEnumerable<DGBLOCKV4> Resort_Remove()
        {
            var resortDataGroupNeeded = new List<DGBLOCKV4>();
            int recordIdBytes = (int)RecordIDType;
            if (CGBlocks.Count < 2 || recordIdBytes == 0)
            {
                resortDataGroupNeeded.Add(this);
                return resortDataGroupNeeded;
            }

            var cgDict = new Dictionary<ulong, ResortGroup>(); // record dictionary

            try
            {
                foreach (var cg in CGBlocks.Cast<CGBLOCKV4>())
                {
                    // Record counts are reset so ResortGroup can count from zero; if two groups
                    // share a record ID, the later one replaces the earlier entry.
                    cgDict[cg.RecordID] = new ResortGroup(cg);
                    cg.RecordCount = 0;
                }

                var r = getReader(0, out long totalData64);
                long totalData = totalData64 - recordIdBytes;

                long a = 0;
                while (totalData > a)
                {
                    ulong recordId = 0;
                    long pos = mBr.BaseStream.Position;

                    // A width other than 1, 2, 4 or 8 leaves recordId at 0.
                    switch (recordIdBytes)
                    {
                        case 1:
                            recordId = r.ReadByte();
                            break;
                        case 2:
                            recordId = r.ReadUInt16();
                            break;
                        case 4:
                            recordId = r.ReadUInt32();
                            break;
                        case 8:
                            recordId = r.ReadUInt64();
                            break;
                        default:
                            break;
                    }

                    // An unknown record ID stops the scan, and so does add returning false.
                    if (!cgDict.TryGetValue(recordId, out var s))
                        break;

                    // Bit 0 marks variable-length records. The next 4 bytes give the length,
                    // swapped on big-endian hosts, and that many bytes are skipped; a length of 12
                    // advances a by 16.
                    if (((int)((CGBLOCKV4)s.Representative).Flags & 1) > 0) // variable length signal data
                    {
                        uint length = r.ReadUInt32();
                        a += 4;

                        if (!BitConverter.IsLittleEndian)
                            length = length.changeEndianess();

                        r.BaseStream.Position += length;
                        a += length;
                    }
                    else
                    {
                        long rs = s.Representative.getRecordSize();
                        mBr.BaseStream.Position = pos;
                        if (!s.add(r, rs))
                            break;

                        a += rs;
                    }
                }
            }
            catch (IOException iox)
            {
                // An IO error ends the scan, but the groups counted so far are still turned into
                // data groups below.
                Debug.WriteLine(iox);
            }

            // Only groups whose calcRecordCount returns true get a new data group.
            foreach (var src in cgDict.Values)
                if (src.calcRecordCount())
                    resortDataGroupNeeded.Add(new DGBLOCKV4(this, src));

            return resortDataGroupNeeded;
        }
        #endregion Methods
    }
}
