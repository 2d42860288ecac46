/*
 * Settings for one LIN channel, stored as XML attributes; BusId and Tag exist only at run time and
 * are not written.
 */
using System.Xml.Serialization;

namespace bravelia.Comm.LIN
{
	public class LINConfiguration
	{
		[XmlAttribute]
		public byte MasterID;
		/// <summary>
		/// DefaultValue only tells XmlSerializer to skip writing the attribute when the field
		/// equals that value; it does not assign the field.
		/// </summary>
		[XmlAttribute]
		[System.ComponentModel.DefaultValue(0)]
		public int Channel;
		[XmlAttribute]
		public ushort Baudrate;
		[XmlAttribute]
		[System.ComponentModel.DefaultValue(LinVersion._2_1)]
		public LinVersion Version;
		[XmlAttribute]
		[System.ComponentModel.DefaultValue(typeof(byte), "8")]
		public byte DLC;
		[XmlAttribute]
		[System.ComponentModel.DefaultValue(ChecksumType.CALC_CHECKSUM)]
		public ChecksumType ChecksumType;
		[XmlAttribute]
		[System.ComponentModel.DefaultValue(0)]
		public int HardwareType;
		
		[XmlIgnore]
		public string BusId;

		private object mTag;
		[XmlIgnore]
		public object Tag
		{
			get => mTag;
			set => mTag = value;
		}
		
		
		public LINConfiguration()
		{
		}
		
		/// <summary>
		/// HardwareType is not a parameter and stays 0; BusId stays null until a provider's open
		/// builds it from the assembly name and Channel + 1.
		/// </summary>
		public LINConfiguration (byte masterId, ushort baudrate, LinVersion version = LinVersion._2_1, byte dlc = 8, ChecksumType checksumType = ChecksumType.CALC_CHECKSUM, int channel = 0)
		{
			this.MasterID = masterId;
			this.Baudrate = baudrate;
			this.Channel = channel;
			this.Version = version;
			this.DLC = dlc;
			this.ChecksumType = checksumType;
		}
	}
}
