/*
 * Models an MDF 4 header-list block that starts a chain of data lists. The reading constructor
 * reads the 16-bit flags and the zip type, then walks the data list chain from link 0, passing the
 * shared reader by ref; a visited-address set stops the walk on a repeated address. writeBlock
 * writes only this header, with its single link pointing directly after itself, so the first data
 * list must be written immediately after it.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    public sealed class HLBLOCKV4 : BLOCKBASEV4
    {
        #region Fields

        readonly DataBlockFlags flags;
        readonly ZipType zipType;
        readonly List<DLBLOCKV4> dLBlocks = new List<DLBLOCKV4>();
        #endregion Fields

        #region Ctors

        internal HLBLOCKV4(BinaryReader br, ref MDFReader4 mReader)
        {
            readHeader(br);

            flags = (DataBlockFlags)br.ReadUInt16();
            zipType = (ZipType)br.ReadByte();

            // read DL blocks
            long dataPtr = this.links[0];
            var visitedDL = new HashSet<long>();
            while (dataPtr > 0 && visitedDL.Add(dataPtr))
            {
                br.BaseStream.Position = dataPtr;
                DLBLOCKV4 b = new DLBLOCKV4(br, ref mReader);
                DLBlocks.Add(b);
                dataPtr = b.nextDLAddress;
            }
        }

        /// <summary>
        /// The block is 40 bytes with one link, the first data list.
        /// </summary>
        public HLBLOCKV4(ZipType zipType, DataBlockFlags flags = DataBlockFlags.EqualLength)
            : base("HL", 40, 1)
        {
            this.zipType = zipType;
            this.flags = flags;
        }
        #endregion Ctors

        #region Properties

        [Category("Data")]
        public DataBlockFlags Flags => flags;

        [Category("Data")]
        public ZipType ZipType => zipType;

        [Category("Data.Link")]
        public List<DLBLOCKV4> DLBlocks => dLBlocks;

        #endregion Properties

        #region Methods
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long result = bw.BaseStream.Position;    // block address

            base.writeBlock(bw, isLast);

            // next DL block address
            bw.Write(result + BlockSize);
            // Flags are written as 16 bits here, while DLBLOCKV4 writes its flags as one byte.
            bw.Write((ushort)Flags);
            bw.Write((byte)ZipType);
            bw.Write((byte)0);                  // reserved
            bw.Write(0U);                       // reserved
            return result;
        }
        #endregion Methods
    }
}
