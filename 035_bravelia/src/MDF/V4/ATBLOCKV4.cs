/*
 * Reads an attachment block from a binary reader. After the shared header, the link list gives the
 * next block and the offsets of three text blocks. Two 16-bit fields follow, and the three texts
 * are then loaded through TXBLOCKV4 at those offsets and exposed as properties shown read-only in
 * a property grid.
 */
using System.IO;
using System.ComponentModel;

namespace bravelia.MDF.V4
{
    public sealed class ATBLOCKV4 : BLOCKBASEV4, IMDFBlock
    {
        internal long nextLink;
        private readonly string fileNameText;
        private readonly string mimeTypeText;
        private string commentText;
        private readonly AttachmentFlags attachmentFlags;
        private readonly ushort creatorIndex;

        internal ATBLOCKV4(BinaryReader br)
        {
            fileNameText = string.Empty;
            mimeTypeText = string.Empty;
            commentText = string.Empty;
            readHeader(br);

            long fileName = 0L, mimeType = 0L, comment = 0L;
            // Links are matched by position. Any link past index 3 is ignored, and if fewer links
            // are present the missing offsets stay 0.
            for (int i = 0; i < links.Length; i++)
            {
                long link = links[i];
                switch (i)
                {
                    case 0: nextLink = link; break;
                    case 1: fileName = link; break;
                    case 2: mimeType = link; break;
                    case 3: comment = link; break;
                    default: break;
                }
            }

            attachmentFlags = (AttachmentFlags)br.ReadUInt16();
            creatorIndex = br.ReadUInt16();
            // Four bytes after the creator index are read and discarded.
            br.ReadUInt32();
            // Each text is built from the reader and its stored offset, so the link values
            // gathered above decide which text lands in which property.
            fileNameText = new TXBLOCKV4(br, fileName).Text;
            mimeTypeText = new TXBLOCKV4(br, mimeType).Text;
            Comment = new TXBLOCKV4(br, comment).Text;
        }

        [Category("Data"), ReadOnly(true)]
        public string Filename { get { return fileNameText; } }

        [Category("Data"), ReadOnly(true)]
        public string MimeType { get { return mimeTypeText; } }

        [Category("Data"), ReadOnly(true)]
        public string Comment { get { return commentText; } set { commentText = value; } }

        [Category("Data"), ReadOnly(true)]
        public AttachmentFlags AttachmentFlags { get { return attachmentFlags; } }

        [Category("Data"), ReadOnly(true)]
        public ushort CreatorIndex { get { return creatorIndex; } }
    }
}
