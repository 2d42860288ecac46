namespace bravelia.MDF
{
    /// <summary>
    /// Adler-32 checksum (RFC 1950), the trailer of a zlib stream as MDF DZ blocks hold it.
    /// </summary>
    internal sealed class Adler32Computer
    {
        private uint mA = 1, mB;

        public long Checksum => ((long)mB << 16) | mA;

        public void Update(byte[] data, int offset, int count)
        {
            for (int i = offset; i < offset + count; i++)
            {
                mA = (mA + data[i]) % 65521;
                mB = (mB + mA) % 65521;
            }
        }
    }
}
