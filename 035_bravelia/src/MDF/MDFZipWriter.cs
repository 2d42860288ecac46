/*
 * Buffers records in a temporary file and, once finished, can replace that file with a
 * zlib-wrapped compressed copy built by MDFReader4.CompressDataBlock. Write appends records.
 * Finish records the uncompressed size, closes the writer, and compresses either on the calling
 * thread or on the thread pool; Done marks that TempFileName is final. The BinaryWriter object is
 * also the lock shared by Finish, compress and Dispose.
 */
using bravelia.MDF.V4;
using System;
using System.IO;
using System.Threading;

namespace bravelia.MDF
{
    internal sealed class MDFZipWriter : IDisposable
    {
        #region Fields

        private BinaryWriter bw;
        private readonly ZipType zipType;
        private readonly uint zipParameter;
        private string tempFileName;
        private long uncompressedSize;
        private bool done;

        #endregion Fields

        #region Constructors

        public MDFZipWriter(ZipType type = ZipType.None, uint parameter = 0)
        {
            TempFileName = Path.GetTempFileName();

            this.zipType = type;
            this.zipParameter = parameter;

            bw = new BinaryWriter(new FileStream(TempFileName, FileMode.Create, FileAccess.Write, FileShare.None));
        }
        /// <summary>
        /// Copies only the compression settings from zw; the new instance gets its own empty temp
        /// file.
        /// </summary>
        public MDFZipWriter(MDFZipWriter zw)
        {
            TempFileName = Path.GetTempFileName();

            this.zipType = zw.ZipType;
            this.zipParameter = zw.ZipParameter;

            bw = new BinaryWriter(new FileStream(TempFileName, FileMode.Create, FileAccess.Write, FileShare.None));
        }
        #endregion Constructors

        #region Properties
        public ZipType ZipType => zipType;
        public uint ZipParameter => zipParameter;
        public string TempFileName { get => tempFileName; private set => tempFileName = value; }
        public long UncompressedSize { get => uncompressedSize; private set => uncompressedSize = value; }
        public bool Done { get => done; private set => done = value; }
        public long Position => bw.BaseStream.Position;
        #endregion Properties

        #region Methods
        /// <summary>
        /// Writes an 8-byte double followed by the first length bytes of bytes, with no separator
        /// or length prefix.
        /// </summary>
        public void Write(double value, byte[] bytes, int length)
        {
            bw.Write(value);
            bw.Write(bytes, 0, length);
        }

        /// <summary>
        /// Runs under the bw lock, so Finish and Dispose wait for it. On success, TempFileName
        /// switches to the compressed file and the uncompressed file is deleted. On any failure,
        /// the partial zip file is removed and TempFileName keeps the uncompressed data. Done is
        /// set either way.
        /// </summary>
        private void compress(object state)
        {
            lock(bw)
            {
                string zipTemp = null;
                try
                {
                    zipTemp = Path.GetTempFileName();

                    using (BinaryWriter zipBw = new BinaryWriter(new FileStream(zipTemp, FileMode.Create, FileAccess.Write, FileShare.None, bravelia.Helpers.Constants.FILE_CACHE)))
                    {
                        MemoryStream compressed = MDFReader4.CompressDataBlock(this, ZipType, ZipParameter);
                        compressed.CopyTo(zipBw.BaseStream, 1024 * 1024);
                    }

                    try
                    {
                        File.Delete(TempFileName);
                    }
                    catch
                    {

                    }
                    TempFileName = zipTemp;
                }
                catch
                {
                    try
                    {
                        if (zipTemp != null && zipTemp != TempFileName)
                            File.Delete(zipTemp);
                    }
                    catch
                    {

                    }
                }
                finally
                {
                    Done = true;
                }
            }
           
        }

        /// <summary>
        /// Calls made after Done return at once. In async mode, compress sets Done later, so
        /// callers must wait for Done before using TempFileName. UncompressedSize is valid as soon
        /// as Finish returns.
        /// </summary>
        public void Finish(bool compressAsync = false)
        {
            lock (bw)
            {
                if (Done)
                    return;
                bw.Flush();
                UncompressedSize = bw.BaseStream.Position;
                bw.Close();

                if (ZipType != ZipType.None)
                {
                    if (compressAsync)
                    {
                        ThreadPool.QueueUserWorkItem(new WaitCallback(compress), null);
                        return;
                    }
                    compress(null);
                }
                Done = true;
            }
        }
        /// <summary>
        /// Waits on the lock for a compression that is running, then deletes whatever file
        /// TempFileName names at that moment. Any exception is swallowed.
        /// </summary>
        public void Dispose()
        {
            try
            {
                lock (bw)
                {
                    bw.Close();
                }
                if (File.Exists(TempFileName))
                    File.Delete(TempFileName);
            }
            catch
            {

            }
        }

        #endregion Methods

    }
}
