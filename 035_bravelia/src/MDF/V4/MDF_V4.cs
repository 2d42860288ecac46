/*
 * Reads and writes the fixed-layout blocks of a version 4 MDF file. These are the 64-byte
 * identification block and linked blocks that share a 24-byte header (## marker, two-character id,
 * reserved word, block size, link count) followed by a table of 64-bit file offsets. Each reader
 * takes a BinaryReader positioned at a block, parses the header through BLOCKBASEV4.readHeader,
 * then interprets links by their index. Text is fetched by jumping to a link and coming back, so
 * the caller's stream position is kept. Channel hierarchy blocks read their child chains
 * recursively, and the file history writer reserves room for itself, writes its comment after it,
 * then seeks back to fill in the header.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{

    #region IDBLOCK - The MDF file ID Block
    /// <summary>
    /// Identification block: it has no 24-byte header and no links, so it does not derive from
    /// BLOCKBASEV4, and its size is fixed at 64 bytes.
    /// </summary>
    public sealed class IDBLOCKV4 : IIDBLOCK
    {
        readonly string idFileIdentifier;
        readonly string idFormatIdentifier;
        string idProgramIdentifier;
        readonly ushort idVersionNumber;
        readonly UnfinalizedFlagsType idFlags;
        readonly CustomFlagsType idCustomFlags;
        [Browsable(false)]
        public IMDFBlock Parent => null;
        [Browsable(false)]
        public MDFType Type => MDFType.V4;
        [Browsable(false)]
        public long BlockSize => 64;
        [Category("Data")]
        public string FileID => idFileIdentifier;
        [Category("Data")]
        public string FormatId => idFormatIdentifier;
        [Category("Data")]
        public string ProgramId { get => idProgramIdentifier; set => idProgramIdentifier = value; }
        [Category("Data")]
        public ushort Version => idVersionNumber;
        [Category("Data")]
        public UnfinalizedFlagsType UnfinalizedFlags => idFlags;
        [Category("Data")]
        public CustomFlagsType CustomFlags => idCustomFlags;
        [Browsable(false)]
        public string Name => "ID";
        object _tag;
        [Browsable(false)]
        public object Tag { get => _tag; set => _tag = value; }


        /// <summary>
        /// Reads 64 bytes in order: three 8-byte text fields, a skipped 4-byte value, the version,
        /// 30 skipped bytes, then two 16-bit flag words (24 + 4 + 2 + 30 + 2 + 2 = 64). The reader
        /// must be positioned at the block start.
        /// </summary>
        internal IDBLOCKV4(System.IO.BinaryReader br)
        {
            // Sets a static field on MDFReader before anything else is read; this is shared state
            // that other code reading the file can see afterwards.
            MDFReader.encodingFoundInIDBLOCK = Encoding.UTF8;
            byte[] Bytes = new byte[8];
            br.Read(Bytes, 0, Bytes.Length);
            idFileIdentifier = Common.getString(Bytes);
            br.Read(Bytes, 0, Bytes.Length);
            idFormatIdentifier = Common.getString(Bytes);
            br.Read(Bytes, 0, Bytes.Length);
            ProgramId = Common.getString(Bytes);
            br.ReadUInt32();
            idVersionNumber = br.ReadUInt16();
            br.BaseStream.Position += 30;
            idFlags = (UnfinalizedFlagsType)br.ReadUInt16();
            idCustomFlags = (CustomFlagsType)br.ReadUInt16();
        }

        /// <summary>
        /// Builds an ID block for writing. Identifier and format text are padded with spaces to 8
        /// characters, matching the 8-byte fields that writeBlock emits, and both flag fields keep
        /// their default values.
        /// </summary>
        public IDBLOCKV4(string programID, ushort version = 410)
        {
            idFileIdentifier = "MDF     ";
            idFormatIdentifier = "4.10    ";
            ProgramId = programID;
            idVersionNumber = version;
        }

        /// <summary>
        /// Writes 24 bytes of text, a zero 4-byte value and the version (30 bytes), then 17 zero
        /// 16-bit words (34 bytes) to reach 64 bytes, so the flag fields are written as zero.
        /// Always returns 0, whatever the stream position.
        /// </summary>
        public long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            Common.setStringBytes(out byte[] id, 8, FileID, false);
            bw.Write(id);
            Common.setStringBytes(out byte[] format, 8, FormatId, false);
            bw.Write(format);
            Common.setStringBytes(out byte[] program, 8, ProgramId, false);
            bw.Write(program);
            bw.Write((UInt32)0);
            bw.Write(Version);
            for (int i = 0; i < 17; i++)
            {
                bw.Write((ushort)0);
            }
            return 0;
        }
    }
    #endregion IDBLOCK class

    #region BLOCKBASE class
    /// <summary>
    /// Common base for linked blocks, holding the header fields and the link table. links is set
    /// only by readHeader, so a null links array marks a block built in memory; derived writers use
    /// this to decide whether they must write link values themselves.
    /// </summary>
    public class BLOCKBASEV4 : IMDFBlock
    {
        private protected BLOCKBASEV4() { }

        string _id;
        long _blockSize;
        /// <summary>
        /// Number of links to other blocks
        /// </summary>
        private protected ulong lenLinks;
        private protected long[] links;
        private IMDFBlock _parent;

        protected internal BLOCKBASEV4(System.IO.BinaryReader br)
        {
            readHeader(br);
        }

        /// <summary>
        /// Used when building a block to write: the link count is stored but no link array is
        /// allocated, so links stays null.
        /// </summary>
        private protected BLOCKBASEV4(string id, long structSize, int noLinks)
        {
            Id = id;
            BlockSize = structSize;
            lenLinks = (ulong)noLinks;
        }

        [Browsable(false)]
        public IMDFBlock Parent { get => _parent; protected internal set => _parent = value; }
        public virtual string Name { get => Id; protected set { } }
        [Browsable(false)]
        public long BlockSize { get => _blockSize; protected set => _blockSize = value; }
        [Browsable(false)]
        public string Id { get => _id; private set => _id = value; }
        object _tag;
        [Browsable(false)]
        public object Tag { get => _tag; set => _tag = value; }

        /// <summary>
        /// Parses the 24-byte header: two '#' bytes, a two-character ASCII id, 4 reserved bytes,
        /// the 64-bit block size and the 64-bit link count. It then reads that many 64-bit links
        /// and leaves the stream just after them, where each derived reader continues with its data
        /// fields.
        /// </summary>
        private protected void readHeader(System.IO.BinaryReader br)
        {
            byte b1 = br.ReadByte();
            byte b2 = br.ReadByte();
            // Any other leading bytes mean the stream is not at a V4 block, so reading stops with
            // NotSupportedException.
            if (b1 != '#' || b2 != '#') throw new NotSupportedException($"MDF V4 format not recognized");
            Id = Encoding.ASCII.GetString(br.ReadBytes(2));
            br.ReadUInt32(); //reserved
            BlockSize = br.ReadInt64();
            this.lenLinks = br.ReadUInt64();
            links = new long[this.lenLinks];
            for (ulong i = 0UL; i < this.lenLinks; i++)
            {
                links[i] = br.ReadInt64();
            }
        }

        /// <summary>
        /// Writes the same 24-byte header at the current position and returns that position so
        /// callers can store it as a link. For a block that was read (links not null), it moves
        /// past the link area without writing it; for blocks built in memory, the derived writer
        /// writes the links right after this call.
        /// </summary>
        public virtual long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            var position = bw.BaseStream.Position;
            bw.Write((Byte)'#');
            bw.Write((Byte)'#');
            // Id must be two ASCII characters; any other length would shift every following field
            // out of the 24-byte layout.
            bw.Write(Encoding.ASCII.GetBytes(Id));
            bw.Write((UInt32)0);
            bw.Write(BlockSize);
            bw.Write(lenLinks);
            if (links != null)
            {
                bw.BaseStream.Position += (long)lenLinks * sizeof(long);
            }
            return position;
        }

        public override string ToString() => Id;
    }
    #endregion BLOCKBASE class



    #region RDSD-BLOCK classes
    internal sealed class TXBLOCKV4 : RDSDBLOCKV4
    {
        internal TXBLOCKV4(System.IO.BinaryReader br, long link) : base(br, link)
        {
        }

        internal TXBLOCKV4(string text, bool isMetadata = false) : base(text, isMetadata)
        { }

        public string Text => Common.getEncodedString(Data, Encoding.UTF8);

        /// <summary>
        /// Advances the writer past the space a text block for text would take, without writing
        /// anything, using the same size and padding rules as RDSDBLOCKV4.writeBlock. Null or empty
        /// text takes no space.
        /// </summary>
        internal static void skipBlock(System.IO.BinaryWriter bw, string text, bool forceAlign = false)
        {
            if (string.IsNullOrEmpty(text)) return;
            // 24-byte header plus UTF-8 byte count plus one terminating zero; for example "abc"
            // occupies 24 + 3 + 1 = 28 bytes.
            bw.BaseStream.Position +=   (24 + Encoding.UTF8.GetByteCount(text) + 1); //write \0
            long misalignment = bw.BaseStream.Position % 8;
            // With forceAlign, 8 - misalignment is added even when already aligned, so a 7-byte
            // text (32 bytes) moves on to 40. This matches the unconditional padding in
            // RDSDBLOCKV4.writeBlock. Without it, 28 is padded to 32 and an aligned end is left
            // alone.
            if (forceAlign)
            {
                bw.BaseStream.Position += (8 - misalignment);
            }
            else
            {
                bw.BaseStream.Position += misalignment > 0 ? 8 - misalignment : 0;
            }
        }
    }

    public partial class RDSDBLOCKV4 : BLOCKBASEV4
    {
        readonly byte[] _data;
        /// <summary>
        /// Reads the data block at link and then restores the stream position, so a caller can
        /// fetch texts in the middle of reading its own fields. A link of 0 means nothing is read
        /// and Data stays null.
        /// </summary>
        internal RDSDBLOCKV4(System.IO.BinaryReader br, long link)
        {
            if (link == 0) return;
            long pos = br.BaseStream.Position;
            br.BaseStream.Position = link;
            readHeader(br);

            // Payload length is everything after the 24-byte header, which assumes the block has
            // no links; a size of 24 or less leaves Data null.
            int len = (int)(BlockSize - 24);
            if (len > 0)
            {
                _data = new byte[len];
                br.Read(Data, 0, len);
            }
            br.BaseStream.Position = pos;
        }
        public byte[] Data => _data;

        /// <summary>
        /// Writes the header, then the payload. MD and TX payloads get a terminating zero byte, RD
        /// and SD are written as they are, and any other id throws NotSupportedException. Returns
        /// the block's start offset.
        /// </summary>
        public sealed override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long blockPosition = base.writeBlock(bw);
            switch (Id)
            {
                case "MD":
                case "TX":
                    if (Data != null)
                    {
                        bw.Write(Data);
                    }
                    bw.BaseStream.WriteByte(0);
                    break;
                case "RD":
                case "SD":
                    if (Data != null)
                    {
                        bw.Write(Data);
                    }
                    break;
                default:
                    throw new NotSupportedException(Id);
            }

            // Pads to the next multiple of 8. When already aligned, 8 - 0 still adds 8 bytes;
            // TXBLOCKV4.skipBlock with forceAlign reproduces exactly this size.
            long misalignment = bw.BaseStream.Position % 8;
            bw.BaseStream.Position += 8 - misalignment;
            return blockPosition;
        }
    }
    #endregion RDSD-BLOCK classes

    #region FH-BLOCK class
    /// <summary>
    /// File History Block
    /// </summary>
    public sealed class FHBLOCKV4 : BLOCKBASEV4, IMDFComment
    {
        // links:
        internal long fhNext;
        // data:
        private ulong fhTimeNs; //timestamp
        private readonly short fhUtcOffset;
        private readonly short fhDstOffset;
        private readonly TimeFlagsType fhTimeFlags;
        private string fhComment;

        /// <summary>
        /// Link 0 is the next history block and link 1 the comment text; any further links are
        /// ignored. After the links come the 8-byte timestamp, the UTC and DST offsets, a flag byte
        /// and 3 reserved bytes; the comment is loaded last.
        /// </summary>
        internal FHBLOCKV4(System.IO.BinaryReader br)
        {
            fhComment = string.Empty;
            readHeader(br);

            long NextPtr = 0;
            long Comments = 0;
            for (int i = 0; i < links.Length; i++)
            {
                var link = links[i];
                switch (i)
                {
                    case 0:         // next FH-Block
                        fhNext = link;
                        break;
                    case 1:         // Comments
                        Comments = link;
                        break;
                    default:
                        continue;
                }
            }

            fhTimeNs = br.ReadUInt64();
            fhUtcOffset = br.ReadInt16();
            fhDstOffset = br.ReadInt16();
            fhTimeFlags = (TimeFlagsType)br.ReadByte();
            br.ReadUInt16();  //reserved
            br.ReadByte();    // reserved
            Comment = new TXBLOCKV4(br, Comments).Text;
        }

        /// <summary>
        /// Builds a history entry to write with 2 links and a 56-byte size: 24 header + 16 link +
        /// 16 data bytes. The comment is produced by FHcomment.serialize from a fixed text, the
        /// author, and the tool name and version from Extensions.
        /// </summary>
        internal FHBLOCKV4(string author, ulong _timestamp, short utcOffset = 0, short dstOffset = 0, TimeFlagsType flags
            = TimeFlagsType.LocalTime) : base("FH", 56, 2)
        {
            fhComment = string.Empty;
            var comment = new FHcomment
            {
                TX = "File created",
                user_name = author,
                tool_id = Extensions.AppName,
                tool_vendor = "https://vendor.example",
                tool_version = Extensions.AppVersion?.ToString()
            };
            Comment = comment.serialize();
            fhTimeNs = _timestamp;
            fhUtcOffset = utcOffset;
            fhDstOffset = dstOffset;
            fhTimeFlags = flags;
        }

        /// <summary>
        /// Converts nanoseconds to 100 ns ticks by integer division, dropping the remainder; e.g.
        /// 1,000,000,050 ns gives 10,000,000 ticks, one second after TimeBase.
        /// </summary>
        public DateTime TimeStamp => TimeBase.AddTicks((long)(fhTimeNs / 100));

        [Category("Data")]
        public short UTCOffset => fhUtcOffset;
        [Category("Data")]
        public short DstOffset => fhDstOffset;
        [Category("Data")]
        public TimeFlagsType Flags => fhTimeFlags;

        [Category("Data")]
        public string Comment
        { get => fhComment; set => fhComment = value; }

        /// <summary>
        /// Writes in two passes. It skips BlockSize bytes and writes the comment text block after
        /// them to learn its offset, then seeks back to write the header, links and data. Finally
        /// it moves the stream to the end of the comment and returns the block's start offset.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long position = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;
            long commentLink = 0;
            if (links == null)
            {
                if (!string.IsNullOrEmpty(Comment))
                {
                    commentLink = new TXBLOCKV4(Comment).writeBlock(bw);
                }
            }
            else
            {
                // A block that was read keeps its existing link values, so its comment is not
                // rewritten. The stream only advances by the size the comment would take, with the
                // same forced padding used when text blocks are written.
                TXBLOCKV4.skipBlock(bw, Comment, true);
            }
            long position2 = bw.BaseStream.Position;
            // The next history block is expected to start right after this block's comment, so
            // that offset becomes the next link; for the last block fhNext is left unchanged.
            if (!isLast) fhNext = position2;
            bw.BaseStream.Position = position;
            base.writeBlock(bw, isLast);
            // Links are written only for blocks built in memory, because for a read block
            // base.writeBlock has already moved past the link area. Index 0 gets the next link,
            // index 1 the comment link, and any other index gets zero.
            for (ulong i = 0UL; i < lenLinks && links == null; i++)
            {
                if (i == 0)
                {
                    bw.Write(fhNext);
                }
                else if (i == 1)
                {
                    bw.Write(commentLink);
                }
                else
                {
                    bw.Write((ulong)0);
                }
            }
            // Data fields follow the links in the order the reader expects: timestamp, offsets,
            // flags, then 3 reserved zero bytes.
            bw.Write(fhTimeNs);
            bw.Write(UTCOffset);
            bw.Write(DstOffset);
            bw.Write((byte)Flags);
            bw.Write((ushort)0);
            bw.Write((byte)0);
            bw.BaseStream.Position = position2;
            return position;
        }
    }
    #endregion

    #region CH-BLOCK class
    public sealed class CHBLOCKV4 : BLOCKBASEV4, IDependencyBlock
    {
        // links:
        internal long chNext;
        private List<long> chDependencyLinks;
        private string chName;
        private string chComment;
        private readonly HierarchyType chHierarchyType;
        private readonly List<DependencyType> chDependencies;
        private readonly List<CHBLOCKV4> chBlocks;


        /// <summary>
        /// Links 0–3 are the next block, first child, name and comment, and every later nonzero
        /// link is kept as a dependency link. After the links come a 32-bit dependency count, the
        /// hierarchy type byte and 3 reserved bytes.
        /// </summary>
        internal CHBLOCKV4(System.IO.BinaryReader br)
        {
            chDependencyLinks = new List<long>();
            chName = string.Empty;
            chComment = string.Empty;
            chDependencies = new List<DependencyType>();
            chBlocks = new List<CHBLOCKV4>();
            readHeader(br);

            long firstChildLink = 0;
            long nameLink = 0;
            long commentLink = 0;
            for (int j = 0; j < links.Length; j++)
            {
                var link = links[j];
                switch (j)
                {
                    case 0:     // Next CHBLOCK
                        chNext = link;
                        continue;
                    case 1:     // First sub CHBLOCK
                        firstChildLink = link;
                        continue;
                    case 2:     // Name TXBLOCK
                        nameLink = link;
                        continue;
                    case 3:     // Comment TXBLOCK
                        commentLink = link;
                        continue;
                    default:
                        if (link > 0)
                        {
                            chDependencyLinks.Add(link); // Following dependency links
                        }
                        break;
                }
            }

            var NoOfDependencyBlocks = br.ReadUInt32();

            chHierarchyType = (HierarchyType)br.ReadByte();
            br.BaseStream.Position += 3;    // Reserved
            // Each dependency takes three consecutive entries of chDependencyLinks, so k steps by
            // 3; e.g. 2 dependencies use entries 0–2 and 3–5. The loop stops at the stored count
            // or when the entries run out.
            for (int i = 0, k = 0; i < (long)(ulong)NoOfDependencyBlocks && k < chDependencyLinks.Count; i++, k = k + 3)
            {
                Dependencies.Add(new DependencyType(chDependencyLinks[k],
                    chDependencyLinks[k + 1], chDependencyLinks[k + 2]));
            }


            Name = new TXBLOCKV4(br, nameLink).Text;
            Comment = new TXBLOCKV4(br, commentLink).Text;

            // CHBLOCKs read:
            long childLink = firstChildLink;
            // Children form a chain: each child is read at its offset, recursively reading its own
            // children, and its chNext gives the following sibling until a zero link. The stream
            // is left wherever the last child read ended.
            while (childLink > 0)
            {
                br.BaseStream.Position = childLink;
                var block = new CHBLOCKV4(br);
                CHBlocks.Add(block);
                childLink = block.chNext; // Next CHBLOCK
            }
        }


        [Category("Data")]
        public override string Name
        { get => chName; protected set => chName = value; }
        [Category("Data")]
        public string Comment
        { get => chComment; set => chComment = value; }
        [Category("Data")]
        public HierarchyType HierarchyType => chHierarchyType;
        [Category("Data")]
        public List<DependencyType> Dependencies => chDependencies;
        [Category("Data")]
        public List<CHBLOCKV4> CHBlocks => chBlocks;

        /// <summary>
        /// Resolves dependency links against references, a map from offset to block. It iterates
        /// backwards so RemoveAt does not shift entries not yet visited, and drops entries that
        /// TryMapBlocks cannot resolve. It then does the same for every child block.
        /// </summary>
        void IDependencyBlock.createDependencies(IDictionary<long, IMDFBlock> references)
        {
            for (int i = Dependencies.Count - 1; i >= 0; i--)
            {
                if (!Dependencies[i].TryMapBlocks(references)) Dependencies.RemoveAt(i);
            }

            foreach (var block in CHBlocks)
            {
                ((IDependencyBlock)block).createDependencies(references);
            }
        }
    }
    #endregion CH_BLOCK class

    #region EV-Block class
    public sealed class EVBLOCKV4 : BLOCKBASEV4, IMDFComment
    {
        //links:
        internal long evNext;

        List<long> evScopeLinks;
        private readonly EventType evType;
        private readonly SyncType evSyncType;
        private readonly RangeType evRangeType;
        private readonly CauseType evCause;
        private readonly EventFlags evFlags;
        private readonly ushort evCreatorIndex;
        private readonly long evSyncBaseValue;
        private readonly double evSyncFactor;
        private string evComment;
        private string evName;

        /// <summary>
        /// Link 0 is the next event, links 1 and 2 are skipped, link 3 is the name and link 4 the
        /// comment; any later nonzero link is kept in evScopeLinks.
        /// </summary>
        internal EVBLOCKV4(System.IO.BinaryReader br)
        {
            evScopeLinks = new List<long>();
            evComment = string.Empty;
            readHeader(br);

            long name = 0;
            long comment = 0;
            for (int i = 0; i < links.Length; i++)
            {
                var link = links[i];
                switch (i)
                {
                    case 0:
                        evNext = link;
                        continue;
                    case 1:
                        continue;
                    case 2:
                        continue;
                    case 3:
                        name = link;
                        continue;
                    case 4:
                        comment = link;
                        continue;
                    default:
                        if (link > 0)
                            evScopeLinks.Add(link); // scope reference, for each scope dependent on event
                        break;
                }
            }

            // After the links come five one-byte fields (type, sync type, range type, cause,
            // flags) and 3 reserved bytes. Next are a 32-bit value and a 16-bit value that are
            // read and discarded, then the creator index, the 64-bit sync base value and the sync
            // factor.
            evType = (EventType)br.ReadByte();
            evSyncType = (SyncType)br.ReadByte();
            evRangeType = (RangeType)br.ReadByte();
            evCause = (CauseType)br.ReadByte();
            evFlags = (EventFlags)br.ReadByte();
            br.BaseStream.Position += 3;    // Reserved
            br.ReadUInt32();

            br.ReadUInt16();
            evCreatorIndex = br.ReadUInt16();
            evSyncBaseValue = br.ReadInt64();   // Sync base value
            evSyncFactor = br.ReadDouble();  // Sync factor

            // Name and comment are loaded last; each text read restores the stream position
            // afterwards.
            Name = new TXBLOCKV4(br, name).Text;
            Comment = new TXBLOCKV4(br, comment).Text;
        }

        [Category("Data")]
        public override string Name
        { get => evName; protected set => evName = value; }
        [Category("Data")]
        public EventType Type => evType;
        [Category("Data")]
        [DisplayName("Sync type")]
        public SyncType Sync => evSyncType;
        [DisplayName("Range type")]
        [Category("Data")]
        public RangeType Range => evRangeType;
        [DisplayName("Cause type")]
        [Category("Data")]
        public CauseType Cause => evCause;
        [Category("Data")]
        public EventFlags Flags => evFlags;
        [ReadOnly(true)]
        [Category("Data")]
        public ushort CreatorIndex => evCreatorIndex;
        [ReadOnly(true)]
        [Category("Data")]
        public long SyncBaseValue => evSyncBaseValue;
        [Category("Data")]
        [ReadOnly(true)]
        public double SyncFactor => evSyncFactor;

        [Category("Data")]
        public string Comment
        { get => evComment; set => evComment = value; }
    }
    #endregion EV_BLOCK class
}
