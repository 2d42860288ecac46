using System;
using System.IO;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Collects the records of one channel group out of an unsorted data group, so the group gets
    /// a data group of its own (see DGBLOCKV4.resort). Each record keeps its record ID.
    /// </summary>
    internal sealed class ResortGroup : IExpander
    {
        private readonly MemoryStream mData = new MemoryStream();
        private readonly int mRecordIdBytes;
        private ulong mCount;

        internal ResortGroup(CGBLOCKV4 cg)
        {
            Representative = cg;
            mRecordIdBytes = (int)cg.DGBlock.RecordIDType;
        }

        /// <summary>
        /// The channel group moved to the new data group.
        /// </summary>
        internal ICGBLOCK Representative { get; }

        /// <summary>
        /// Reads one record of recordSize bytes (after its ID); false at the end of the data.
        /// </summary>
        internal bool add(BinaryReader r, long recordSize)
        {
            byte[] record = r.ReadBytes((int)recordSize);
            if (record.Length < recordSize)
                return false;
            mData.Write(BitConverter.GetBytes(Representative.RecordID), 0, mRecordIdBytes);
            mData.Write(record, 0, record.Length);
            mCount++;
            return true;
        }

        /// <summary>
        /// Sets the group's record count; true if it holds records.
        /// </summary>
        internal bool calcRecordCount()
        {
            ((CGBLOCKV4)Representative).RecordCount = mCount;
            return mCount > 0;
        }

        MDFReader4 IExpander.createUncompressor()
        {
            var reader = new MDFReader4();
            mData.Position = 0;
            reader.CopyDT(new DTBLOCKV4(mData.Length), new BinaryReader(mData));
            reader.Finish(false);
            return reader;
        }
    }
}
