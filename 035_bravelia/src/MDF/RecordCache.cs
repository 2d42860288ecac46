/*
 * Collects the raw records of one channel group in a temporary file, then exposes them through an
 * MDFReader4. AddRecord creates the file on first use and increments the group's RecordCount for
 * each complete record. Finish closes the file and opens the reader, and Dispose removes the file.
 */
using System;
using System.IO;

namespace bravelia.MDF
{
    internal sealed class RecordCache : IDisposable
    {
        #region Fields
        private string tempFileName;
        private BinaryWriter bw;
        internal readonly ICGBLOCK ChannelGroup;
        private MDFReader4 reader;
        #endregion Fields

        #region Constructors
        internal RecordCache(ICGBLOCK channelGroup)
        {
            ChannelGroup = channelGroup;
        }
        #endregion Constructors

        #region Properties
        internal MDFReader4 Reader { get => reader; private set => reader = value; }
        #endregion Properties

        #region Methods
        /// <summary>
        /// Returns false without counting when fewer than recordSize bytes remain, so RecordCount
        /// counts only complete records. Because recordSize is cast to int, a record is limited to
        /// int.MaxValue bytes.
        /// </summary>
        internal bool AddRecord(BinaryReader br, long recordSize)
        {
            if (bw == null)
            {
                tempFileName = Path.GetTempFileName();
                bw = new BinaryWriter(new FileStream(tempFileName, FileMode.Create, FileAccess.Write, FileShare.Read));
            }
            byte[] record = br.ReadBytes((int)recordSize);
            if (record.Length < recordSize)
                return false;
            bw.Write(record);
            ChannelGroup.RecordCount++;
            return true;
        }

        /// <summary>
        /// False means no record was ever added, so no file exists and Reader stays null.
        /// </summary>
        internal bool Finish()
        {
            if (bw == null)
                return false;
            bw.Dispose();
            bw = null;
            Reader = new MDFReader4(tempFileName, true);
            return true;
        }

        public void Dispose()
        {
            bw?.Dispose();
            Reader?.Dispose();
            if (!String.IsNullOrEmpty(tempFileName))
                File.Delete(tempFileName);
        }
        #endregion Methods
    }
}
