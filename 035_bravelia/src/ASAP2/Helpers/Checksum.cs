using System.Numerics;
using System;

namespace bravelia.ASAP2.Helpers {
	/// <summary>
	/// Calculate different types of checksums
	/// </summary>
	public static class Checksum {
		#region Lookup tables

		/// <summary>
		/// Lookup table for 16 bit CRC
		/// </summary>
		private static readonly ushort[] crc16Table;

		/// <summary>
		/// CRC32 lookup table
		/// </summary>
		private static readonly uint[] crc32Table;
		#endregion

		#region Constructor
		/// <summary>
		/// Builds the lookup tables using their corresponding initialization functions
		/// </summary>
		static Checksum() {
			// Table-driven reflected CRC-32 (LSB first, polynomial 0xEDB88320), one entry per byte
			// value.
			crc32Table = new uint[256];
			for (uint n = 0; n < crc32Table.Length; n++) {
				uint nCB = n;
				for (int i = 8; i > 0; i--) {
					if ((nCB & 1) == 1)
						nCB = (nCB >> 1) ^ 0xEDB88320;
					else
						nCB >>= 1;
				}
				crc32Table[n] = nCB;
			}
			// http://www.modbustools.com/modbus_crc16.htm
			crc16Table = new ushort[256];
			// Each entry is the CRC of one byte value under reflected polynomial 0xA001, computed
			// bit by bit.
			for (ushort i = 0; i < crc16Table.Length; ++i) {
				ushort nCRC = 0;
				ushort nTmp = i;
				for (byte j = 0; j < 8; ++j) {
					if (((nCRC ^ nTmp) & 1) != 0)
						nCRC = (ushort)((nCRC >> 1) ^ 0xa001);
					else
						nCRC >>= 1;
					nTmp >>= 1;
				}
				crc16Table[i] = nCRC;
			}
		}
		#endregion

		#region Checksum calculations

		/// <summary>
		/// CRC32 version calculation of 32 bit CRC data
		/// </summary>
		/// <param name="data">byte data array</param>
		/// <param name="fromOffset">start index</param>
		/// <param name="length">count of bytes</param>
		public static uint CRC32(byte[] data, int fromOffset, int length) {
			// Initial value and final XOR are all ones. The ASCII input "123456789" gives
			// 0xCBF43926.
			uint nResult = UInt32.MaxValue;
			for (uint i = (uint)fromOffset; i < fromOffset + length; i++)
				nResult = crc32Table[(nResult ^ data[i]) & 0xFF] ^ (nResult >> 8);
			return nResult ^ UInt32.MaxValue;
		}

		/// <summary>
		/// Calculation of 16 bit CRC data
		/// </summary>
		/// <param name="data">byte data array</param>
		/// <param name="fromOffset">start index</param>
		/// <param name="length">count of bytes</param>
		public static ushort CRC16(byte[] data, int fromOffset, int length) {
			// Starts at zero with no final XOR, and is reflected like the table.
			ushort nResult = 0;
			for (int i = fromOffset; i < fromOffset + length; i++)
				nResult = (ushort)(crc16Table[(nResult ^ data[i]) & 0xFF] ^ ((nResult >> 8) & 0xFF));
			return nResult;
		}

		/// <summary>
		/// Calculation of 16 bit CRC-CCITT data
		/// </summary>
		/// <param name="data">byte data array</param>
		/// <param name="fromOffset">start index</param>
		/// <param name="length">count of bytes</param>
		public static ushort CRC16CCITT(byte[] data, int fromOffset, int length) {
			// Starts at 0xFFFF, is processed MSB first, and has no final XOR.
			ushort nResult = 0xFFFF;
			for (int i = fromOffset; i < fromOffset + length; i++) {
				// The byte is moved into the upper half so its bits line up with the register's
				// top bit.
				ushort y = (ushort)(data[i] << 8);
				for (int j = 0; j < 8; j++) {
					if (((nResult ^ y) & 0x8000) > 0)
						nResult = (ushort)((nResult << 1) ^ 0x1021);   // polynome 1021 (x16+x12+x5+1)
					else
						nResult = (ushort)(nResult << 1);
					y <<= 1;
				}
			}
			return nResult;
		}

		/// <summary>
		/// Calculates the checksum of the specified type
		/// </summary>
		/// <param name="type">checksum type</param>
		/// <param name="data">byte data array</param>
		/// <param name="fromOffset">start index</param>
		/// <param name="length">count of bytes</param>
		/// <param name="checksumLen">returns the checksum length</param>
		public static uint buildChecksum(ChecksumType type, byte[] data, int fromOffset, int length, out byte checksumLen) {
			// Defaults to 4 bytes; narrower sums override it. Callers should use only the low
			// checksumLen bytes of the result.
			checksumLen = 4;
			uint nResult;
			switch (type) {
				// The sum wraps modulo the accumulator width, because arithmetic is unchecked by
				// default.
				case ChecksumType.ADD_11: {
						byte nBuffer = 0;
						for (int i = fromOffset; i < fromOffset + length; i++)
							nBuffer += data[i];
						checksumLen = 1;
						nResult = nBuffer;
						break;
					}
				case ChecksumType.ADD_12: {
						ushort nBuffer = 0;
						for (int i = fromOffset; i < fromOffset + length; i++)
							nBuffer += data[i];
						checksumLen = 2;
						nResult = nBuffer;
						break;
					}
				case ChecksumType.ADD_14: {
						uint nBuffer = 0;
						for (int i = fromOffset; i < fromOffset + length; i++)
							nBuffer += data[i];
						nResult = nBuffer;
						break;
					}
				case ChecksumType.ADD_22: {
						ushort nBuffer = 0;
						// BitConverter reads words in the host byte order
						// (BitConverter.IsLittleEndian).
						for (int i = fromOffset; i < fromOffset + length; i += sizeof(UInt16))
							nBuffer += BitConverter.ToUInt16(data, i);
						checksumLen = 2;
						nResult = nBuffer;
						break;
					}
				case ChecksumType.ADD_24: {
						uint nBuffer = 0;
						for (int i = fromOffset; i < fromOffset + length; i += sizeof(UInt16))
							nBuffer += BitConverter.ToUInt16(data, i);
						nResult = nBuffer;
						break;
					}
				case ChecksumType.ADD_44: {
						uint nBuffer = 0;
						for (int i = fromOffset; i < fromOffset + length; i += sizeof(UInt32))
							nBuffer += BitConverter.ToUInt32(data, i);
						nResult = nBuffer;
						break;
					}
				case ChecksumType.CRC_8:
					nResult = 0;
					checksumLen = 1;
					break;
				case ChecksumType.CRC_16:
					nResult = CRC16(data, fromOffset, length);
					checksumLen = 2;
					break;
				case ChecksumType.CRC_2_16:
					nResult = 0;
					checksumLen = 2;
					break;
				case ChecksumType.CRC_16_CITT:
					nResult = CRC16CCITT(data, fromOffset, length);
					checksumLen = 2;
					break;
				case ChecksumType.CRC_32:
					nResult = CRC32(data, fromOffset, length);
					break;
				case ChecksumType.USER_DEFINED:
					nResult = 0;
					break;
				default:
					throw new NotSupportedException(type.ToString());
			}
			return nResult;
		}
		#endregion
	}
}
