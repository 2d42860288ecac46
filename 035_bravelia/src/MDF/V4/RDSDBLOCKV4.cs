using System.Text;

namespace bravelia.MDF.V4
{
    public partial class RDSDBLOCKV4
    {
        /// <summary>
        /// A new text block: "MD" for XML metadata, "TX" for plain text; the text is stored as
        /// UTF-8 and written with its zero terminator.
        /// </summary>
        internal RDSDBLOCKV4(string text, bool isMetadata)
            : base(isMetadata ? "MD" : "TX", 24 + Encoding.UTF8.GetByteCount(text ?? string.Empty) + 1, 0)
        {
            _data = Encoding.UTF8.GetBytes(text ?? string.Empty);
        }
    }
}
