/*
 * Reads the data section of an MDF 4 block by following its chain of data blocks (DT, DL lists, HL
 * headers, DZ compressed) from one link, then serves reads by logical byte offset.
 * readDataContainer must run first. It stores the reader, collects the blocks in Blocks, and sends
 * DZ contents into a shared MDFReader4. getReader picks the source: the decompressed stream if one
 * exists, else a single DT block, else a sorted slice table built once that maps offsets to DT
 * blocks. readData fills one buffer across block boundaries by calling getReader again.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ComponentModel;

namespace bravelia.MDF.V4
{
    public abstract class DataContainerV4 : BLOCKBASEV4, IDataContainer, IDisposable
    {
        /// <summary>
        /// Link to the next block.
        /// </summary>
        internal long NextLink;
        /// <summary>
        /// Shared with every getReader call, which moves its position, so a returned reader must be
        /// read before the next call.
        /// </summary>
        protected internal BinaryReader mBr;
        internal MDFReader4 mUncompressor;
        private readonly List<BLOCKBASEV4> mBlocks;
        /// <summary>
        /// Offset tables built on first use and cached; they are not rebuilt if Blocks changes
        /// later.
        /// </summary>
        private List<Slice> mDLSlices, mHLSlices;

        protected internal DataContainerV4(string id, long structSize, int noLinks)
            : base(id, structSize, noLinks)
        {
            mBlocks = new List<BLOCKBASEV4>();
        }

        protected internal DataContainerV4()
        {
            mBlocks = new List<BLOCKBASEV4>();
        }

        internal DataContainerV4(IExpander expander)
        {
            mBlocks = new List<BLOCKBASEV4>();
            // With an uncompressor set from the start, getReader reads from its stream rather than
            // from the raw blocks.
            mUncompressor = expander.createUncompressor();
        }

        protected void readDataContainer(BinaryReader br, int dataLinkIdx)
        {
            mBr = br;
            readHeader(br);
            this.NextLink = this.links[0];
            long link = this.links[dataLinkIdx];
            long position = br.BaseStream.Position;
            // Offsets already followed; a link that loops back ends the walk instead of repeating
            // forever.
            var visited = new HashSet<long>();
            try
            {
                while (link > 0L && visited.Add(link))
                {
                    br.BaseStream.Position = link;
                    // The generic header is read only to learn the block id; the stream is rewound
                    // so the specific constructor starts at the block's beginning.
                    BLOCKBASEV4 header = new BLOCKBASEV4(br);
                    br.BaseStream.Position = link;
                    switch (header.Id)
                    {
                        case "RD":
                            link = 0L;
                            this.Blocks.Add(new RDSDBLOCKV4(br, link));
                            break;
                        case "HL":
                            link = 0L;
                            this.Blocks.Add(new HLBLOCKV4(br, ref this.mUncompressor));
                            break;
                        case "DT":
                            link = 0L;
                            this.Blocks.Add(new DTBLOCKV4(br));
                            break;
                        case "DL":
                            DLBLOCKV4 dLBLOCKV4 = new DLBLOCKV4(br, ref this.mUncompressor);
                            this.Blocks.Add(dLBLOCKV4);
                            // Only DL lists continue the walk, through their next-list address;
                            // every other id ends it.
                            link = dLBLOCKV4.nextDLAddress;
                            break;
                        case "DZ":
                            link = 0L;
                            DZBLOCKV4 dZBLOCKV4 = new DZBLOCKV4(br, out byte[] data);
                            this.Blocks.Add(dZBLOCKV4);
                            // The uncompressor is created on the first DZ block and reused, so all
                            // DZ data lands in one stream.
                            this.mUncompressor = this.mUncompressor ?? new MDFReader4();
                            this.mUncompressor.UnzipDT(dZBLOCKV4, data);
                            break;
                        default:
                            link = 0L;
                            break;
                    }
                }
                MDFReader4 uncompressor = this.mUncompressor;
                if (uncompressor != null)
                {
                    uncompressor.Finish(true);
                }
            }
            finally
            {
                // Restores the caller's position after the walk moved the stream, even if a block
                // read throws.
                br.BaseStream.Position = position;
            }
        }

        [Category("Data.Link")]
        public List<BLOCKBASEV4> Blocks => mBlocks;

        protected internal BinaryReader getReader(long offset, out long maxSize)
        {
            maxSize = 0L;
            if (this.mUncompressor != null)
            {
                // This is the whole decompressed length, not the bytes left after offset; an
                // offset equal to the length is still accepted.
                maxSize = this.mUncompressor.BinaryReader.BaseStream.Length;
                if (offset > this.mUncompressor.BinaryReader.BaseStream.Length)
                {
                    return null;
                }
                this.mUncompressor.CurrentPosition = offset;
                return this.mUncompressor.BinaryReader;
            }
            else
            {
                if (Blocks.Count == 0)
                {
                    return null;
                }
                string id;
                if ((id = Blocks[0].Id) == "DT")
                {
                    DTBLOCKV4 dtBlock = (DTBLOCKV4)Blocks[0];
                    this.mBr.BaseStream.Position = dtBlock.BasePosition + offset;
                    // A DT size of 0 is treated as unbounded.
                    maxSize = ((dtBlock.Size > 0L) ? dtBlock.Size : long.MaxValue);
                    return this.mBr;
                }
                if (id == "DL")
                {
                    return calculateComplexOffset(Blocks, offset, out maxSize, ref this.mDLSlices);
                }
                if (!(id == "HL"))
                {
                    // Any first block other than DT, DL or HL, such as DZ once no uncompressor
                    // remains, is rejected.
                    throw new NotSupportedException(id);
                }
                return calculateComplexOffset(((HLBLOCKV4)this.Blocks[0]).DLBlocks, offset, out maxSize, ref this.mHLSlices);
            }
        }

        private BinaryReader calculateComplexOffset(IEnumerable<BLOCKBASEV4> blocks, long offset, out long maxByteSize, ref List<Slice> slices)
        {
            maxByteSize = 0L;
            if (slices == null)
            {
                slices = new List<Slice>();
                long sliceStart = 0L;
                foreach (BLOCKBASEV4 block in blocks)
                {
                    if (block is DLBLOCKV4 dlid)
                    {
                        // Slices are laid end to end in list order. For DT sizes 100 and 50 they
                        // are [0,99] and [100,149]. Each data block is cast to DTBLOCKV4, so
                        // another block type there throws InvalidCastException. Blocks that are
                        // not DL are skipped.
                        var i = 0;
                        while (i < dlid.DataBlocks.Count)
                        {
                            DTBLOCKV4 dtBlock = (DTBLOCKV4)dlid.DataBlocks[i++];
                            long sliceEnd = sliceStart + dtBlock.Size - 1;
                            slices.Add(new Slice
                            {
                                Start = sliceStart,
                                End = sliceEnd,
                                DTBlock = dtBlock
                            });
                            sliceStart += dtBlock.Size;
                        }
                    }
                }
                slices.Sort();
            }
            // The search key is a one-byte slice, and CompareTo returns 0 on overlap, so the match
            // is the slice that holds offset.
            var sliceIndex = slices.BinarySearch(new Slice() { Start = offset, End = offset });
            if (sliceIndex < 0)
            {
                return null;
            }
            var slice = slices[sliceIndex];
            // For offset 120 in [100,149] this gives 30 bytes left, and the stream is placed 20
            // bytes into that DT block's data.
            maxByteSize = slice.End + 1L - offset;
            this.mBr.BaseStream.Position = slice.DTBlock.BasePosition + offset - slice.Start;
            return this.mBr;
        }

        /// <summary>
        /// Fills the buffer from offset. If the block there holds fewer bytes than the buffer, the
        /// rest is taken from the following blocks in turn. When available is 0, nothing is read.
        /// </summary>
        void IDataContainer.readData(long offset, byte[] buffer)
        {
            long available;
            BinaryReader reader = getReader(offset, out available);
            // If the whole buffer fits in the current block but no reader was found, the buffer is
            // left untouched.
            if (buffer.LongLength <= available)
            {
                if (reader != null)
                {
                    reader.Read(buffer, 0, buffer.Length);
                    return;
                }
            }
            else if (available > 0L)
            {
                if (reader != null)
                {
                    reader.Read(buffer, 0, (int)available);
                }
                int done = (int)available;
                while (done < buffer.Length)
                {
                    // Moves to the first byte after the part just read, so getReader returns the
                    // next block's slice.
                    offset += available;
                    BinaryReader reader2 = getReader(offset, out available);
                    if (reader2 == null || available <= 0L)
                    {
                        break;
                    }
                    int count = (int)Math.Min(available, (long)(buffer.Length - done));
                    reader2.Read(buffer, done, count);
                    done += count;
                }
            }
        }

        void IDisposable.Dispose()
        {
            this.mUncompressor?.Dispose();
            // Clearing the field makes later getReader calls use the block path instead of the
            // released stream.
            this.mUncompressor = null;
        }

        private struct Slice : IComparable<Slice>
        {
            internal long Start, End;
            internal DTBLOCKV4 DTBlock;

            int IComparable<Slice>.CompareTo(Slice s)
            {
                // Non-overlapping ranges order by position. Overlapping ones compare equal, and
                // BinarySearch depends on that to find a point key.
                if (this.End < s.Start) return -1;
                if (this.Start > s.End) return 1;
                return 0;
            }
        }
    }
}
