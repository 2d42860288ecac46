/*
 * Reads and writes an SR block of an MDF version 3 file, which holds a next-block link, a data
 * link, a reduced sample count and a time interval length. It writes no linked blocks of its own,
 * so writeBlock points nextBlockLink directly after itself.
 */
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V3
{
    public sealed class SRBLOCK : BLOCKBASE, ISRBLOCK
    {
        internal uint nextBlockLink;
        private uint dataBlockLink;

        /// <summary>
        /// Expects br at the block start. The sample count is a 32-bit field widened to ulong.
        /// </summary>
        internal SRBLOCK(BinaryReader br)
        {
            this.readData(br);
            this.nextBlockLink = br.ReadUInt32();
            this.dataBlockLink = br.ReadUInt32();
            this.nrOfRedSamples = br.ReadUInt32();
            this.lenOfTimeInt = br.ReadDouble();
        }

        /// <summary>
        /// Size 24 leaves room for the 20 bytes of fields written after base.writeBlock. All fields
        /// stay 0.
        /// </summary>
        internal SRBLOCK() : base("SR", 24)
        {
        }

        [Category("Data"), DisplayName("Number of reduced samples")]
        public ulong NrOfRedSamples
        {
            get
            {
                return this.nrOfRedSamples;
            }
        }

        [Category("Data"), DisplayName("Length of time interval[s]")]
        public double LenOfTimeInt
        {
            get
            {
                return this.lenOfTimeInt;
            }
        }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long position = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;
            long offset = bw.BaseStream.Position;
            // With nothing linked to write, the next sibling follows directly after this block's
            // BlockSize bytes.
            if (!isLast)
            {
                this.nextBlockLink = (uint)offset;
            }
            else
            {
                this.nextBlockLink = 0;
            }
            bw.BaseStream.Position = position;
            base.writeBlock(bw, isLast);
            bw.Write(this.nextBlockLink);
            bw.Write(this.dataBlockLink);
            // Counts above uint.MaxValue lose their high bits in this cast.
            bw.Write((uint)this.NrOfRedSamples);
            bw.Write(this.LenOfTimeInt);
            bw.BaseStream.Position = offset;
            return position;
        }

        private readonly ulong nrOfRedSamples;
        private readonly double lenOfTimeInt;
    }
}
