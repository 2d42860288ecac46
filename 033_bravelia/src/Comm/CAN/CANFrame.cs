/*
 * Holds one CAN frame: bus name, a 32-bit ID whose flag bit marks an extended ID, and the payload
 * bytes. The payload can come from a packed ulong, an array, or the first bytes of an array. The
 * CSV line and the tab-separated clipboard line share one formatter, which fills six fields in
 * order: time, bus, address, length, hex data and ASCII data.
 */
using bravelia.ASAP2If;
using System;

namespace bravelia.Comm.CAN
{
	public class CANFrame : Frame
	{
		public string BusID;
		public readonly uint ID;
		public readonly FrameType Type;

		public CANFrame(ref string busID, uint canID, ulong data, byte len, bool isMasterFrame) : base(isMasterFrame)
		{
			BusID = busID;
			ID = canID;
			Data = new byte[len];
			// C# splits the long value in the right order into bytes
			for(int i=0; i < len; i++)
			{
				// The lowest byte goes first: data 0x0102 with len 2 gives {0x02, 0x01}; any byte
				// past the eighth is zero.
				Data[i] = (byte)(data & 0xFF);
				data >>=8;
			}
		}
		
		public CANFrame(ref string busID, uint canID, byte[] data, bool isMasterFrame, FrameType type = FrameType.CAN20B) : base(isMasterFrame)
		{
			BusID = busID;
			ID = canID;
			Type = type;
			Data = data;
		}
		
		public CANFrame(ref string busID, uint canID, byte[] data, byte len, bool isMasterFrame, FrameType type = FrameType.CAN20B) : base(isMasterFrame)
		{
			BusID = busID;
			ID = canID;
			Type = type;
			// A matching length keeps the caller's array; a shorter len copies only the leading
			// bytes, and a len above data.Length makes BlockCopy throw.
			if (len == data.Length)
				Data = data;
			else
			{
				Data = new byte[len];
				System.Buffer.BlockCopy(data, 0, Data, 0, len);
			}
		}
		
		public string Address => $"{getRWIndicator()} {CANProvider.toCANIDString(ID)}";
		
		public uint  RawID => ID & 0x7FFFFFFFu;

		public bool IsExtendedID => (ID & CANProvider.CAN_EXT_FLAG) != 0;

		public override string toCSV()
		{
			return getStringInternal("{0};\"{1}\";\"{2}\";{3};\"{4}\";\"{5}\"", '"');
		}

		public override string toClipboard()
		{
			return getStringInternal("{0}\t{1}\t{2}\t{3}\t{4}\t{5}", '\t');
		}
        
		private string getStringInternal (string format, char seperator)
		{
			return string.Format(format, 
				getTimeStr(), 
				BusID,
				Address, 
				Data.Length, 
				getDataStr(), 
				getDataASCIIStr(seperator));
		}

		public int getRawFrameLength()
		{
			return getRawFrameLength(ID, Data);
		}
        
		public static int getRawFrameLength (uint canID, byte[] data)
		{
			// Standard IDs count 44 plus 8 per data byte, extended IDs 64 plus 8 per byte: a
			// standard frame with 8 bytes gives 44 + 64 = 108.
			return ((canID & CANProvider.CAN_EXT_FLAG) > 0 ? 0x40 : 0x2C) + data.Length * 8;
		}
	}
}
