using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
namespace bravelia.MDF.V4
{
    /// <summary>
    /// Header block of a version 4 file. It holds the start time, the time zone and DST offsets,
    /// the start angle and distance, the heads of the DG, FH, CH, AT and EV chains, and a comment
    /// link.
    /// </summary>
    public sealed class HDBLOCKV4 : BLOCKBASEV4, IHDBLOCK, IMDFComment, IMDFBlock, IMDFProgramSpecificData, IDisposable
    {
        private ulong mStartTime;
        private readonly TimeFlagsType mFlags;
        private readonly TimeQualityType mTimeQuality;

        /// <summary>
        /// Start angle in radiants (0.0... 2 PI). Must be supplied for RPM conversion.
        /// </summary>
        /// <remarks>
        /// Value NaN means no start angle is specified.
        /// </remarks>
        private readonly double mStartAngle;

        /// <summary>
        /// Start distance in meters (m). Must be supplied for GPS Speed conversion.
        /// </summary>
        /// <remarks>
        /// Value NaN means no start distance is specified.
        /// </remarks>
        private readonly double mStartDistance;

        /// <summary>
        /// List of DG blocks.
        /// </summary>
        private readonly List<IDGBLOCK> mDGBlocks;
        private readonly List<FHBLOCKV4> mFHBlocks;
        private readonly List<CHBLOCKV4> mCHBlocks;
        private readonly List<ATBLOCKV4> mATBlocks;
        private readonly List<EVBLOCKV4> mEVBlocks;
        private string mComment;
        private string mProgramSpecificData;

        /// <summary>
        /// Time zone offset in minutes.
        /// </summary>
        /// <remarks>
        /// The value is given as minutes that the local time in the PC was earlier than UTC. For example, a value of - 60 (min) is used for a time zone = UTC + 1 h.
        /// The time zone offset, for example, can be used to calculate the UTC time stamp from a local time stamp. Also, the local time stamp of the recording can be shown using the stored timezone. 
        /// The middle european time zone is normally stored as value 120 using daylight saving correction and 60 without correction.
        /// </remarks>
        private readonly short mUTCOffset;

        /// <summary>
        /// Daylight saving time (DST) offset in minutes for start time stamp.
        /// </summary>
        private readonly short mDstOffset;
        #region Internal functions
        /// <summary>
        /// Reads the header from the reader's current position. Link slots are 0 DG, 1 FH, 2 CH, 3
        /// AT, 4 EV and 5 comment, and any slot past 5 is ignored. DG, AT and EV blocks are put
        /// into references under their file position.
        /// </summary>
        internal HDBLOCKV4(IIDBLOCK parent, BinaryReader br, IDictionary<long, IMDFBlock> references)
        {
            // These stay NaN when the matching flag bit is clear, which means not specified.
            mStartAngle = double.NaN;
            mStartDistance = double.NaN;

            this.mDGBlocks = new List<IDGBLOCK>();
            this.mFHBlocks = new List<FHBLOCKV4>();
            this.mCHBlocks = new List<CHBLOCKV4>();
            this.mATBlocks = new List<ATBLOCKV4>();
            this.mEVBlocks = new List<EVBLOCKV4>();
            mComment = string.Empty;
            mProgramSpecificData = string.Empty;
            Parent = parent;
            readHeader(br);
            long fhLink = 0L;
            long chLink = 0L;
            long atLink = 0L;
            long evLink = 0L;
            long commentLink = 0L;
            long dgLink = 0L;
            for (int i = 0; i < this.links.Length; i++)
            {
                long link = this.links[i];
                if (i != 0)
                {
                    if (i != 1)
                    {
                        if (i != 2)
                        {
                            if (i != 3)
                            {
                                if (i != 4)
                                {
                                    if (i == 5)
                                    {
                                        commentLink = link;
                                    }
                                }
                                else
                                {
                                    evLink = link;
                                }
                            }
                            else
                            {
                                atLink = link;
                            }
                        }
                        else
                        {
                            chLink = link;
                        }
                    }
                    else
                    {
                        fhLink = link;
                    }
                }
                else
                {
                    dgLink = link;
                }
            }
            // The data section follows the links in this order: 8-byte start time in nanoseconds,
            // UTC offset and DST offset as 16-bit minutes, time flags, time quality,
            // angle/distance flags, a reserved byte, then two doubles.
            this.mStartTime = br.ReadUInt64();
            this.mUTCOffset = br.ReadInt16();
            this.mDstOffset = br.ReadInt16();
            this.mFlags = (TimeFlagsType)br.ReadByte();
            this.mTimeQuality = (TimeQualityType)br.ReadByte();
            byte flags = br.ReadByte();
            br.ReadByte(); // reserved
            // Bit 0 marks the start angle as valid. The double is present either way and must be
            // consumed so the distance field stays aligned.
            if ((flags & 1) > 0)
            {
                this.mStartAngle = br.ReadDouble();
            }
            else
            {
                br.ReadDouble();
            }
            // Bit 1 marks the start distance as valid. As with the angle, the double is always
            // read.
            if ((flags & 2) > 0)
            {
                this.mStartDistance = br.ReadDouble();
            }
            else
            {
                br.ReadDouble();
            }
            // One visited set serves all five chains. A position seen before ends the walk, so a
            // cyclic or cross-linked chain cannot loop forever. A block reachable from two chains
            // is read only once.
            var visited = new HashSet<long>();
            long dgPos = dgLink;
            while (dgPos > 0L && visited.Add(dgPos))
            {
                // Link values are absolute file positions.
                br.BaseStream.Position = dgPos;
                DGBLOCKV4 dg = new DGBLOCKV4(this, br, references);
                references[dgPos] = dg;
                // This adds every entry that getDGBlocks returns for one DG block, so a single
                // block can add more than one entry.
                this.DGBlocks.AddRange(dg.Resort_Remove());
                dgPos = dg.NextLink;
            }
            long fhPos = fhLink;
            while (fhPos > 0L && visited.Add(fhPos))
            {
                br.BaseStream.Position = fhPos;
                FHBLOCKV4 fh = new FHBLOCKV4(br);
                this.FHBlocks.Add(fh);
                fhPos = fh.fhNext;
            }
            long chPos = chLink;
            while (chPos > 0L && visited.Add(chPos))
            {
                br.BaseStream.Position = chPos;
                CHBLOCKV4 ch = new CHBLOCKV4(br);
                this.CHBlocks.Add(ch);
                chPos = ch.chNext;
            }
            long atPos = atLink;
            while (atPos > 0L && visited.Add(atPos))
            {
                br.BaseStream.Position = atPos;
                ATBLOCKV4 at = new ATBLOCKV4(br);
                references[atPos] = at;
                this.ATBlocks.Add(at);
                atPos = at.nextLink;
            }
            long evPos = evLink;
            while (evPos > 0L && visited.Add(evPos))
            {
                br.BaseStream.Position = evPos;
                EVBLOCKV4 ev = new EVBLOCKV4(br);
                references[evPos] = ev;
                this.EVBlocks.Add(ev);
                evPos = ev.evNext;
            }
            this.Comment = new TXBLOCKV4(br, commentLink).Text;
        }
        #endregion

        #region Creator
        /// <param name="dateTime">The local time at which the measurement has been started.</param>
        /// <param name="timeQuality">Time Quality class in StartTime of HDBLOCKV4.</param>
        /// <param name="comment">A comment. Can contain explanations about the file contents.
        /// An XML schema should be used that is defined in common file cnnBASE.xsd.
        /// The default XML namespace for the comment is http://www.asam.net/mdf/v4.
        /// Tags in comment:
        /// TX: string
        /// author: string - Author's name (user name of the logged in user)
        /// organization: string - Organization of the author
        /// project: string - Project
        /// subject: string - Subject of measurement file
        /// </param>
        internal HDBLOCKV4(DateTime dateTime, TimeQualityType timeQuality, string author, string organization, string project, string subject, string comment)
            : base("HD", 104, 6)
        {
            // NaN here makes writeBlock leave flag bits 0 and 1 clear.
            mStartAngle = double.NaN;
            mStartDistance = double.NaN;

            this.mDGBlocks = new List<IDGBLOCK>();
            this.mFHBlocks = new List<FHBLOCKV4>();
            this.mCHBlocks = new List<CHBLOCKV4>();
            this.mATBlocks = new List<ATBLOCKV4>();
            this.mEVBlocks = new List<EVBLOCKV4>();
            mComment = string.Empty;
            mProgramSpecificData = string.Empty;

            // Ticks are 100 ns units, so multiplying by 100 gives nanoseconds since
            // Common.Epoch. For example, 1 s gives 10,000,000 ticks, which is 1,000,000,000
            // ns.
            this.mStartTime = (ulong)(dateTime.Subtract(Common.Epoch).Ticks * 100);
            // Only the base offset is stored, with no daylight saving, and mDstOffset stays 0. A
            // zone one hour ahead of UTC gives 60, and one 5:30 ahead gives 330.
            this.mUTCOffset = Convert.ToInt16(TimeZoneInfo.Local.BaseUtcOffset.TotalMinutes);
            this.mFlags = TimeFlagsType.LocalTime; // The start time is local time, so readers add no offsets to it.
            this.mTimeQuality = timeQuality;

            // Author, organization, project and subject become common properties in the comment
            // XML. writeBlock stores the result as a text block.
            HDcomment hdcomment = new HDcomment { TX = comment };
            hdcomment.common_properties = new List<EBase> {
                new EType { name = "author", Text = author },
                new EType { name = "organization", Text = organization },
                new EType { name = "project", Text = project },
                new EType { name = "subject", Text = subject },
            };
            Comment = hdcomment.serialize();

            // A single history entry records the author and repeats this header's start time,
            // offsets and flags.
            FHBlocks.Add(new FHBLOCKV4(author, mStartTime, UTCOffset, DstOffset, Flags));
        }
        #endregion

        #region Properties
        /// <summary>
        /// Time stamp at recording start
        /// Nanoseconds since 1.1.1970.
        /// </summary>
        [Category("Data")]
        public DateTime RecordingTime
        {
            // Nanoseconds are divided by 100 to get ticks, and integer division drops the
            // remainder. For example, 1,234,567,899 ns becomes 12,345,678 ticks.
            get { return Common.Epoch.AddTicks((long)(mStartTime / 100)); }
        }

        /// <summary>
        /// Time zone offset in minutes.
        /// </summary>
        /// <remarks>
        /// The value is given as minutes that the local time in the PC was earlier than UTC. For example, a value of - 60 (min) is used for a time zone = UTC + 1 h.
        /// </remarks>
        [Category("Data")]
        public short UTCOffset
        {
            get { return mUTCOffset; }
        }

        /// <summary>
        /// Daylight saving time (DST) offset in minutes for start time stamp.
        /// </summary>
        /// <remarks>
        /// The time zone offset, for example, can be used to calculate the UTC time stamp from a local time stamp.
        /// Also, the local time stamp of the recording can be shown using the stored timezone.
        /// The middle european time zone is normally stored as value 120 using daylight saving correction and 60 without correction.
        /// </remarks>
        [Category("Data")]
        public short DstOffset
        {
            get { return mDstOffset; }
        }

        /// <summary>
        /// Flags. 
        /// </summary>
        [Category("Data")]
        public TimeFlagsType Flags
        {
            get { return mFlags; }
        }

        /// <summary>
        /// Time Qquality Class.
        /// </summary>
        [DisplayName("Time quality")]
        [Category("Data")]
        public TimeQualityType TimeQuality
        {
            get { return mTimeQuality; }
        }

        /// <summary>
        /// Start angle in radiants (0.0... 2 PI). Must be supplied for RPM conversion.
        /// </summary>
        /// <remarks>
        /// Value NaN means no start angle is specified.
        /// </remarks>
        [DefaultValue(double.NaN)]
        [Category("Data")]
        public double StartAngle
        {
            get { return this.mStartAngle; }
        }

        /// <summary>
        /// Start distance in meters (m). Must be supplied for GPS Speed conversion.
        /// </summary>
        /// <remarks>
        /// Value NaN means no start distance is specified.
        /// </remarks>
        [DefaultValue(double.NaN)]
        [Category("Data")]
        public double StartDistance
        {
            get { return this.mStartDistance; }
        }

        /// <summary>
        /// List of DG blocks.
        /// </summary>
        [Browsable(false)]
        public List<IDGBLOCK> DGBlocks => mDGBlocks;

        [Category("Data.Link")]
        public List<FHBLOCKV4> FHBlocks => mFHBlocks;

        [Category("Data.Link")]
        public List<CHBLOCKV4> CHBlocks => mCHBlocks;

        [Category("Data.Link")]
        public List<ATBLOCKV4> ATBlocks => mATBlocks;

        [Category("Data.Link")]
        public List<EVBLOCKV4> EVBlocks => mEVBlocks;

        [Category("Data")]
        public string Comment { get => mComment; set => mComment = value; }

        public string ProgramSpecificData
        {
            get => mProgramSpecificData;
            set => mProgramSpecificData = value;
        }

        public override string Name => "Header";
        #endregion

        #region Methods
        /// <summary>
        /// Children are written first, starting right after the header's fixed part at 64 +
        /// BlockSize. The stream then seeks back to 64 and writes the header with the link
        /// positions collected. The header is placed at file offset 64, and that value is always
        /// returned.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // Set to start address of data section.
            bw.BaseStream.Position = 64 + this.BlockSize;
            long fhLink = 0L;
            long chLink = 0L;
            long atLink = 0L;
            long evLink = 0L;
            long commentLink = 0L;
            long dgLink = 0L;
            // An empty or null comment writes no text block and leaves the comment link 0.
            if (!string.IsNullOrEmpty(Comment))
            {
                commentLink = new TXBLOCKV4(Comment, false).writeBlock(bw, true);
            }
            // A chain's head is the stream position before its first block is written, or 0 when
            // the list is empty. isLast is true only for the final element of each list.
            dgLink = this.DGBlocks.Count > 0 ? bw.BaseStream.Position : 0L;
            for (int i = 0; i < DGBlocks.Count; i++)
            {
                DGBlocks[i].writeBlock(bw, i == DGBlocks.Count - 1);
            }
            fhLink = FHBlocks.Count > 0 ? bw.BaseStream.Position : 0L;
            for (int j = 0; j < FHBlocks.Count; j++)
            {
                FHBlocks[j].writeBlock(bw, j == FHBlocks.Count - 1);
            }
            chLink = CHBlocks.Count > 0 ? bw.BaseStream.Position : 0L;
            for (int k = 0; k < CHBlocks.Count; k++)
            {
                CHBlocks[k].writeBlock(bw, k == CHBlocks.Count - 1);
            }
            atLink = ATBlocks.Count > 0 ? bw.BaseStream.Position : 0L;
            for (int l = 0; l < ATBlocks.Count; l++)
            {
                ATBlocks[l].writeBlock(bw, l == ATBlocks.Count - 1);
            }
            evLink = EVBlocks.Count > 0 ? bw.BaseStream.Position : 0L;
            for (int m = 0; m < EVBlocks.Count; m++)
            {
                EVBlocks[m].writeBlock(bw, m == EVBlocks.Count - 1);
            }
            // As we need to know in advance how many links the HDBLOCKV4 contains we need to go back to its start position.
            bw.BaseStream.Position = 64;
            // The link order must match the slot indices the reading constructor uses: DG, FH, CH,
            // AT, EV, comment.
            base.writeBlock(bw, true);
            if (this.links == null)
            {
                bw.Write(dgLink);
                bw.Write(fhLink);
                bw.Write(chLink);
                bw.Write(atLink);
                bw.Write(evLink);
                bw.Write(commentLink);
            }
            bw.Write(mStartTime);
            bw.Write(UTCOffset);
            bw.Write(DstOffset);
            bw.Write((byte)Flags);
            bw.Write((byte)TimeQuality);
            // These bits mirror the ones read back. A NaN value is written as 0.0 with its bit
            // clear, so reading it back yields NaN again.
            byte flags = 0;
            if (!double.IsNaN(StartAngle))
            {
                flags |= 1;
            }
            if (!double.IsNaN(StartDistance))
            {
                flags |= 2;
            }
            bw.Write(flags);
            bw.Write((byte)0); // reserved
            bw.Write(double.IsNaN(StartAngle) ? 0.0 : StartAngle);
            bw.Write(double.IsNaN(StartDistance) ? 0.0 : StartDistance);
            return 64;
        }

        /// <summary>
        /// Only DG blocks are disposed here.
        /// </summary>
        void IDisposable.Dispose()
        {
            foreach (var dg in DGBlocks)
            {
                dg.Dispose();
            }
        }
        #endregion
    }
}
