/*
 * Models an MDF 4 source information block, which names an acquisition source by type, bus and
 * flags and keeps its name, path and comment in separate text blocks. The reading constructor
 * collects the three text links, reads the three enum bytes, then resolves the texts. writeBlock
 * writes the non-empty texts after reserved header space, seeks back to write the header, links
 * and fields, and then returns to the end of the texts.
 */
using System;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    public sealed class SIBLOCKV4 : BLOCKBASEV4, IMDFComment
    {
        #region Fields

        string name;
        string path;
        string comment;
        SourceType source;
        BusType bus;
        SourceFlags flags;
        #endregion Fields

        #region Ctors

        internal SIBLOCKV4(BinaryReader br)
        {
            // Path and comment start empty; the text reads below then overwrite them.
            path = comment = string.Empty;
            readHeader(br);

            long nameAdr = 0;
            long pathAdr = 0;
            long commentAdr = 0;
            // this.links 0, 1 and 2 are name, path and comment; any further links are ignored.
            for (int i = 0; i < this.links.Length; i++)
            {
                long address = this.links[i];
                switch (i)
                {
                    case 0:
                        nameAdr = address;
                        break;
                    case 1:
                        pathAdr = address;
                        break;
                    case 2:
                        commentAdr = address;
                        break;
                    default:
                        break;
                }
            }

            Source = (SourceType)br.ReadByte();
            Bus = (BusType)br.ReadByte();
            Flags = (SourceFlags)br.ReadByte();

            Name = new TXBLOCKV4(br, nameAdr).Text;
            Path = new TXBLOCKV4(br, pathAdr).Text;
            Comment = new TXBLOCKV4(br, commentAdr).Text;
        }

        /// <summary>
        /// The block is 56 bytes with 3 links. Name, path and comment are stored as given, so null
        /// arguments stay null.
        /// </summary>
        internal SIBLOCKV4(SourceType source, BusType bus = BusType.NONE, string name = null, string path = null, string comment = null, SourceFlags flags = SourceFlags.None) : base("SI", 56, 3)
        {
            this.path = this.comment = string.Empty;
            Source = source;
            Name = name;
            Path = path;
            Comment = comment;
            Bus = bus;
            Flags = flags;
        }
        #endregion Ctors

        #region Properties

        [DefaultValue("")]
        [Category("Data")]
        public override string Name { get => name; protected set => name = value; }

        [Category("Data")]
        [DefaultValue("")]
        public string Path { get => path; set => path = value; }

        [DefaultValue("")]
        [Category("Data")]
        public string Comment { get => comment; set => comment = value; }

        [DefaultValue(SourceType.OTHER)]
        [Category("Data")]
        public SourceType Source { get => source; set => source = value; }

        [Category("Data")]
        [DefaultValue(BusType.NONE)]
        public BusType Bus { get => bus; set => bus = value; }

        [Category("Data")]
        [DefaultValue(SourceFlags.None)]
        public SourceFlags Flags { get => flags; set => flags = value; }

        #endregion Properties

        #region Methods

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long result = bw.BaseStream.Position;    // block address
            // The header space is reserved so that text blocks written next land after it.
            bw.BaseStream.Position += BlockSize;        // no block header

            long nameLink = 0;
            long pathLink = 0;
            long commentLink = 0;

            // A null or empty text writes no text block and leaves its link at 0.
            if (!string.IsNullOrEmpty(Name))
                nameLink = new TXBLOCKV4(Name, false).writeBlock(bw);

            if (!string.IsNullOrEmpty(Path))
                pathLink = new TXBLOCKV4(Path, false).writeBlock(bw);

            if (!string.IsNullOrEmpty(Comment))
                commentLink = new TXBLOCKV4(Comment, false).writeBlock(bw);

            long posSave = bw.BaseStream.Position;

            bw.BaseStream.Position = result;
            base.writeBlock(bw);              // first block

            if (this.links == null)
            {
                bw.Write(nameLink);
                bw.Write(pathLink);
                bw.Write(commentLink);
            }

            bw.Write((byte)Source);
            bw.Write((byte)Bus);
            bw.Write((byte)Flags);
            // One reserved byte plus a 4-byte zero int follow the three enum bytes, making the
            // data 8 bytes.
            bw.Write((byte)0);
            bw.Write(0);
            // Returns to the end of the text blocks so the next block is written after them.
            bw.BaseStream.Position = posSave;
            return result;
        }
        #endregion Methods
    }
}
