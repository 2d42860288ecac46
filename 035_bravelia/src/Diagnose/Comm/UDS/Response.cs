/*
 * Parses UDS (ISO 14229) response payloads, one class per service, from a byte list and a shared
 * read position that each Initialize advances past the bytes it consumes. RespBase decides whether
 * the reply is positive or negative and takes the service ID. Each subclass calls its base first
 * and reads its own fields only when that returns true, so on a negative reply the service fields
 * keep their defaults. Chains run RespBase, then RespSFBase for the sub-function byte, then the
 * service-specific fields.
 */
using System;
using System.Collections.Generic;
using bravelia.Helpers;

namespace bravelia.Diagnose.Comm.UDS
{
    public class RespBase
    {
        public byte ErrorCode { get; protected set; }
        public SID ServiceID { get; protected set; }

        /// <summary>
        /// A first byte other than 0x7F is a positive reply whose service ID is that byte with bit
        /// 0x40 cleared, e.g. 0x62 becomes 0x22. Otherwise the next two bytes are the service ID
        /// and the error code. The return value tells callers whether to go on parsing.
        /// </summary>
        public virtual bool Initialize(List<byte> response, ref int offset)
        {
            // positive response
            if (response[offset++] != 0x7F)
            {
                // The offset has already moved past the byte, so offset - 1 reads it again.
                this.ServiceID = (SID)(byte)(response[offset - 1] & ~0x40);
                return true;
            }
            // negative response
            this.ServiceID = (SID)response[offset++];
            this.ErrorCode = response[offset++];

            return false;
        }
    }

    public class RespSFBase : RespBase
    {
        public ushort SubFunction { get; protected set;  }

        /// <summary>
        /// Stores the single sub-function byte as it is, with bit 7 kept, in a ushort.
        /// </summary>
        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }
            this.SubFunction = response[offset++];

            return true;
        }
    }

    public class RespDynamicallyDefine : RespSFBase
    {
        public ushort Identifier { get; protected set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // The identifier is read as two bytes after the sub-function.
            this.Identifier = (ushort)Extensions.arrayToNum(response, ref offset, 2);

            return true;
        }
    }

    public sealed class RespData : RespBase
    {
        public byte[] Data { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }
            // Takes every byte that remains, giving an empty array when none do. The offset is
            // left where it was.
            this.Data = new byte[response.Count - offset];
            response.CopyTo(offset, this.Data, 0, this.Data.Length);

            return true;
        }
    }

    public sealed class RespSession : RespSFBase
	{
        public ushort P2ServerMax { get; private set; }
        public uint P2ExServerMax { get; private set; }

        /// <summary>
        /// Both timing values are optional and are read only when bytes remain after the
        /// sub-function.
        /// </summary>
        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            if (response.Count >= offset + 1)
            {
                this.P2ServerMax = (ushort)Extensions.arrayToNum(response, ref offset, 2);
            }

            if (response.Count >= offset + 1)
            {
                // The decoded value is scaled by ten, so a raw 500 is stored as 5000.
                this.P2ExServerMax = ((uint)Extensions.arrayToNum(response, ref offset, 2)) * 10;
            }

            return true;
        }
    }

    public sealed class RespReset : RespSFBase
    {
        public byte PowerDownTime { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // A reply that ends after the sub-function leaves PowerDownTime at zero.
            if (offset < response.Count)
            {
                this.PowerDownTime = response[offset++];
            }

            return true;
        }
    }

    public sealed class RespSecurityAccess : RespSFBase
    {
        public byte[] SecuritySeed { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // When nothing follows the sub-function, SecuritySeed stays null rather than becoming
            // an empty array.
            if (response.Count > offset)
            {
                this.SecuritySeed = new byte[response.Count - offset];
                response.CopyTo(offset, this.SecuritySeed, 0, this.SecuritySeed.Length);
                offset += this.SecuritySeed.Length;
            }

            return true;
        }
    }

    public sealed class RespTimingParameter : RespSFBase
    {
        public byte[] TimingParameters { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }
            this.TimingParameters = new byte[response.Count - offset];
            response.CopyTo(offset, this.TimingParameters, 0, this.TimingParameters.Length);

            return true;
        }
    }

    public sealed class RespResponseOnEvent : RespSFBase
	{
        public ResponseOnEventType EventType => (ResponseOnEventType)this.SubFunction;
        public byte NumberOfIdentifiedEvents { get; private set; }
        public byte EventWindowTime { get; private set; }

        /// <summary>
        /// Returns false for every event type except ReportActivatedEvents, even on a positive
        /// reply. A false result here does not always mean a negative response.
        /// </summary>
        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            if (this.EventType == ResponseOnEventType.ReportActivatedEvents)
            {
                this.NumberOfIdentifiedEvents = response[offset++];
                this.EventWindowTime = response[offset++];
                return true;
            }

            return false;
        }
    }

    public sealed class RespLinkControl : RespSFBase
    {
        public LinkControlType EventType => (LinkControlType)this.SubFunction;
    }

    public sealed class RespDTCCount : RespSFBase
    {
        public DTCStatusMaskType StatusAvailabilityMask { get; private set; }
        public DTCFormatIdentifier FormatIdentifier { get; private set; }
        public ushort Count { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            // The layout is one mask byte, one format byte, then a two-byte count.
            this.StatusAvailabilityMask = (DTCStatusMaskType)response[offset++];
            this.FormatIdentifier = (DTCFormatIdentifier)response[offset++];
            this.Count = (ushort)Extensions.arrayToNum(response, ref offset, 2);

            return true;
        }
    }

    /// <summary>
    /// Holds one DTC record on the wire: a three-byte DTC followed by a status byte, four bytes in
    /// all.
    /// </summary>
    public struct DTCAndStatusRecord
    {
        public uint DTC { get; private set; }
        public DTCStatusMaskType StatusOfDTC { get; private set; }

        internal DTCAndStatusRecord(IList<byte> response, ref int offset)
        {
            // The offset moves past the three DTC bytes, then past the status byte.
            this.DTC = (uint)Extensions.arrayToNum(response, ref offset, 3);
            this.StatusOfDTC = (DTCStatusMaskType)response[offset++];
        }
    }

    public sealed class RespDTCRecords : RespSFBase
    {
        public DTCStatusMaskType StatusAvailabilityMask { get; private set; }
        public DTCAndStatusRecord[] DTCs { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }
            // The records follow one mask byte. Eight bytes after the mask yield two four-byte
            // records.
            this.StatusAvailabilityMask = (DTCStatusMaskType)response[offset++];

            var list = new List<DTCAndStatusRecord>();
            // The loop stops only when the offset reaches the end of the list.
            while (offset < response.Count)
            {
                list.Add(new DTCAndStatusRecord(response, ref offset));
            }
            this.DTCs = list.ToArray();

            return true;
        }
    }

    public sealed class RespDTCSeverityRecords : RespSFBase
    {
        public ushort SeverityDTCs { get; private set; }
        public DTCStatusMaskType StatusAvailabilityMask { get; private set; }
        public DTCAndStatusRecord[] DTCs { get; private set; }

        public override bool Initialize(List<byte> response, ref int offset)
        {
            if (!base.Initialize(response, ref offset))
            {
                return false;
            }

            this.StatusAvailabilityMask = (DTCStatusMaskType)response[offset++];

            var list = new List<DTCAndStatusRecord>();
            while (offset < response.Count)
            {
                // Each record starts with a severity byte and a functional unit byte before the DTC and status.
                offset += 2;
                list.Add(new DTCAndStatusRecord(response, ref offset));
            }
            this.DTCs = list.ToArray();

            return true;
        }
    }

    public sealed class RespControlDTCSetting : RespSFBase
	{
        public DTCSettingType Type => (DTCSettingType)this.SubFunction;
    }
}
