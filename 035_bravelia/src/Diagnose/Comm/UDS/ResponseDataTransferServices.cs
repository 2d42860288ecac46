/*
 * Parses the positive replies of the memory, upload/download, data-transfer and routine services
 * on top of RespBase. Each parser reads fixed fields first. Some take their lengths from a format
 * byte's nibbles. Others copy whatever bytes remain into an optional array.
 */
using System;
using System.Collections.Generic;
using bravelia.Helpers;

namespace bravelia.Diagnose.Comm.UDS
{
    public sealed class RespWriteMemoryByAddress : RespBase
    {
        /// <summary>
        /// The high nibble holds the address length in bytes and the low nibble holds the size
        /// length. A format byte of 0x24 gives a two-byte address and a four-byte size.
        /// </summary>
        byte AdrAndSizeLenFormat { get; set; }
        public byte AdrLen => (byte)(this.AdrAndSizeLenFormat >> 4);
        public byte SizeLen => (byte)(this.AdrAndSizeLenFormat & 0b_1111);
        public ulong MemoryAddress { get; private set; }
        public ulong MemorySize { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            this.AdrAndSizeLenFormat = response[offset++];
            // The address must be read before the size, because each read advances the offset.
            this.MemoryAddress = (ulong)Extensions.arrayToNum(response, ref offset, this.AdrLen);
            this.MemorySize = (ulong)Extensions.arrayToNum(response, ref offset, this.SizeLen);

            return true;
        }
    }

    public sealed class RespIdentfier : RespBase
    {
        public ushort Identifier { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // These services carry no sub-function, so the identifier follows directly after the
            // service byte.
            this.Identifier = (ushort)Extensions.arrayToNum(response, ref offset, 2);

            return true;
        }
    }

    public sealed class RespRequestUpDownload : RespBase
    {
        byte LengthFormatIdentifier { get; set; }
        public ulong MaxNumberOfBlockLength { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // Only the high nibble of the format byte is kept, as the byte count of the length. A
            // format byte of 0x20 makes the length two bytes long.
            this.LengthFormatIdentifier = (byte)(response[offset++] >> 4);
            this.MaxNumberOfBlockLength = (ulong)Extensions.arrayToNum(response, ref offset, this.LengthFormatIdentifier);

            return true;
        }
    }

    public sealed class RespTransferData : RespBase
    {
        public byte BlockSequenceCounter { get; private set; }
        public byte[] UploadedData { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // The block sequence counter is always present. The data after it is optional and
            // stays null when absent.
            this.BlockSequenceCounter = response[offset++];
            if (response.Count > offset)
            {
                this.UploadedData = new byte[response.Count - offset];
                response.CopyTo(offset, this.UploadedData, 0, this.UploadedData.Length);
                offset += this.UploadedData.Length;
            }

            return true;
        }
    }

    public sealed class RespRoutineControl : RespSFBase
	{
        public ushort RoutineIdentifier { get; private set; }
        public byte RoutineInfo { get; private set; }
        public byte[] RoutineStatusRecord { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // The two-byte routine identifier is required. The info byte and the status record
            // after it are read only when bytes remain.
            this.RoutineIdentifier = (ushort)Extensions.arrayToNum(response, ref offset, 2);
            if (offset < response.Count)
            {
                this.RoutineInfo = response[offset++];
            }

            if (response.Count > offset)
            {
                this.RoutineStatusRecord = new byte[response.Count - offset];
                response.CopyTo(offset, this.RoutineStatusRecord, 0, this.RoutineStatusRecord.Length);
                offset += this.RoutineStatusRecord.Length;
            }

            return true;
        }
    }
}
