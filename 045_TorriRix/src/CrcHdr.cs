namespace TorriRix
{
    public static partial class Crc
    {
        /// <summary>Checksum of a programming-file header (HDR/CPT): CRC-16 CCITT of its bytes, as the binary generator stores it.</summary>
        public static ushort Hdr_cpt_checksum(byte[] header) => (ushort)Crc16_CCITT_1021(header, (uint)header.Length);
    }
}
