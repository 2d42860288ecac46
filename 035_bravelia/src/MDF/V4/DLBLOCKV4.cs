/*
 * Models an MDF 4 data list block, which lists the data blocks of one chunk and links to the next
 * list. The reading constructor reads the flags, count and equal length, then follows links 1
 * onward. DT blocks are offered to the reader's cache when a reader exists. DZ blocks are always
 * unzipped, and a reader is created if none was given; it is passed by ref, so the caller sees it.
 * For a new block, writeDataInfo supplies the equal length and the data addresses that writeBlock
 * writes.
 */
using System.Collections.Generic;
using System.IO;

namespace bravelia.MDF.V4
{
    public sealed class DLBLOCKV4 : BLOCKBASEV4
    {
        #region Fields

        /// <summary>
        /// Comes from link 0; HLBLOCKV4 follows this chain.
        /// </summary>
        internal long nextDLAddress;
        private List<long> _offsets;
        readonly DataBlockFlags flags;
        readonly uint count;
        ulong _equalLength = 0;
        readonly List<BLOCKBASEV4> _dataBlocks = new List<BLOCKBASEV4>();

        #endregion Fields

        #region Ctors

        internal DLBLOCKV4(BinaryReader br, ref MDFReader4 reader)
        {
            readHeader(br);

            nextDLAddress = this.links[0];
            flags = (DataBlockFlags)br.ReadByte();
            br.ReadUInt16();    // reserved
            br.ReadByte();
            count = br.ReadUInt32();
            EqualLength = br.ReadUInt64();

            for (int i = 1; i < this.links.Length; i++)
            {
                long address = this.links[i];
                if (address <= 0)
                    continue;

                // Reads the generic header only to learn the ID, then rewinds so the specific
                // block constructor reads the header again.
                br.BaseStream.Position = address;
                var b = new BLOCKBASEV4(br);
                br.BaseStream.Position = address;

                switch (b.Id)
                {
                    case "DT":
                        var dtb = new DTBLOCKV4(br);
                        DataBlocks.Add(dtb);
                        reader?.CopyDT(dtb, br); // optionally cache
                        break;
                    case "DZ":
                        var zipped = new DZBLOCKV4(br, out byte[] data);
                        DataBlocks.Add(zipped);
                        if (reader == null)
                            reader = new MDFReader4();
                        reader.UnzipDT(zipped, data);
                        break;
                    // Blocks with any other ID are skipped.
                    default:
                        break;
                }

            }
        }

        /// <summary>
        /// The size is 48 bytes plus 8 per data link; link 0 is the next list. For example, count 3
        /// gives 72 bytes and 4 links.
        /// </summary>
        public DLBLOCKV4(DataBlockFlags flags, int count)
            : base("DL", 48 + 8 * count, 1 + count)
        {
            this.count = (uint)count;
            this.flags = flags;

            _offsets = new List<long>();
        }

        #endregion Ctors

        #region Properties

        public DataBlockFlags Flags => flags;
        public uint Count => count;
        public ulong EqualLength { get => _equalLength; private set => _equalLength = value; }
        public List<BLOCKBASEV4> DataBlocks => _dataBlocks;

        #endregion Properties
        #region Methods
        internal void writeDataInfo(ulong length, ref long[] addresses)
        {
            EqualLength = length;
            // Each stored address is written as one link after the next-list link, so the number
            // of addresses should match count.
            _offsets.AddRange(addresses);
        }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long result = bw.BaseStream.Position;    // block address

            // For a list that is not last, the next list is assumed to follow directly after this
            // block.
            if (!isLast)
                nextDLAddress = bw.BaseStream.Position + BlockSize;

            base.writeBlock(bw);

            if (this.links == null)
            {
                bw.Write(nextDLAddress);
                foreach (var o in _offsets)
                    bw.Write(o);
            }

            bw.Write((byte)Flags);
            // Three reserved zero bytes.
            bw.Write((ushort)0);
            bw.Write((byte)0);
            bw.Write(Count);
            bw.Write(EqualLength);
            return result;
        }
        #endregion Methods
    }
}
