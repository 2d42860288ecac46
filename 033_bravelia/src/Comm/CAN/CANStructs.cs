using System;
using System.ComponentModel;
using System.Xml.Serialization;

using bravelia.Helpers;

namespace bravelia.Comm.CAN
{
    public enum CANBaudrate
    {
        [Description("Not set")]
        NotSet = 0,
        [Description("10 kBit/s")]
        _10kBit = 10000,
        [Description("20 kBit/s")]
        _20kBit = 20000,
        [Description("50 kBit/s")]
        _50kBit = 50000,
        [Description("100 kBit/s")]
        _100kBit = 100000,
        [Description("125 kBit/s")]
        _125kBit = 125000,
        [Description("250 kBit/s")]
        _250kBit = 250000,
        [Description("500 kBit/s")]
        _500kBit = 500000,
        [Description("800 kBit/s")]
        _800kBit = 800000,
        [Description("1 MBit/s")]
        _1MBit = 1000000,
        [Description("2 MBit/s")]
        _2MBit = 2000000,
        [Description("4 MBit/s")]
        _4MBit = 4000000,
        [Description("5 MBit/s")]
        _5MBit = 5000000,
        [Description("8 MBit/s")]
        _8MBit = 8000000,
        [Description("10 MBit/s")]
        _10MBit = 10000000
    }

    public enum CANFDBaudrate
    {
        [Description("Not used")]
        NotUsed = 0,
        [Description("500 kBit/s")]
        _500kBit = 500000,
        [Description("1 MBit/s")]
        _1MBit = 1000000,
        [Description("2 MBit/s")]
        _2MBit = 2000000,
        [Description("4 MBit/s")]
        _4MBit = 4000000,
        [Description("5 MBit/s")]
        _5MBit = 5000000,
        [Description("8 MBit/s")]
        _8MBit = 8000000,
        [Description("10 MBit/s")]
        _10MBit = 10000000
    }

    /// <summary>
    /// CAN standard type
    /// </summary>
    public enum CANStandard
    {
        /// <summary>
        /// CAN 2.0 A/B e standard
        /// </summary>
        CAN20AB,
        /// <summary>
        /// CAN 2.0A standard
        /// </summary>
        CAN20A,
        /// <summary>
        /// CAN 2.0B standard
        /// </summary>
        CAN20B
    } // enum CANtype

    /// <summary>
    /// CAN20B is 0, so a bitwise test for it is always false; check for the absence of FD instead.
    /// </summary>
    [Flags]
    public enum FrameType
    {
        CAN20B = 0,
        FD = 0x01,
        BRS = 0x02
    }

    /// <summary>
    /// XML-serializable bus settings; DefaultValue marks the values left out of the file.
    /// </summary>
    public class CANConfiguration
    {
        [XmlAttribute]
        [DefaultValue(0)]
        public int Channel;

        /// <summary>
        /// CAN standard: CAN 2.0A, CAN 2.0B or any (default)
        /// </summary>
        [XmlAttribute]
        [DefaultValue(CANStandard.CAN20AB)]
        public CANStandard Mode;

        /// <summary>
        /// CAN bus bitrate
        /// </summary>
        [XmlAttribute]
        [DefaultValue(CANBaudrate.NotSet)]
        public CANBaudrate Baudrate;

        /// <summary>
        /// CAN-FD Baudrate used when transmitting with FrameType.BRS flag, ignored if FDBitRateConfig is set
        /// </summary>
        [XmlAttribute]
        [DefaultValue(CANFDBaudrate.NotUsed)]
        public CANFDBaudrate BaudrateFD = CANFDBaudrate.NotUsed;

        [DefaultValue(0)]
        [XmlAttribute]
        public int HardwareType;

        /// <summary>
        /// Baudrate for CAN-FD
        /// </summary>
        [DefaultValue(null)]
        public BitRateConfig FDBitRateConfig;

        [XmlAttribute]
        [DefaultValue(null)]
        public string BusId;

        #region ELM327
        /// <summary>
        /// COM Port Name
        /// </summary>
        [XmlAttribute]
        [DefaultValue(null)]
        public string COMPort;

        /// <summary>
        /// COM Port Settings (BoudrateBase,Databits,ParityBits,Stopbits)
        /// </summary>
        [XmlAttribute]
        [DefaultValue("9600,8,N,1")]
        public string COMPortConfig = "9600,8,N,1";

        /// <summary>
        /// ELM327 Protocol, default = 6 (ISO 15765, CAN 11bit, 500kBit/s)
        /// </summary>
        [DefaultValue(0)]
        [XmlAttribute]
        public int ELM327Protocol;

        /// <summary>
        /// make sure to open the provider in monitor-only mode, because of side effects
        /// like wrong, inconsistent data send from elm327 to pc (on slower baud rates)
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool ELM327Monitor;

        /// <summary>
        /// Timeout in ms for a single ELM327 Command
        /// </summary>
        [XmlAttribute]
        [DefaultValue(200)]
        public int ELM327CmdTimeout = 200;

        /// <summary>
        /// Timeout in msfor a single Tx operation
        /// </summary>
        [XmlAttribute]
        [DefaultValue(0)]
        public int TxTimeout;
        #endregion //ELM327

        #region Constructors
        public CANConfiguration() { }

        /// <summary>
        /// CAN-2.0b
        /// </summary>
        public CANConfiguration(int channel = 0, CANBaudrate baudrate = CANBaudrate.NotSet, CANFDBaudrate baudrateFD = CANFDBaudrate.NotUsed)
        {
            this.Channel = channel;
            this.Baudrate = baudrate;
            this.BaudrateFD = baudrateFD;
        }

        /// <summary>
        /// CAN-FD
        /// </summary>
        public CANConfiguration(int channel, BitRateConfig cfg)
        {
            this.Channel = channel;
            this.FDBitRateConfig = cfg;
        }

        /// <summary>
        /// ELM327
        /// </summary>
        public CANConfiguration(string comPort, bool monitor = true, int cmdTimeout = 200, int elm327Protocol = 6)
        {
            this.COMPort = comPort;
            this.ELM327Monitor = monitor;
            this.ELM327CmdTimeout = cmdTimeout;
            this.ELM327Protocol = elm327Protocol;
        }
        #endregion

        public string GetBitRateStr()
        {
            if (FDBitRateConfig == null)
            {
                if (BaudrateFD == CANFDBaudrate.NotUsed) return string.Format("{0}", Baudrate);
                else return string.Format("{0} ({1} Arbitration)", BaudrateFD, Baudrate);
            }
            return string.Format("{0} ({1} Arbitration)",
                (double)FDBitRateConfig.Clock / (FDBitRateConfig.Data.Brp * (1 + FDBitRateConfig.Data.TSeg1 + FDBitRateConfig.Data.TSeg2)),
                (double)FDBitRateConfig.Clock / (FDBitRateConfig.Nominal.Brp * (1 + FDBitRateConfig.Nominal.TSeg1 + FDBitRateConfig.Nominal.TSeg2)));
        }

        public sealed class BitRateConfig
        {
            [XmlAttribute]
            [DefaultValue(0)]
            public int Clock;
            public BitRatePar Nominal;
            public BitRatePar Data;
            [XmlAttribute]
            [DefaultValue(false)]
            public bool NonISO;

            public BitRateConfig() { }

            /// <summary>
            /// Copies all fields; Nominal and Data are structs, so the copy does not share them
            /// with src.
            /// </summary>
            public BitRateConfig(BitRateConfig src)
            {
                this.Clock = src.Clock;
                this.NonISO = src.NonISO;
                this.Nominal = src.Nominal;
                this.Data = src.Data;
            }
        }

        public struct BitRatePar
        {
            [XmlAttribute]
            public int Brp;
            [XmlAttribute]
            public int TSeg1;
            [XmlAttribute]
            public int TSeg2;
            [XmlAttribute]
            public int Sjw;
        }

        /// <summary>
        /// Excluded from XML; holds any caller object.
        /// </summary>
        private object mTag;
        [XmlIgnore]
        public object Tag
        {
            get { return mTag; }
            set { mTag = value; }
        }
    }

}
