/*
 * Gives random-access binary reading over MDF data. The data is either a file on disk or a
 * temporary file built by copying or decompressing data blocks into it. The parameterless
 * constructor opens a temporary write stream; UnzipDT and CopyDT append to it, and Finish closes
 * it and reopens the same file for reading, after which BinaryReader is usable. Static helpers
 * inflate and transpose compressed blocks, and they also build compressed blocks with a trailing
 * Adler-32 checksum for MDFZipWriter. Dispose releases the reader, any memory map and the temp
 * file.
 */
using bravelia.Helpers;
using bravelia.MDF.V4;
using System;
using System.IO;
using System.IO.MemoryMappedFiles;
using System.IO.Compression;

namespace bravelia.MDF
{
    internal sealed class MDFReader4 : IDisposable
    {
        #region Fields
        private BinaryReader br;
        /// <summary>
        /// Set through the out argument in getBinaryReader when memory mapping is used; disposed in
        /// Dispose.
        /// </summary>
        private MemoryMappedFile memoryMappedFile;
        private string tempFileName;
        /// <summary>
        /// Write target for the assembled data; it is non-null only between the parameterless
        /// constructor and Finish.
        /// </summary>
        private Stream unzipped;
        #endregion Fields

        #region Constructors
        internal MDFReader4(string fileName, bool memoryMapped = true)
        {
            setBinaryReader(getBinaryReader(fileName, memoryMapped));
        }
        /// <summary>
        /// Creates the temporary file with a 4 MiB write buffer; BinaryReader stays null until
        /// Finish.
        /// </summary>
        internal MDFReader4()
        {
            tempFileName = Path.GetTempFileName();
            unzipped = new FileStream(tempFileName, FileMode.Create, FileAccess.Write, FileShare.None, 4194304);
        }
        #endregion Constructors

        #region Properties

        internal BinaryReader BinaryReader { get => br; private set => br = value; }
        #endregion Properties

        #region Methods

        private void setBinaryReader(BinaryReader reader) => BinaryReader = reader;

        internal long CurrentPosition
        {
            get => BinaryReader.BaseStream.Position;
            set => BinaryReader.BaseStream.Position = value;
        }

        internal void UnzipDT(DZBLOCKV4 dz, byte[] rawData) => UnzipDataForMMF(dz, rawData, unzipped);
        /// <summary>
        /// Copies exactly dt.Size bytes from br in chunks of at most 64 KiB, so 150000 bytes go as
        /// 65536, 65536 and 18928. A short read throws EndOfStreamException, so a truncated block
        /// never passes on as partial data.
        /// </summary>
        internal void CopyDT(DTBLOCKV4 dt, BinaryReader br)
        {            ///copy data part
            long dataCopied = 0;
            while (dt.Size > dataCopied)
            {
                int toCopy = (int)Math.Min(dt.Size - dataCopied, 1024 * 64);
                byte[] chunk = br.ReadBytes(toCopy);
                if (chunk.Length < toCopy)
                    throw new EndOfStreamException("Unexpected end of data block.");
                unzipped.Write(chunk, 0, toCopy);
                dataCopied += toCopy;
            }
        }

        /// <summary>
        /// Must follow all UnzipDT and CopyDT calls. After the write stream is closed, the temp
        /// file is reopened read-only with FileShare.None.
        /// </summary>
        internal void Finish(bool memoryMapped = true)
        {
            unzipped.Dispose();
            unzipped = null;
            setBinaryReader(getBinaryReader(tempFileName, memoryMapped));
        }

        /// <summary>
        /// With memoryMapped set, the stream comes from a helper that also hands back the
        /// MemoryMappedFile; otherwise a plain FileStream is opened for random access.
        /// </summary>
        private BinaryReader getBinaryReader(string fileName, bool memoryMapped = true) => 
            new BinaryReader(memoryMapped ? fileName.tryGetMemoryMappedStream(out memoryMappedFile) :
            new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.None, 8, FileOptions.RandomAccess));

        public void Dispose()
        {
            BinaryReader?.Dispose();
            setBinaryReader(null);
            memoryMappedFile?.Dispose();
            memoryMappedFile = null;
            unzipped?.Dispose();
            unzipped = null;
            // Deleting the temp file is best-effort, so a failed deletion does not throw out of
            // Dispose.
            try
            {
                if (!String.IsNullOrEmpty(tempFileName) && File.Exists(tempFileName))
                    File.Delete(tempFileName);
            }
            catch
            {

            }
        }

        /// <summary>
        /// Treats the first columns × rows bytes as a row-major table of rows rows, each columns
        /// bytes wide, and writes it column by column. For columns 3, rows 2 and bytes 0..5, the
        /// output is 0,3,1,4,2,5. Bytes past columns × rows are appended unchanged.
        /// </summary>
        private static void transpose(ref byte[] data, uint columns, uint rows, Stream target)
        {
            for (uint column = 0; column < columns; column++)
                for (uint row = 0; row < rows; row++)
                    target.WriteByte(data[(int)(row * columns + column)]);

            int transposedLength = (int)(columns * rows);
            if (data.Length > transposedLength)
                target.Write(data, transposedLength, data.Length - transposedLength);
        }

        /// <summary>
        /// Copies at most limit bytes, stops early when the source ends, and returns the number of
        /// bytes copied.
        /// </summary>
        private static long copyLimited(Stream source, Stream target, long limit)
        {
            byte[] buffer = new byte[81920];
            long total = 0;
            while (total < limit)
            {
                int read = source.Read(buffer, 0, (int)Math.Min(buffer.Length, limit - total));
                if (read <= 0)
                    break;
                target.Write(buffer, 0, read);
                total += read;
            }
            return total;
        }

        /// <summary>
        /// Skips the zlib header bytes at the start of rawData and raw-inflates the rest, writing
        /// at most dz.Size bytes to target. Any ZipType other than the two handled cases writes
        /// nothing.
        /// </summary>
        internal static void UnzipDataForMMF(DZBLOCKV4 dz, byte[] rawData, Stream target)
        {
            long size = dz.Size;
            if (size < 0)
                throw new InvalidDataException("Invalid uncompressed data length.");
            int headerLength = Constants.ZLIB_HEADER.Length;
            using (MemoryStream ms = new MemoryStream(rawData, headerLength, rawData.Length - headerLength))
            using (DeflateStream deflate = new DeflateStream(ms, CompressionMode.Decompress))
            {
                switch (dz.ZipType)
                {
                    // The inflated bytes are buffered, then rearranged with dz.ZipParameter as the
                    // row count and size / ZipParameter as the column count. Size 10 with
                    // parameter 4 gives 2 columns, so 8 bytes are transposed and the last 2 are
                    // appended as they are.
                    case ZipType.TransposeAndDeflate:
                        // Zero would cause a division by zero in the column count.
                        if (dz.ZipParameter == 0)
                            throw new InvalidDataException("Invalid zip parameter.");
                        // The whole block must fit in one byte array, so sizes above int.MaxValue
                        // are rejected.
                        if (size > int.MaxValue)
                            throw new InvalidDataException("Invalid uncompressed data length.");
                        using (MemoryStream inflated = new MemoryStream())
                        {
                            copyLimited(deflate, inflated, size);
                            byte[] data = inflated.ToArray();
                            uint columns = (uint)(size / dz.ZipParameter);
                            // Keeps transpose from indexing past the inflated data when the stream
                            // ended before size bytes.
                            if ((long)columns * dz.ZipParameter > data.Length)
                                throw new InvalidDataException("Uncompressed data is shorter than expected.");
                            transpose(ref data, columns, dz.ZipParameter, target);
                        }
                        break;
                    case ZipType.Deflate:
                        copyLimited(deflate, target, size);
                        break;
                }
            }
        }

        /// <summary>
        /// Produces raw deflate output with no zlib header or checksum. Closing the DeflateStream
        /// flushes its final block before ms is read.
        /// </summary>
        private static byte[] compress(byte[] uncompressed)
        {
            using (MemoryStream ms = new MemoryStream())
            using (DeflateStream deflate = new DeflateStream(ms, CompressionMode.Compress))
            {
                deflate.Write(uncompressed, 0, uncompressed.Length);
                deflate.Close();
                return ms.ToArray();
            }
        }

        /// <summary>
        /// Reads the writer's whole temp file and transposes it if asked. It returns a stream
        /// positioned at 0 that holds the zlib header, the deflated bytes and a 4-byte Adler-32
        /// checksum.
        /// </summary>
        internal static MemoryStream CompressDataBlock(MDFZipWriter writer, ZipType zipType, uint zipParameter)
        {
            MemoryStream result = new MemoryStream();
            result.Write(Constants.ZLIB_HEADER, 0, Constants.ZLIB_HEADER.Length);
            using (FileStream fs = new FileStream(writer.TempFileName, FileMode.Open, FileAccess.Read, FileShare.None))
            {
                byte[] data = new byte[fs.Length];
                fs.Read(data, 0, data.Length);
                if (zipType == ZipType.TransposeAndDeflate)
                {
                    MemoryStream transposed = new MemoryStream();
                    // Passes zipParameter as the column count, which mirrors the row count used in
                    // UnzipDataForMMF. The transposed bytes overwrite data in place because the
                    // lengths match.
                    transpose(ref data, zipParameter, (uint)(data.Length / zipParameter), transposed);
                    transposed.Position = 0;
                    transposed.Read(data, 0, data.Length);
                }
                byte[] compressed = compress(data);
                result.Write(compressed, 0, compressed.Length);

                // The checksum covers the bytes fed to deflate, that is, the data after
                // transposition.
                Adler32Computer adler = new Adler32Computer();
                adler.Update(data, 0, data.Length);
                uint checksum = (uint)adler.Checksum;
                // The checksum is written as 4 bytes through numToArray, which sets the byte
                // order.
                result.Write(((long)checksum).numToArray(4), 0, 4);
                result.Position = 0;
                return result;
            }
        }
        #endregion Methods
    }
}
