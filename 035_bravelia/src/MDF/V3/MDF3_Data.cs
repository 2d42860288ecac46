/*
 * Reads and writes the fixed-layout blocks of the version 3 format. IDBLOCK reads or writes the
 * 64-byte identification block and, when read, hands back the text encoding named by its code page
 * through a ref parameter. The other blocks derive from BLOCKBASE, which handles the shared 4-byte
 * header of a 2-character ASCII id and a UInt16 size. On writing, each block sets its size before
 * calling the base writeBlock, and returns its start position. CDBLOCK holds raw link triples that
 * createDependencies later resolves against a map of already-read blocks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using bravelia.Helpers;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// ID - identification block 
    /// </summary>
    public sealed class IDBLOCK : IIDBLOCK
    {
        #region Fields

        private readonly string fileId;
        private readonly string formatId;
        private readonly ushort version;
        private readonly ushort codePage;
        private readonly bravelia.Helpers.BYTEORDER_TYPE byteOrder;
        private readonly UnfinalizedFlagsType unfinalizedFlags;
        private readonly CustomFlagsType customFlags;
        private string programID;
        private readonly FPFormatType fpFormat;
        private object tag;

        #endregion

        #region Constructors

        /// <summary>
        /// Builds a new identification block for writing. The file and format ids are fixed
        /// 8-character strings, so each fills its 8-byte field exactly, and version 330 matches
        /// that format string.
        /// </summary>
        public IDBLOCK(string programID, ushort codePage, ushort version = 330, FPFormatType fpFormat = FPFormatType.IEEE_754)
        {
            fileId = "MDF     ";
            formatId = "3.30    ";
            ProgramId = programID;
            this.fpFormat = fpFormat;
            this.codePage = codePage;
            this.version = version;
        }

        /// <summary>
        /// Reads the 64-byte block at the current stream position: three 8-byte strings, four
        /// UInt16 fields, 28 reserved bytes and two UInt16 flag fields (24 + 8 + 28 + 4 = 64). The
        /// encoding is handed back through the ref parameter, so the caller can decode later text
        /// with the file's code page.
        /// </summary>
        internal IDBLOCK(BinaryReader br, ref Encoding encoding)
        {
            // One 8-byte buffer is reused for all three strings, and each read overwrites it fully
            // before it is decoded.
            byte[] data = new byte[8];
            br.Read(data, 0, data.Length);
            fileId = Common.getString(data);
            br.Read(data, 0, data.Length);
            formatId = Common.getString(data);
            br.Read(data, 0, data.Length);
            ProgramId = Common.getString(data);
            // Any nonzero byte-order word counts as big endian, so both 1 and 0xFFFF give
            // BIG_ENDIAN.
            byteOrder = (br.ReadUInt16() > 0 ? bravelia.Helpers.BYTEORDER_TYPE.BIG_ENDIAN : bravelia.Helpers.BYTEORDER_TYPE.LITTLE_ENDIAN);
            fpFormat = (FPFormatType)br.ReadUInt16();
            version = br.ReadUInt16();
            codePage = br.ReadUInt16();
            // The encoding is chosen here, before any later text is read, so text that follows
            // uses the file's code page.
            encoding = Encoding.GetEncoding((int)CodePage);

            for (int i = 0; i < 7; i++)
                br.ReadUInt32(); // reserved

            unfinalizedFlags = (UnfinalizedFlagsType)br.ReadUInt16();
            customFlags = (CustomFlagsType)br.ReadUInt16();
        }

        #endregion

        #region IMDFBlock Members

        [System.ComponentModel.Browsable(false)]
        public IMDFBlock Parent { get { return null; } }
        [System.ComponentModel.Browsable(false)]
        public MDFType Type { get { return MDFType.V3; } }
        [System.ComponentModel.Browsable(false)]
        public long BlockSize { get { return 64; } }
        [System.ComponentModel.Category("Data")]
        public string FileID { get { return fileId; } }
        [System.ComponentModel.Category("Data")]
        public string FormatId { get { return formatId; } }
        [System.ComponentModel.Category("Data")]
        public string ProgramId { get { return programID; } set { programID = value; } }
        [System.ComponentModel.Category("Data")]
        public ushort Version { get { return version; } }
        [System.ComponentModel.DisplayName("Code page")]
        [System.ComponentModel.Category("Data")]
        public ushort CodePage { get { return codePage; } }
        [System.ComponentModel.Category("Data")]
        [System.ComponentModel.TypeConverter(typeof(bravelia.Helpers.TCByteOrder))]
        public bravelia.Helpers.BYTEORDER_TYPE ByteOrder { get { return byteOrder; } }
        [System.ComponentModel.Category("Data")]
        [System.ComponentModel.DisplayName("Floating point format")]
        [System.ComponentModel.DefaultValue(FPFormatType.IEEE_754)]
        public FPFormatType FPFormat { get { return fpFormat; } }
        [System.ComponentModel.Category("Data")]
        public UnfinalizedFlagsType UnfinalizedFlags { get { return unfinalizedFlags; } }
        [System.ComponentModel.Category("Data")]
        public CustomFlagsType CustomFlags { get { return customFlags; } }
        [System.ComponentModel.Browsable(false)]
        public string Name { get { return "ID"; } }
        [System.ComponentModel.Browsable(false)]
        public object Tag { get { return tag; } set { tag = value; } }
        /// <summary>
        /// Writes the same 64-byte layout: 24 bytes of strings, 8 bytes of UInt16 fields and 32
        /// zero bytes (24 + 8 + 32 = 64). Unlike the other blocks, it returns 0 rather than its
        /// start position in the stream.
        /// </summary>
        public long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            byte[] dat;
            Common.setStringBytes(out dat, 8, FileID, false);
            bw.Write(dat);
            Common.setStringBytes(out dat, 8, FormatId, false);
            bw.Write(dat);
            Common.setStringBytes(out dat, 8, ProgramId, false);
            bw.Write(dat);
            bw.Write((UInt16)0);    // byte order, currently w/o further differentiation
            bw.Write((UInt16)FPFormat);
            bw.Write(Version);
            bw.Write(CodePage);
            for (int i = 0; i < 4; i++)
                bw.Write((UInt64)0);    // reserved

            return 0;
        }

        #endregion
    }

    /// <summary>
    /// Shared base for the V3 blocks. It holds the parent link, the user tag and the 4-byte header.
    /// Derived blocks either read the header through readData or receive it through the protected
    /// constructor.
    /// </summary>
    public class BLOCKBASE : IMDFBlock
    {
        /// <summary>
        /// parent block
        /// </summary>
        private IMDFBlock parent;
        private long blockSize;
        private string id;
        private object tag;

        protected internal BLOCKBASE() : base() { }
        /// <summary>
        /// The size is cast to ushort, so values above 65535 wrap. For example, 65540 becomes 4.
        /// </summary>
        protected internal BLOCKBASE(string id, int blockSize)
        {
            Id = id;
            BlockSize = (ushort)blockSize;
        }

        #region IMDFBlock Members

        [System.ComponentModel.Browsable(false)]
        public IMDFBlock Parent { get { return parent; } protected internal set { parent = value; } }
        [System.ComponentModel.Browsable(false)]
        public virtual string Name { get { return this.Id; } protected set { } }
        [System.ComponentModel.Browsable(false)]
        public long BlockSize { get { return blockSize; } protected set { blockSize = value; } }
        [System.ComponentModel.Browsable(false)]
        public string Id { get { return id; } private set { id = value; } }
        [System.ComponentModel.Browsable(false)]
        public object Tag { get { return tag; } set { tag = value; } }
        /// <summary>
        /// Must be called with the stream at the start of a block. It consumes exactly 4 bytes and
        /// leaves the stream at the first body byte.
        /// </summary>
        protected void readData(BinaryReader br)
        {
            Id = Encoding.ASCII.GetString(br.ReadBytes(2));
            BlockSize = br.ReadUInt16();
        }

        /// <summary>
        /// Returns the stream position where the header begins, so a caller can store it as a link
        /// to this block. The header takes 4 bytes only when Id is two ASCII characters.
        /// </summary>
        public virtual long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long start = bw.BaseStream.Position;
            bw.Write(Encoding.ASCII.GetBytes(Id));
            bw.Write((UInt16)BlockSize);
            return start;
        }

        public override string ToString()
        {
            return Id;
        }
        #endregion
    }

    /// <summary>
    /// TX - text block
    /// </summary>
    public sealed class TXBLOCK : BLOCKBASE
    {
        private string text;

        /// <summary>
        /// The size is the 4-byte header plus the text bytes plus one terminator. For "abc" that
        /// gives 4 + 3 + 1 = 8, and for null or empty text it gives 5.
        /// </summary>
        internal TXBLOCK(string text) : base("TX", 4 + (string.IsNullOrEmpty(text) ? 0 : Encoding.Default.GetByteCount(text)) + 1)
        {
            this.text = text;
        }

        /// <summary>
        /// Follows a link to a text block somewhere else in the file. A link of 0 gives an empty
        /// text with no header read, so Id stays null and BlockSize stays 0.
        /// </summary>
        internal TXBLOCK(BinaryReader br, long link, Encoding encoding)
        {
            this.text = string.Empty;

            // ignore if empty block
            if (link == 0)
                return;

            // The caller's position is saved so the finally block can restore it. That lets the
            // caller keep reading sequentially after following the link.
            long current = br.BaseStream.Position;
            try
            {
                br.BaseStream.Position = link;
                readData(br);
                // The body length is the block size minus the 4 header bytes. A stored size of 4
                // or less reads no text and leaves Text empty.
                int count = (int)(BlockSize - 4);
                if (count > 0)
                {
                    byte[] data = new byte[count];
                    br.Read(data, 0, count); // Text
                    Text = Common.getEncodedString(data, encoding);
                }
            }
            catch (Exception)
            {
                // ignore if a text block cannot be read
            }
            finally
            {
                // This also runs after a swallowed read error, so a broken text block leaves Text
                // empty without moving the caller's stream.
                br.BaseStream.Position = current;
            }
        }


        public string Text { get { return text; } set { text = value; } }
        /// <summary>
        /// Writes the header, then the text bytes, then the terminator. Keeping BlockSize in step
        /// with Text after it changes is left to the caller.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long start = base.writeBlock(bw);
            if (!string.IsNullOrEmpty(Text))
                bw.Write(Encoding.Default.GetBytes(Text));
            bw.Write('\0');
            return start;
        }

    }

    /// <summary>
    /// CE - extension block
    /// </summary>
    public sealed class CEBLOCK : BLOCKBASE
    {
        private readonly ExtensionType extensionType;

        private DIMType dim;
        private VectorCANType vectorCAN;

        /// <summary>
        /// Reads the header and the extension type, then a body whose layout depends on that type.
        /// For any other type, neither DIM nor VectorCAN is set and the stream stays just after the
        /// type field.
        /// </summary>
        internal CEBLOCK(BinaryReader br) : base()
        {
            readData(br);
            extensionType = (ExtensionType)br.ReadUInt16();
            switch (ExtensionType)
            {
                case ExtensionType.DIM:
                    ushort mod = br.ReadUInt16();
                    uint addr = br.ReadUInt32();
                    byte[] desc = new byte[80];
                    br.Read(desc, 0, desc.Length);
                    byte[] ecuid = new byte[32];
                    br.Read(ecuid, 0, ecuid.Length);
                    // The strings are decoded with the encoding held in
                    // MDFReader.encodingFoundInIDBLOCK, so the identification block must have been
                    // read before this one.
                    DIM = new DIMType(mod, addr, Common.getEncodedString(desc, MDFReader.encodingFoundInIDBLOCK), Common.getEncodedString(ecuid, MDFReader.encodingFoundInIDBLOCK));
                    break;

                case ExtensionType.VectorCAN:
                    uint id = br.ReadUInt32();
                    uint index = br.ReadUInt32();
                    byte[] nampe = new byte[36];
                    br.Read(nampe, 0, nampe.Length);
                    byte[] manu = new byte[36];
                    br.Read(manu, 0, manu.Length);
                    VectorCAN = new VectorCANType(id, index, Common.getEncodedString(nampe, MDFReader.encodingFoundInIDBLOCK), Common.getEncodedString(manu, MDFReader.encodingFoundInIDBLOCK));
                    break;
            }
        }

        /// <summary>
        /// The size 6 here covers only the header and type. writeBlock recomputes the full size
        /// before it writes anything.
        /// </summary>
        public CEBLOCK(DIMType dim) : base("CE", 6)
        {
            extensionType = ExtensionType.DIM;
            DIM = dim;
        }

        public CEBLOCK(VectorCANType vectorCAN) : base("CE", 6)
        {
            extensionType = ExtensionType.VectorCAN;
            VectorCAN = vectorCAN;
        }

        [System.ComponentModel.Category("Data")]
        public ExtensionType ExtensionType { get { return extensionType; } }
        [System.ComponentModel.Category("Data")]
        public override string Name { get { return ExtensionType.ToString(); } }
        [System.ComponentModel.Category("Data")]
        public DIMType DIM { get { return dim; } set { dim = value; } }
        [System.ComponentModel.Category("Data")]
        public VectorCANType VectorCAN { get { return vectorCAN; } set { vectorCAN = value; } }
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // The size is the bare 6 plus the body size. Examples: DIM 6 + 118 = 124, VectorCAN
            // 6 + 80 = 86.
            BlockSize = 6 + (ExtensionType == ExtensionType.DIM ? 6 + 80 + 32 : 8 + 36 + 36);
            // BlockSize has to be set before this call, because the base class writes it into the
            // header.
            long start = base.writeBlock(bw);
            bw.Write((UInt16)ExtensionType);
            byte[] data;
            switch (ExtensionType)
            {
                case ExtensionType.DIM:
                    bw.Write(DIM.Module);
                    bw.Write(DIM.Address);
                    // The field widths 80 and 32, and 36 and 36 for VectorCAN, match the buffers
                    // the reading constructor uses, so a written block reads back with the same
                    // layout.
                    Common.setStringBytes(out data, 80, DIM.Description, true);
                    bw.Write(data);
                    Common.setStringBytes(out data, 32, DIM.ECUId, true);
                    bw.Write(data);
                    break;
                case ExtensionType.VectorCAN:
                    bw.Write(VectorCAN.Id);
                    bw.Write(VectorCAN.Index);
                    Common.setStringBytes(out data, 36, VectorCAN.Message, true);
                    bw.Write(data);
                    Common.setStringBytes(out data, 36, VectorCAN.Sender, true);
                    bw.Write(data);
                    break;
                default:
                    // The header and type have already been written by the time this throws, so
                    // the stream is left holding a partial block.
                    throw new NotSupportedException(ExtensionType.ToString());
            }
            return start;
        }

        [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public sealed class DIMType
        {
            private ushort module;
            private uint address;
            private string description;
            private string ecuId;

            public ushort Module { get { return module; } set { module = value; } }
            public uint Address { get { return address; } set { address = value; } }
            public string Description { get { return description; } set { description = value; } }
            public string ECUId { get { return ecuId; } set { ecuId = value; } }
            public DIMType(ushort module, uint address, string description, string ecuId)
            {
                Module = module;
                Address = address;
                Description = description;
                ECUId = ecuId;
            }
        }

        [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public sealed class VectorCANType
        {
            private uint iD;
            private uint index;
            private string messageName;
            private string senderName;

            public uint Id { get { return iD; } set { iD = value; } }
            public uint Index { get { return index; } set { index = value; } }
            public string Message { get { return messageName; } set { messageName = value; } }
            public string Sender { get { return senderName; } set { senderName = value; } }
            public VectorCANType(uint id, uint index, string message, string sender)
            {
                Id = id;
                Index = index;
                Message = message;
                Sender = sender;
            }
        }
    }

    /// <summary>
    /// CD - channel Dependency
    /// </summary>
    public sealed class CDBLOCK : BLOCKBASE, IDependencyBlock
    {
        private readonly ushort dependencyType;

        private readonly List<DependencyType> dependencies;

        /// <summary>
        /// Reads the header, the dependency type and a UInt16 count n, then n triples of UInt32
        /// links. The links stay unresolved until createDependencies runs.
        /// </summary>
        internal CDBLOCK(BinaryReader br) : base()
        {
            this.dependencies = new List<DependencyType>();
            readData(br);
            dependencyType = br.ReadUInt16();
            ushort n = br.ReadUInt16();
            for (int i = 0; i < n; i++)
                Dependencies.Add(new DependencyType(br.ReadUInt32(), br.ReadUInt32(), br.ReadUInt32()));
        }

        public CDBLOCK() : base("CD", 8)
        {
            this.dependencies = new List<DependencyType>();
        }

        [System.ComponentModel.Category("Data")]
        public ushort DependencyType { get { return dependencyType; } }
        [System.ComponentModel.Category("Data")]
        public List<DependencyType> Dependencies { get { return dependencies; } }
        public override string Name { get { return "Dependency"; } }
        /// <summary>
        /// The fixed 8 bytes are the 4-byte header, the UInt16 type and the UInt16 count. The count
        /// is cast to UInt16, so more than 65535 entries would wrap.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // Sets BlockSize from the fixed 8 bytes. With 3 dependencies, 8 + 3 x 12 = 44.
            this.BlockSize = 8 + this.Dependencies.Count * 3 * 4;
            long start = base.writeBlock(bw);
            bw.Write(this.DependencyType);
            bw.Write((UInt16)this.Dependencies.Count);
            foreach (DependencyType dt in this.Dependencies)
            {
                bw.Write((UInt32)dt.LinkDG);
                bw.Write((UInt32)dt.LinkCG);
                bw.Write((UInt32)dt.LinkCN);
            }

            return start;
        }

        #region IDependencyBlock Members

        /// <summary>
        /// Drops every dependency whose links cannot be mapped to blocks in references. Walking
        /// backwards means RemoveAt only shifts entries that have already been checked, so no entry
        /// is skipped.
        /// </summary>
        void IDependencyBlock.createDependencies(IDictionary<long, IMDFBlock> references)
        {
            for (int i = this.Dependencies.Count - 1; i >= 0; i--)
            {
                if (!this.Dependencies[i].TryMapBlocks(references))
                    this.Dependencies.RemoveAt(i);
            }
        }

        #endregion
    }
}
