/*
 * Two MDF 4 data block kinds: DT keeps its uncompressed bytes in place and records where they
 * start, and DZ describes compressed bytes by type, parameter and both sizes. The DZ reading
 * constructor hands the compressed payload back to its caller; DLBLOCKV4 passes it on to
 * MDFReader4.UnzipDT.
 */
using System;
using System.ComponentModel;
using System.Text;

namespace bravelia.MDF.V4
{
    public sealed class DTBLOCKV4 : BLOCKBASEV4
    {
        readonly long dataPosition;
        internal DTBLOCKV4(System.IO.BinaryReader br)
        {
            readHeader(br);
            // After the header the stream points at the first data byte, so the data can be read
            // later without parsing the block again.
            dataPosition = br.BaseStream.Position;
        }

        /// <summary>
        /// The block is a 24-byte header plus the data; size 1000 gives BlockSize 1024, and Size
        /// gives back 1000.
        /// </summary>
        internal DTBLOCKV4(long size) : base("DT", 24 + size, 0)
        {
        }

        public long Size => BlockSize - 24;
        public long BasePosition => dataPosition;
    }

    public sealed class DZBLOCKV4 : BLOCKBASEV4
    {
        readonly string zippedBlock;
        readonly ZipType zipType;
        readonly uint zipParameter;
        readonly long size;
        readonly ulong length;
        internal DZBLOCKV4(System.IO.BinaryReader br, out byte[] compressedData)
        {
            readHeader(br);
            // Two ASCII characters naming the original block type; the writing constructor
            // defaults to "DT".
            zippedBlock = Encoding.ASCII.GetString(br.ReadBytes(2));
            zipType = (ZipType)br.ReadByte();
            br.ReadByte();
            zipParameter = br.ReadUInt32();
            size = br.ReadInt64();
            length = br.ReadUInt64();
            switch (this.ZipType)
            {
                case ZipType.Deflate:
                case ZipType.TransposeAndDeflate:
                    // Lengths over int.MaxValue, or longer than the rest of the stream, throw
                    // before any read. With 100 bytes left, a length of 200 throws
                    // EndOfStreamException.
                    long available = br.BaseStream.Length - br.BaseStream.Position;
                    if (Length > int.MaxValue || available < 0 || Length > (ulong)available)
                        throw new System.IO.EndOfStreamException();
                    compressedData = br.ReadBytes((int)Length);
                    break;
                // Any other compression type throws NotSupportedException with the type name.
                default:
                    throw new NotSupportedException(this.ZipType.ToString());
            }
        }

        /// <summary>
        /// The block size is the 48 header bytes plus the compressed payload.
        /// </summary>
        public DZBLOCKV4(ulong compressedSize, long uncompressedSize, ZipType zipType, uint zipParameter, string blockType = "DT")
            : base("DZ", (long)(48 + compressedSize), 0)
        {
            size = uncompressedSize;
            length = compressedSize;
            zippedBlock = blockType;
            this.zipType = zipType;
            this.zipParameter = zipParameter;
        }

        #region Properties

        [Category("Data")]
        string zb => zippedBlock;

        [Category("Data")]
        public ZipType ZipType => zipType;

        [Category("Data")]
        public uint ZipParameter => zipParameter;

        public long Size => size;

        [Category("Data")]
        public ulong Length => length;

        #endregion Properties

        #region Methods

        public override long writeBlock(System.IO.BinaryWriter bw, bool isLast = true)
        {
            long result = bw.BaseStream.Position;    // block address
            base.writeBlock(bw, isLast);

            bw.Write(Encoding.ASCII.GetBytes(zb));
            bw.Write((byte)ZipType);
            // One reserved byte is stepped over, not written.
            bw.BaseStream.Position += 1;
            bw.Write(ZipParameter);
            bw.Write(size);
            bw.Write(length);
            return result;
        }
        #endregion Methods
    }
}
