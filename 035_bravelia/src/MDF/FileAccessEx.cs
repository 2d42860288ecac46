using System;
using System.IO;
using bravelia.Helpers;

namespace bravelia.MDF
{
    /// <summary>
    /// Read access to an MDF file: the stream and the binary reader the blocks keep to read their
    /// data later.
    /// </summary>
    internal sealed class FileAccessEx : IDisposable
    {
        private readonly BinaryReader mReader;

        internal FileAccessEx(string path, bool readOnly)
        {
            mReader = new BinaryReader(new FileStream(path, FileMode.Open, readOnly ? FileAccess.Read : FileAccess.ReadWrite, FileShare.Read, Constants.FILE_CACHE));
        }

        internal void Seek(long position) => mReader.BaseStream.Position = position;

        /// <summary>
        /// The reader positioned where the last Seek left it.
        /// </summary>
        internal BinaryReader ReinterpretBytesAsInt() => mReader;

        public void Dispose() => mReader.Dispose();
    }
}
