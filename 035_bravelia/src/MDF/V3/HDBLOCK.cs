/*
 * Represents the header block of an MDF version 3 file. One constructor parses it from a reader
 * placed at the block, follows the data group chain and loads the comment and program-data text
 * blocks; the other builds it from values so it can be written. Author, project and similar fields
 * are kept as fixed-width byte arrays and decoded with MDFReader.encodingFoundInIDBLOCK when read.
 * writeBlock first writes the text and data group blocks after the header area, then seeks back to
 * 64 and writes the header with the offsets it just recorded.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;
using bravelia.ASAP2.Properties;

namespace bravelia.MDF.V3
{
    public sealed class HDBLOCK : BLOCKBASE, IHDBLOCK, IDisposable
    {
        private uint mCommentOffset;
        private uint mProgramDataOffset;
        private uint mFirstDGOffset;
        private byte[] mDate;
        private byte[] mTime;
        private byte[] mAuthor;
        private byte[] mOrganization;
        private byte[] mProject;
        private byte[] mSubject;
        private ulong mTimeStamp;
        private byte[] mTimerID;
        private readonly Int16 mUTCOffset;
        private readonly TimeQualityType mTimeQuality;
        private string mComment;
        private string mProgramSpecificData;
        private readonly List<IDGBLOCK> mDGBlocks;

        internal HDBLOCK(IIDBLOCK parent, BinaryReader br, IDictionary<long, IMDFBlock> references, BYTEORDER_TYPE byteOrder, Encoding encoding)
        {
            mComment = string.Empty;
            mProgramSpecificData = string.Empty;
            mDGBlocks = new List<IDGBLOCK>();

            Parent = parent;
            long startPos = br.BaseStream.Position;
            readData(br);
            // The three link offsets come in this order: first data group, comment text,
            // program-specific text.
            mFirstDGOffset = br.ReadUInt32();
            mCommentOffset = br.ReadUInt32();
            mProgramDataOffset = br.ReadUInt32();
            // The stored data group count is discarded; the groups are found by walking the chain
            // from mFirstDGOffset instead.
            br.ReadUInt16();// number of data groups
            mDate = new byte[10];
            br.Read(mDate, 0, mDate.Length);
            mTime = new byte[8];
            br.Read(mTime, 0, mTime.Length);
            mAuthor = new byte[32];
            br.Read(mAuthor, 0, mAuthor.Length);
            mOrganization = new byte[32];
            br.Read(mOrganization, 0, mOrganization.Length);
            mProject = new byte[32];
            br.Read(mProject, 0, mProject.Length);
            mSubject = new byte[32];
            br.Read(mSubject, 0, mSubject.Length);
            // The fixed fields after readData total 160 bytes and the optional ones 44. Each
            // optional field is read only while the bytes consumed since startPos are below
            // BlockSize, so a shorter header leaves it at its default and mTimerID at null.
            if (br.BaseStream.Position - startPos < BlockSize)
                mTimeStamp = br.ReadUInt64();
            if (br.BaseStream.Position - startPos < BlockSize)
                mUTCOffset = br.ReadInt16();
            if (br.BaseStream.Position - startPos < BlockSize)
                mTimeQuality = (TimeQualityType)br.ReadUInt16();
            if (br.BaseStream.Position - startPos < BlockSize)
            {
                mTimerID = new byte[32];
                br.Read(mTimerID, 0, mTimerID.Length);
            }

            // A zero pointer ends the chain, and the visited set stops the loop if a NextDataGroup
            // link points back to an offset already read.
            long dgPointer = mFirstDGOffset;
            var visitedDGPointers = new HashSet<long>();
            while (dgPointer > 0 && visitedDGPointers.Add(dgPointer))
            {
                br.BaseStream.Position = dgPointer;
                var dg = new DGBLOCK(this, br, references, byteOrder, encoding);
                // Each group is recorded in references under its file offset, so the rest of the
                // reader can look it up by pointer.
                references[dgPointer] = dg;
                // One DG block can yield several entries through getDataGroups, and all of them
                // are added.
                DGBlocks.AddRange(dg.getDataGroups());
                dgPointer = dg.NextDataGroup;
            }
            Comment = new TXBLOCK(br, mCommentOffset, encoding).Text;
            ProgramSpecificData = new TXBLOCK(br, mProgramDataOffset, encoding).Text;
        }

        internal HDBLOCK(DateTime dateTime, TimeQualityType timeQuality, string _author, string _organization,
            string _project, string _subject, string comment, string programSpecificData = "") : base("HD", 208)
        {
            mComment = string.Empty;
            mProgramSpecificData = string.Empty;
            mDGBlocks = new List<IDGBLOCK>();

            // The date is stored with colons; the Date property swaps them for dots so
            // RecordingTime can parse it as dd.MM.yyyy.
            mDate = Encoding.ASCII.GetBytes(dateTime.ToString("dd:MM:yyyy", CultureInfo.InvariantCulture));
            mTime = Encoding.ASCII.GetBytes(dateTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture));
            TimeSpan ts = dateTime.Subtract(Common.Epoch);
            // A tick is 100 ns, so ticks times 100 gives nanoseconds since Common.Epoch. For
            // example, one second is 10,000,000 ticks, which is stored as 1,000,000,000.
            mTimeStamp = (ulong)(ts.Ticks * 100);
            // BaseUtcOffset is the local zone's standard offset, rounded to whole hours. It does
            // not depend on dateTime and ignores daylight saving.
            mUTCOffset = Convert.ToInt16(Math.Round(TimeZoneInfo.Local.BaseUtcOffset.TotalHours));
            mTimeQuality = timeQuality;
            Common.setStringBytes(out mAuthor, 32, _author, true);
            Common.setStringBytes(out mOrganization, 32, _organization, true);
            Common.setStringBytes(out mProject, 32, _project, true);
            Common.setStringBytes(out mSubject, 32, _subject, true);
            Common.setStringBytes(out mTimerID, 32, Resources.strMDFRefTime, true);
            Comment = comment;
            ProgramSpecificData = programSpecificData;
        }

        [Category("Data")]
        public DateTime RecordingTime
        {
            get
            {
                // A nonzero timestamp wins. Otherwise the text date and time are parsed, and if
                // that fails the result is Common.Epoch, because mTimeStamp is zero.
                if (mTimeStamp > 0)
                    return TimeStamp;
                if (DateTime.TryParseExact($"{Date} {Time}", "dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, out DateTime res))
                    return res;
                return TimeStamp;
            }
        }

        [Category("Data")]
        [ReadOnly(false)]
        public string Author { get => Common.getEncodedString(mAuthor, MDFReader.encodingFoundInIDBLOCK); set => Common.setStringBytes(out mAuthor, 32, value, true); }

        [Category("Data")]
        [ReadOnly(false)]
        public string Organization { get => Common.getEncodedString(mOrganization, MDFReader.encodingFoundInIDBLOCK); set => Common.setStringBytes(out mOrganization, 32, value, true); }

        [Category("Data")]
        [ReadOnly(false)]
        public string Project { get => Common.getEncodedString(mProject, MDFReader.encodingFoundInIDBLOCK); set => Common.setStringBytes(out mProject, 32, value, true); }

        [Category("Data")]
        [ReadOnly(false)]
        public string Subject { get => Common.getEncodedString(mSubject, MDFReader.encodingFoundInIDBLOCK); set => Common.setStringBytes(out mSubject, 32, value, true); }

        [Browsable(false)]
        public string Date => Common.getEncodedString(mDate, MDFReader.encodingFoundInIDBLOCK).Replace(':', '.');

        [Browsable(false)]
        public string Time => Common.getEncodedString(mTime, MDFReader.encodingFoundInIDBLOCK);

        /// <summary>
        /// This reverses the constructor's scaling; integer division drops any part below 100 ns.
        /// </summary>
        [Browsable(false)]
        public DateTime TimeStamp => Common.Epoch.AddTicks((long)(mTimeStamp / 100));

        [Category("Data")]
        public Int16 UTCOffset => mUTCOffset;

        [DisplayName("Time quality")]
        [Category("Data")]
        public TimeQualityType TimeQuality => mTimeQuality;

        [Category("Data")]
        public string TimerID => Common.getEncodedString(mTimerID, MDFReader.encodingFoundInIDBLOCK);

        [Category("Data")]
        public string Comment { get => mComment; set { mComment = value; } }

        [Category("Data")]
        public string ProgramSpecificData { get => mProgramSpecificData; set { mProgramSpecificData = value; } }

        [Browsable(false)]
        public List<IDGBLOCK> DGBlocks => mDGBlocks;

        /// <summary>
        /// Falls back to the base name when the project field decodes to an empty string.
        /// </summary>
        [Browsable(false)]
        public override string Name => string.IsNullOrEmpty(Project) ? base.Name : Project;

        public override Int64 writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // The dependent blocks are written first, starting right after the header area. Each
            // offset is taken from the stream position just before its block is written.
            bw.BaseStream.Position = 64 + BlockSize;
            if (!string.IsNullOrEmpty(Comment))
            {
                mCommentOffset = (uint)bw.BaseStream.Position;
                new TXBLOCK(Comment).writeBlock(bw, true);
            }
            else
                mCommentOffset = 0;
            if (!string.IsNullOrEmpty(ProgramSpecificData))
            {
                mProgramDataOffset = (uint)bw.BaseStream.Position;
                new TXBLOCK(ProgramSpecificData).writeBlock(bw, true);
            }
            else
                mProgramDataOffset = 0;
            // The first data group starts where the text blocks ended. Only the last group gets
            // isLast true.
            mFirstDGOffset = (uint)(DGBlocks.Count > 0 ? bw.BaseStream.Position : 0);
            for (int i = 0; i < DGBlocks.Count; i++)
                DGBlocks[i].writeBlock(bw, i == DGBlocks.Count - 1);
            // The header is written only after every offset it stores is known.
            bw.BaseStream.Position = 64;
            base.writeBlock(bw, true);
            bw.Write(mFirstDGOffset);
            bw.Write(mCommentOffset);
            bw.Write(mProgramDataOffset);
            bw.Write((UInt16)DGBlocks.Count);
            bw.Write(mDate);
            bw.Write(mTime);
            bw.Write(mAuthor);
            bw.Write(mOrganization);
            bw.Write(mProject);
            bw.Write(mSubject);
            if (bw.BaseStream.Position - 64 < BlockSize)
                bw.Write(mTimeStamp);
            if (bw.BaseStream.Position - 64 < BlockSize)
                bw.Write(UTCOffset);
            if (bw.BaseStream.Position - 64 < BlockSize)
                bw.Write((UInt16)TimeQuality);
            // mTimerID is null when it was read from a header too short to hold it, so nothing is
            // written in that case.
            if (bw.BaseStream.Position - 64 < BlockSize && mTimerID != null)
                bw.Write(mTimerID);

            // Returns the header's fixed position, not the end of what was written.
            return 64;
        }

        /// <summary>
        /// Disposes each data group held in DGBlocks.
        /// </summary>
        void IDisposable.Dispose() { foreach (var dg in DGBlocks) dg.Dispose(); }
    }
}
