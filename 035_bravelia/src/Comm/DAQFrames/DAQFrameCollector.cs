/*
 * Gathers the parts of one multi-frame DAQ record, keyed by each part's first byte, and joins
 * their payloads in ascending key order into one buffer. assemble returns null unless both the
 * part count and the summed payload length match the values given at construction. It empties the
 * collector on every call.
 */
using System.Linq;

namespace bravelia.Comm.DAQFrames
{
	internal sealed class DAQFrameCollector :
		System.Collections.Generic.SortedDictionary<byte, DAQFrameCollector.FramePart>
	{
		private readonly int expectedCount, expectedSize;

		public DAQFrameCollector(int count, int size)
		{
			expectedCount = count;
			expectedSize = size;
		}
		public void addFrame(byte[] data, int offset, int trailer)
		{
			// A part whose first byte was already seen replaces the earlier one.
			this[data[0]] = new FramePart(data, offset, trailer);
		}
		public byte[] assemble()
		{
			try
			{
				if(Count != expectedCount || Values.Sum(x => x.getLength()) != expectedSize)
					return null;

				var i = 0;
				byte[] r = new byte[expectedSize];
				foreach (var x in Values)
				{
					var len = x.getLength();
					System.Buffer.BlockCopy(x.Data, x.Offset, r, i, len);
					i += len;
				}
				return r;
			}
			finally
			{
				Clear();
			}
		}

		internal struct FramePart
		{
			public readonly int Offset;
			public readonly int Trailer;
			public readonly byte[] Data;

			public int getLength() { return Data.Length - Offset - Trailer; }

			internal FramePart(byte[] data, int offset, int trailer)
			{
				Data = data;
				Offset = offset;
				Trailer = trailer;
			}
		}
	}
}
