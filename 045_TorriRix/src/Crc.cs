namespace TorriRix
{
    public static partial class Crc
    {
        /// <summary>CRC-16 CCITT (polynomial 0x1021, initial value 0xFFFF) over the first length bytes.</summary>
        public static int Crc16_CCITT_1021(byte[] buffer, uint length)
        {
            int crc = 0xFFFF;
            for (uint i = 0; i < length && i < buffer.Length; i++)
            {
                crc ^= buffer[i] << 8;
                for (int bit = 0; bit < 8; bit++)
                    crc = (crc & 0x8000) != 0 ? ((crc << 1) ^ 0x1021) & 0xFFFF : (crc << 1) & 0xFFFF;
            }
            return crc;
        }

        /// <summary>CRC-16 CCITT of the first length bytes, handed back as its high (crc1) and low (crc2) byte.</summary>
        public static void Crc16(byte[] buffer, int length, ref byte crc1, ref byte crc2)
        {
            int crc = Crc16_CCITT_1021(buffer, (uint)length);
            crc1 = (byte)(crc >> 8);
            crc2 = (byte)(crc & 0xFF);
        }
    }
}
