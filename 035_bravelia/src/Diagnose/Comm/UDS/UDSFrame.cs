/*
 * Wraps one captured UDS message with its CAN ID for display and export. It derives the service,
 * negative-response code and sub-function from the payload, reading it differently for master
 * frames and for replies. toCSV and toClipboard share one seven-column layout and differ only in
 * separators and the escape character.
 */
using System.Text;
using bravelia.Comm;
using bravelia.Comm.CAN;

namespace bravelia.Diagnose.Comm.UDS
{
    public sealed class UDSFrame : Frame
    {
        public uint Len => (uint)this.Data.Length;
        public string Address => $"{this.getRWIndicator()} {CANProvider.toCANIDString(this.ID)}";
        public uint ID { get; private set; }
        /// <summary>
        /// Only replies, never master frames, can be negative, and they are marked by a leading
        /// 0x7F.
        /// </summary>
        public bool IsError => !this.IsMasterFrame && this.Data[0] == 0x7F;
        /// <summary>
        /// Master frames carry the service ID in their first byte. A negative reply carries it in
        /// the second byte. A positive reply has it in the first byte with bit 0x40 cleared.
        /// </summary>
        public SID Service
        {
            get
            {
                byte data;
                if (this.IsMasterFrame)
                {
                    data = this.Data[0];
                }
                else
                {
                    if (this.Data[0] == 0x7F)
                    {
                        data = this.Data[1];
                    }
                    else // pos_resp
                    {
                        data = (byte)(this.Data[0] & ~0x40);
                    }
                }
                return (SID)data;
            }
        }
        public string ServiceStr
        {
            get
            {
                var str = new StringBuilder(this.Service.ToString());
                // The negative-response code name is appended only when a third byte exists to
                // hold it.
                if (this.IsError && this.Data.Length > 2)
                {
                    str.Append($"({(NegRespCode)this.Data[2]})");
                }
                return str.ToString();
            }
        }
        /// <summary>
        /// Returns 0xFF when the service has no sub-function or the frame starts with 0x7F.
        /// Otherwise it returns the second byte with bit 7 cleared, so 0x81 gives 0x01 and
        /// SubfunctionStr "01".
        /// </summary>
        public byte Subfunction
            => !ServiceProperties.HasSubfunction(this.Service) || this.Data[0] == 0x7F ? (byte)0xFF : (byte)(this.Data[1] & ~0x80);
        public string SubfunctionStr
        {
            get
            {
                var sub = this.Subfunction;
                return sub != 0xFF ? sub.ToString("X2") : string.Empty;
            }
        }

        public UDSFrame(uint canId, byte[] data, bool isMasterFrame) : base(isMasterFrame)
        {
            this.ID = canId;
            this.Data = data;
        }

        public override string toCSV() => this.GetFrame("{0};\"{1}\";{2};\"{3}\";{4};\"{5}\";\"{6}\"", '"');

        public override string toClipboard() => this.GetFrame("{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}", '\t');

        /// <summary>
        /// The columns are time, address, length, service, sub-function, hex data and ASCII data.
        /// escChar is passed to the ASCII rendering.
        /// </summary>
        string GetFrame(string strFormat, char escChar)
            => string.Format(strFormat, this.getTimeStr(), this.Address, this.Data.Length, this.ServiceStr, this.SubfunctionStr, this.getDataStr(), this.getDataASCIIStr(escChar));
    }

}
