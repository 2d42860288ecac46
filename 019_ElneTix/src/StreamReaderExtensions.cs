using System.IO;
using System.Reflection;

namespace ElneTix
{
    /// <summary>
    /// Byte position of a StreamReader in its file: the base stream's position less the bytes
    /// the reader has read ahead and not yet handed out.
    /// </summary>
    public static class StreamReaderExtensions
    {
        private static object Field(StreamReader sr, string name, string otherName)
        {
            const BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
            FieldInfo f = typeof(StreamReader).GetField(name, flags) ?? typeof(StreamReader).GetField(otherName, flags);
            return f?.GetValue(sr);
        }

        public static long GetPosition(this StreamReader sr)
        {
            char[] charBuffer = (char[])Field(sr, "charBuffer", "_charBuffer");
            int charPos = (int)(Field(sr, "charPos", "_charPos") ?? 0);
            int charLen = (int)(Field(sr, "charLen", "_charLen") ?? 0);
            int unread = (charBuffer == null) ? 0 : sr.CurrentEncoding.GetByteCount(charBuffer, charPos, charLen - charPos);
            return sr.BaseStream.Position - unread;
        }

        public static void SetPosition(this StreamReader sr, long position)
        {
            sr.BaseStream.Seek(position, SeekOrigin.Begin);
            sr.DiscardBufferedData();
        }
    }
}
