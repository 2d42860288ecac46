/*
 * Holds one LIN frame: bus name, byte ID and payload, built from an array, a trimmed array or a
 * packed ulong. It formats the frame for CSV or the clipboard in six fields: time, bus, address,
 * length, hex data and ASCII data.
 */
namespace bravelia.Comm.LIN
{
	public sealed class LINFrame : Frame
	{
		public string BusID;
		private readonly byte mID;

		public LINFrame(ref string busID, byte id, byte[] data, bool isMasterFrame) : base(isMasterFrame)
		{
			BusID = busID;
			mID = id;
			Data = data;
		}

		public LINFrame(ref string busID, byte id, byte[] data, byte len, bool isMasterFrame) : base(isMasterFrame)
		{
			BusID = busID;
			mID = id;
			// A matching length keeps the caller's array; a shorter len copies the leading bytes,
			// and a longer one makes BlockCopy throw.
			if (len == data.Length)
				Data = data;
			else
			{
				Data = new byte[len];
				System.Buffer.BlockCopy(data, 0, Data, 0, len);
			}
		}

		public LINFrame(ref string busID, byte id, ulong data, byte len, bool isMasterFrame) : base(isMasterFrame)
		{
			BusID = busID;
			mID = id;
			Data = new byte[len];
			// C# splits the long value in the right order into bytes
			for(int i=0; i < len; i++)
			{
				// The value 0x0A0B0C with len 3 yields {0x0C, 0x0B, 0x0A}.
				Data[i] = (byte)(data & 0xFF);
				data >>= 8;
			}
		}

		public string Address => $"{getRWIndicator()} {LINProvider.toLINIDString(ID)}";

		public byte ID => mID;
		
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
	}
}
