/*
 * Reads and writes one channel description of an MDF 4 file, with its text, conversion, source,
 * signal-data, array and child-channel blocks, and its value and limit ranges. The reading
 * constructor starts at the block's position in a BinaryReader and follows each link. It stores
 * every child channel it parses in a shared dictionary keyed by file position, so blocks that are
 * reached twice are built once. writeBlock does the reverse: it writes the child blocks after a
 * gap of the block's size, then goes back and fills the gap with this block's header, link table
 * and data fields. resolveAttachments must run after every block of the file has been read.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// A channel block. Once read it can be written again, or a new one can be built in memory.
    /// Dispose releases the reader that may have been created while loading signal data.
    /// </summary>
    public sealed class CNBLOCKV4 : BLOCKBASEV4, ICNBLOCK, IMDFComment, IMDFBlock, System.IDisposable
    {
        /// <summary>
        /// File position of the next sibling channel. The parent's read loop follows it, and
        /// writeBlock sets it when this block is not the last in its chain.
        /// </summary>
        internal long nextBlockLink;
        private List<long> attachmentLinks = new List<long>();
        private string unit;
        private MDFReader4 dataCollector;
        private CNcomment cnComment;
        private string name;
        private string comment = string.Empty;
        private readonly ushort bitOffset;
        private uint noOfBits;
        private readonly ChannelType channelType;
        private readonly SyncType syncType;
        private readonly SignalType signalType;
        private readonly uint addOffset;
        private ChannelFlags flags;
        private readonly uint invalBitPos;
        private readonly byte precision;
        private double minRaw = double.NaN;
        private double maxRaw = double.NaN;
        private double min = double.NaN;
        private double max = double.NaN;
        private double minEx = double.NaN;
        private double maxEx = double.NaN;
        private readonly ICGBLOCK cgBlock;
        private ICCBLOCK ccBlock;
        private CABLOCKV4 caBlock;
        private readonly IList<ICNBLOCK> cnBlocks = new List<ICNBLOCK>();
        private BLOCKBASEV4 sdBlock;
        private readonly SIBLOCKV4 siBlock;
        private IMDFBlock ceBlock;
        private IMDFBlock cdBlock;
        private readonly List<ATBLOCKV4> attachments = new List<ATBLOCKV4>();
        private ulong bitmaskCache;
        /// <summary>
        /// Positions of the channel blocks this thread is still parsing. If a chain of child links
        /// loops back to one of them, parsing stops there instead of recursing without end.
        /// </summary>
        [System.ThreadStatic] private static HashSet<long> channelsInProgress;

        /// <summary>
        /// Builds one element channel of an array from a source channel. The conversion and channel
        /// group are shared with the source, and the element index is added to the name. The unit,
        /// links, child channels and SD, SI and CA blocks are not copied.
        /// </summary>
        internal CNBLOCKV4(CNBLOCKV4 src, ulong idx)
        {
            cgBlock = src.CGBlock;
            ccBlock = src.CCBlock;
            name = $"{src.Name}[{idx}]";
            comment = src.Comment;

            bitOffset = src.BitOffset;
            noOfBits = src.NoOfBits;
            channelType = src.ChannelType;
            syncType = src.SyncType;
            signalType = src.SignalType;
            // The element's byte position moves by whole bytes. For idx 3 and 16 bits, 3 * 16 / 8
            // adds 6 to the source's AddOffset.
            addOffset = src.AddOffset + (uint)(idx * src.NoOfBits / 8);
            flags = src.Flags;
            invalBitPos = src.InvalBitPos;
            precision = src.Precision;
            minRaw = src.MinRaw;
            maxRaw = src.MaxRaw;
            min = src.Min;
            max = src.Max;
            minEx = src.MinEx;
            maxEx = src.MaxEx;
        }

        /// <summary>
        /// Reading constructor. The stream must be positioned at the start of a CN block, and
        /// references maps positions to blocks that are already built.
        /// </summary>
        internal CNBLOCKV4(ICGBLOCK cgBlock, BinaryReader br, IDictionary<long, IMDFBlock> references)
        {
            this.cgBlock = cgBlock;

            // readHeader fills this.links. Slots 0 to 7 are fixed links, and every nonzero link
            // after them is kept as an attachment link.
            readHeader(br);
            long cnNext = 0, txName = 0, siAssociatedBlock = 0, ccBlock = 0, sdData = 0, unitTxBlock = 0, commentBlock = 0;
            for (var i = 0; i < this.links.Length; i++)
            {
                var l = this.links[i];
                switch (i)
                {
                    case 0:
                        this.nextBlockLink = l;//next
                        continue;
                    case 1:
                        cnNext = l;
                        continue;
                    case 2:
                        txName = l;
                        continue;
                    case 3:
                        siAssociatedBlock = l;
                        continue;
                    case 4:
                        ccBlock = l;
                        continue;
                    case 5:
                        sdData = l;
                        continue;
                    case 6:
                        unitTxBlock = l;
                        continue;
                    case 7:
                        commentBlock = l;
                        continue;
                }

                if (l > 0)
                {
                    attachmentLinks.Add(l);
                }
            }

            // The data fields follow in this order: three type bytes, the bit offset, the byte
            // offset, the bit count, the flags, the invalidation bit, the precision, one unused
            // byte and a ushort that is read and dropped. writeBlock writes the attachment count
            // in the place of that ushort.
            channelType = (ChannelType)br.ReadByte();// Channeltype
            syncType = (SyncType)br.ReadByte();
            signalType = (SignalType)br.ReadByte();

            bitOffset = br.ReadByte();
            addOffset = br.ReadUInt32();
            noOfBits = br.ReadUInt32();

            flags = (ChannelFlags)br.ReadUInt32();
            invalBitPos = br.ReadUInt32();
            precision = br.ReadByte();

            br.ReadByte();

            br.ReadUInt16();

            // Each range is two doubles, 16 bytes in all. When its flag is not set, the bytes are
            // skipped so the stream stays aligned, and the NaN defaults remain.
            if (Flags.HasFlag(ChannelFlags.ValueRangeValid))
            {
                minRaw = br.ReadDouble();
                maxRaw = br.ReadDouble();
            }
            else
            {
                br.BaseStream.Position += 16;
            }

            if (Flags.HasFlag(ChannelFlags.LimitRangeValid))
            {
                min = br.ReadDouble();
                max = br.ReadDouble();
            }
            else
            {
                br.BaseStream.Position += 16;
            }
            if (Flags.HasFlag(ChannelFlags.ExtendedLimitRangeValid))
            {
                minEx = br.ReadDouble();
                maxEx = br.ReadDouble();
            }
            else
            {
                br.BaseStream.Position += 16;
            }

            // Slot 1 points at either an array block or the first child channel. The header is
            // read first to find the block's id, then the stream is rewound so the right block
            // type can parse it from the start.
            if (cnNext > 0)
            {
                br.BaseStream.Position = cnNext;
                var nb = new BLOCKBASEV4(br);
                switch (nb.Id)
                {
                    case "CA":
                        br.BaseStream.Position = cnNext;
                        CABlock = new CABLOCKV4(br);
                        break;
                    case "CN":
                        br.BaseStream.Position = cnNext;

                        var tempList = new List<ICNBLOCK>();
                        // The set is created lazily because a ThreadStatic field's initializer
                        // would not run on every thread.
                        var pending = channelsInProgress ?? (channelsInProgress = new HashSet<long>());
                        // The loop stops at a zero link, at a channel already in references, or at
                        // a position this thread is still parsing.
                        while (cnNext > 0 && !references.ContainsKey(cnNext) && pending.Add(cnNext))
                        {
                            var position = cnNext;
                            CNBLOCKV4 cn2;
                            try
                            {
                                br.BaseStream.Position = position;
                                cn2 = new CNBLOCKV4(cgBlock, br, references);
                            }
                            finally
                            {
                                // The position is removed even when parsing throws, so the set
                                // does not keep stale entries.
                                pending.Remove(position);
                            }
                            references[position] = cn2;
                            tempList.Add(cn2);

                            cnNext = cn2.nextBlockLink;
                        }

                        // Children are ordered by their starting byte. For AddOffset 4 and
                        // BitOffset 17, the key is 4 + 2 = 6.
                        tempList.Sort((x, y) => (x.AddOffset + x.BitOffset / 8).CompareTo(y.AddOffset + y.BitOffset / 8));

                        this.cnBlocks = tempList;
                        break;
                }
            }

            name = new TXBLOCKV4(br, txName).Text;

            unit = new TXBLOCKV4(br, unitTxBlock).Text;

            comment = new TXBLOCKV4(br, commentBlock).Text;
            if (this.Comment.StartsWith("<"))
            {
                // A comment that starts with "<" is parsed as XML. If parsing returns null, the
                // raw text is kept as the description.
                this.cnComment = string.IsNullOrEmpty(this.Comment) ? null : (CNcomment.Deserialize(this.Comment) ?? new CNcomment() { TX = this.Comment });
            }
            else
            {
                this.cnComment = new CNcomment { TX = this.Comment };
            }

            if (siAssociatedBlock > 0)
            {
                br.BaseStream.Position = siAssociatedBlock;
                this.siBlock = new SIBLOCKV4(br);
            }

            if (ccBlock > 0)
            {
                br.BaseStream.Position = ccBlock;
                CCBlock = new CCBLOCKV4(br);
                // The conversion block's limits are used only where the channel's own limits were
                // not valid and so are still NaN.
                if (double.IsNaN(Min) && !double.IsNaN(CCBlock.Min))
                {
                    Min = CCBlock.Min;
                }
                if (double.IsNaN(Max) && !double.IsNaN(CCBlock.Max))
                {
                    Max = CCBlock.Max;
                }
            }

            if (sdData > 0)
            {
                // When the signal data block was already built, the shared instance is reused and
                // the constructor ends here.
                if (references.TryGetValue(sdData, out var temp))
                {
                    SDBlock = (BLOCKBASEV4)temp;
                    return;
                }

                br.BaseStream.Position = sdData;
                var nb = new BLOCKBASEV4(br);

                br.BaseStream.Position = sdData;
                // Only AT, HL, DL and DZ ids are handled. Any other id leaves SDBlock null. HL and
                // DL receive dataCollector by reference, so they can create or fill it.
                switch (nb.Id)
                {
                    case "AT":
                        SDBlock = new ATBLOCKV4(br);
                        break;
                    case "HL":
                        SDBlock = new HLBLOCKV4(br, ref dataCollector);
                        break;
                    case "DL":
                        SDBlock = new DLBLOCKV4(br, ref dataCollector);
                        break;
                    case "DZ":
                        // DZ data is unzipped into dataCollector, which is created first if no
                        // earlier block made one.
                        SDBlock = new DZBLOCKV4(br, out var data); dataCollector = dataCollector ?? new MDFReader4(); dataCollector.UnzipDT((DZBLOCKV4)SDBlock, data);
                        break;
                }
            }
        }

        /// <summary>
        /// Builds a new channel in memory. this.links stay null, so writeBlock creates the TX blocks and
        /// the link table itself. The bit position is normalised: with addOffset 0 and bitOffset
        /// 19, AddOffset becomes 2 and BitOffset 3.
        /// </summary>
        internal CNBLOCKV4(SignalType signalType, ChannelType channelType, string name, string description, uint bitOffset, uint addOffset, uint noOfBits,
            ICCBLOCK ccBlock = null, SyncType syncType = SyncType.None, ChannelFlags flags = ChannelFlags.None, uint invalBitPos = 0, byte precision = 0) : base("CN", 160, 8)
        {
            this.signalType = signalType;
            this.channelType = channelType;
            this.Name = name;

            // The description is kept as a comment object, and Comment holds its serialized form.
            // A null description becomes empty.
            this.cnComment = new CNcomment { TX = description ?? string.Empty };
            this.Comment = this.cnComment.serialize();

            this.syncType = syncType;
            this.NoOfBits = noOfBits;
            this.addOffset = addOffset + bitOffset / 8;
            this.bitOffset = (byte)(bitOffset % 8);
            this.Flags = flags;
            this.invalBitPos = invalBitPos;
            this.precision = precision;
            this.CCBlock = ccBlock;
        }

        #region Properties
        [Category("Data")]
        public string Unit
        {
            // Falls back to the conversion block's unit when this channel has none. The result is
            // null when neither has a unit.
            get => string.IsNullOrEmpty(unit) ? CCBlock?.Unit : unit;
            set => unit = value;
        }

        [Category("Data")]
        public override string Name { get => name; protected set => name = value; }

        [ReadOnly(true)]
        [Category("Data")]
        public string Description => cnComment?.TX ?? string.Empty;
        /// <summary>
        /// Returns 0 when the comment has no raster value.
        /// </summary>
        [Category("Data")]
        [ReadOnly(true)]
        public double Rate => cnComment?.raster?.value ?? 0;
        [Category("Data")]
        [ReadOnly(true)]
        public string Comment { get => comment; set => comment = value; }
        [Category("Data")]
        [DisplayName("Bit offset")]
        public ushort BitOffset => bitOffset;
        [Category("Data")]
        [DisplayName("Number of Bits")]
        [ReadOnly(true)]
        public uint NoOfBits { get => noOfBits; set => noOfBits = value; }
        [Category("Data")]
        [DisplayName("Type")]
        public ChannelType ChannelType => channelType;
        [Category("Data")]
        [DisplayName("Sync type")]
        public SyncType SyncType => syncType;
        [Category("Data")]
        [DisplayName("Signal type")]
        public SignalType SignalType => signalType;
        [Category("Data")]
        [DisplayName("Additional byte offset")]
        public uint AddOffset => addOffset;
        [Category("Data")] public ChannelFlags Flags { get => flags; private set => flags = value; }
        [Category("Data")]
        public uint InvalBitPos => invalBitPos;
        [Category("Data")]
        public byte Precision => precision;
        [Category("Data.Limit")]
        [ReadOnly(true)]
        [DefaultValue(double.NaN)]
        public double MinRaw { get => minRaw; set => minRaw = value; }
        [Category("Data.Limit")]
        [ReadOnly(true)]
        [DefaultValue(double.NaN)]
        public double MaxRaw { get => maxRaw; set => maxRaw = value; }
        [Category("Data.Limit")]
        [ReadOnly(true)]
        [DefaultValue(double.NaN)]
        public double Min { get => min; set => min = value; }
        [Category("Data.Limit")]
        [ReadOnly(true)]
        [DefaultValue(double.NaN)]
        public double Max { get => max; set => max = value; }
        [Category("Data.Limit")]
        [ReadOnly(true)]
        [DefaultValue(double.NaN)]
        public double MinEx { get => minEx; set => minEx = value; }
        [Category("Data.Limit")]
        [ReadOnly(true)]
        [DefaultValue(double.NaN)]
        public double MaxEx { get => maxEx; set => maxEx = value; }


        [Category("Navigation")]
        public ICGBLOCK CGBlock => cgBlock;
        [Category("Data.Link")]
        public ICCBLOCK CCBlock { get => ccBlock; set => ccBlock = value; }
        [Category("Data.Link")]
        public CABLOCKV4 CABlock { get => caBlock; set => caBlock = value; }
        [Category("Data.Link")]
        public IList<ICNBLOCK> CNBlocks => cnBlocks;
        [Category("Data.Link")]
        public BLOCKBASEV4 SDBlock { get => sdBlock; set => sdBlock = value; }
        [Category("Data.Link")]
        public SIBLOCKV4 SIBlock => siBlock;
        [Category("Data.Link")]
        public IMDFBlock CEBlock { get => ceBlock; set => ceBlock = value; }
        [Category("Data.Link")]
        public IMDFBlock CDBlock { get => cdBlock; set => cdBlock = value; }
        [Category("Data.Link")]
        public List<ATBLOCKV4> Attachments => attachments;

        [Browsable(false)]
        public ulong BitmaskCache { get => bitmaskCache; set => bitmaskCache = value; }

        #endregion

        #region Internal Methods

        /// <summary>
        /// Returns this block's start position. When the method ends, the stream is left after
        /// everything the block wrote, so the caller can go on writing there.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            var position = bw.BaseStream.Position;
            // Reserves room for this block's header, links and data. These bytes are filled in
            // after the child blocks have been written.
            bw.BaseStream.Position += this.BlockSize;

            long caBlock = 0, cnNext = 0, txName = 0, siBlock = 0, ccBlock = 0, sdData = 0, unitTxBlock = 0, commentBlock = 0;
            // An array block takes precedence, so when CABlock is set the child channels are not
            // written.
            if (CABlock != null)
            {
                caBlock = CABlock.writeBlock(bw, true);
            }
            else if (CNBlocks?.Count > 0)
            {
                caBlock = bw.BaseStream.Position;
                // Children are written back to back. Each one except the last gets a next-link to
                // the position where its sibling begins.
                for (int i = 0; i < CNBlocks.Count; i++)
                {
                    CNBlocks[i].writeBlock(bw, i == CNBlocks.Count - 1);
                }
            }

            if (SDBlock != null)
            {
                sdData = SDBlock.writeBlock(bw, true);
            }
            if (SIBlock != null)
            {
                siBlock = SIBlock.writeBlock(bw, true);
            }
            if (CCBlock != null)
            {
                ccBlock = CCBlock.writeBlock(bw, true);
            }

            // A null this.links means the block was built in memory: TX blocks are written and their
            // positions go into the link table.
            if (this.links == null)
            {
                // Empty texts write no block, so their link stays 0.
                if (!string.IsNullOrEmpty(Name))
                {
                    txName = new TXBLOCKV4(Name, false).writeBlock(bw, true);
                }
                // This uses the Unit property, so a unit taken from the conversion block is
                // written as this channel's own.
                if (!string.IsNullOrEmpty(Unit))
                {
                    unitTxBlock = new TXBLOCKV4(Unit, false).writeBlock(bw, true);
                }
                if (!string.IsNullOrEmpty(Comment))
                {
                    commentBlock = new TXBLOCKV4(Comment, true).writeBlock(bw, true);
                }
            }
            else
            {
                // For a block that was read from a file, the texts go to skipBlock instead of
                // being written again. Only the comment is passed as XML, and only when it
                // contains "<TX".
                TXBLOCKV4.skipBlock(bw, Name, false);
                TXBLOCKV4.skipBlock(bw, unit, false);
                TXBLOCKV4.skipBlock(bw, Comment, Comment.Contains("<TX"));
            }

            var nextBlockPositon = bw.BaseStream.Position;
            if (!isLast)
            {
                this.nextBlockLink = nextBlockPositon;
            }

            // Goes back to the reserved gap to write this block's own bytes.
            bw.BaseStream.Position = position;

            base.writeBlock(bw, true);
            // The link table is written here only when this.links is null. Slots past 7 are written as
            // zero.
            for (ulong i = 0; i < this.lenLinks && this.links == null; i++)
            {
                switch (i)
                {
                    case 0:
                        bw.Write(this.nextBlockLink);//16
                        continue;
                    case 1:
                        bw.Write(caBlock);
                        continue;
                    case 2:
                        bw.Write(txName);
                        continue;
                    case 3:
                        bw.Write(siBlock);
                        continue;
                    case 4:
                        bw.Write(ccBlock);
                        continue;
                    case 5:
                        bw.Write(sdData);
                        continue;
                    case 6:
                        bw.Write(unitTxBlock);
                        continue;
                    case 7:
                        bw.Write(commentBlock);
                        continue;
                }

                bw.Write((ulong)0);
            }

            // These fields are written in the same order the reading constructor reads them.
            bw.Write((byte)ChannelType);// Channeltype
            bw.Write((byte)SyncType);// Syncronisationtype
            bw.Write((byte)SignalType);// Signaltype
            bw.Write((byte)BitOffset);

            bw.Write(AddOffset);
            bw.Write(NoOfBits);

            // Writing overwrites Min and Max from the conversion block when it has both limits and
            // may set LimitRangeValid, so this call changes the object's state.
            if (CCBlock != null && !double.IsNaN(CCBlock.Min) && !double.IsNaN(CCBlock.Max))
            {
                Min = CCBlock.Min;
                Max = CCBlock.Max;
            }
            if (!double.IsNaN(Min) && !double.IsNaN(Max))
            {
                Flags |= ChannelFlags.LimitRangeValid;
            }

            bw.Write((uint)Flags);
            bw.Write(InvalBitPos);
            bw.Write(Precision);
            bw.Write((byte)0);//padding
            // The attachment count is written as a ushort.
            bw.Write((ushort)Attachments.Count);
            bw.Write(MinRaw);
            bw.Write(MaxRaw);
            bw.Write(Min);
            bw.Write(Max);
            bw.Write(MinEx);
            bw.Write(MaxEx);

            // Moves back to the end of the child blocks, past the block that was just filled in.
            bw.BaseStream.Position = nextBlockPositon;

            return position;
        }

        #endregion

        #region NonPublic Methods
        /// <summary>
        /// Call only after every block is in e. this.links not found, or not pointing at AT blocks, are
        /// skipped. Each call appends, so a second call adds duplicates. Always returns true.
        /// </summary>
        internal bool resolveAttachments(System.Collections.Generic.IDictionary<long, IMDFBlock> e)
        {
            // Only the reading constructor fills attachmentLinks, so for a channel built in memory
            // the list is empty.
            foreach (var at in this.attachmentLinks)
            {
                if (e.TryGetValue(at, out var atx) && atx is ATBLOCKV4)
                {
                    this.Attachments.Add((ATBLOCKV4)atx);
                }
            }

            return true;
        }
        #endregion

        /// <summary>
        /// Releases the reader that HL, DL or DZ signal data may have created during loading.
        /// </summary>
        void System.IDisposable.Dispose()
        {
            dataCollector?.Dispose(); dataCollector = null;
        }

        /// <summary>
        /// Computes the record's byte position as the record index times the record size, plus the
        /// integer value of the data group's record ID type. For a record size of 12, index 5 and a
        /// type value of 1, the result is 61.
        /// </summary>
        long ICNBLOCK.getReadPosition(long recordIndex)
        {
            return recordIndex * CGBlock.getRecordSize() + (int)CGBlock.DGBlock.RecordIDType;
        }
    }
}
