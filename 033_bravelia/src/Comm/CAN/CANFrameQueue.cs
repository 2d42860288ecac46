/*
 * Keeps one shared queue of CAN frames and remembers the latest frame per bus and ID in a static
 * sorted dictionary, guarded by a lock on that dictionary. An incoming frame may first be passed
 * on as J1939. It is then either dropped by the log settings, or stored in the dictionary and
 * appended to the queue.
 */
using System.Collections.Generic;
using Properties = bravelia.ASAP2If.Properties;

namespace bravelia.Comm.CAN
{
	public sealed class CANFrameQueue : FrameQueue<CANFrame>
	{
		public const string LOG_FILE = "CANLog.csv";
		private static CANFrameQueue mInstance;
		private static SortedDictionary<ulong, CANFrame> mFrameDict = new SortedDictionary<ulong, CANFrame>();
		
		public override string LogFileName => LOG_FILE;
		public override string LogFileCSVHeader => "Time[s];Source;ID;Len;Data;ASCII";

		////////////////////////////////////////////////////////////////////////
		// singelton
		public static CANFrameQueue Instance => mInstance ?? (mInstance = new CANFrameQueue());
		////////////////////////////////////////////////////////////////////////
		
		/// <summary>
		/// Gets the Dictionary of available CANFrames
		/// </summary>
		public SortedDictionary<ulong, CANFrame> FrameDict
		{
			get
			{
				lock (mFrameDict)
				{
					// Returns a copy so callers can enumerate it while receive threads keep
					// writing to the original.
					return new SortedDictionary<ulong, CANFrame>(mFrameDict);
				}
			}
		}

		public void enqueueFrame(CANFrame frame, CANProvider provider)
		{
			// This runs before the log filters, so J1939 forwarding ignores them.
			if (frame.IsExtendedID &&  J1939Frame.getPriority(frame.ID) == 0)
			{
				J1939FrameQueue.Instance.enqueueFrame(new J1939Frame(frame), provider);
			}

			if (!Properties.Settings.Default.CANLogShowCMD && frame.IsMasterFrame)
				return;
			if (!Properties.Settings.Default.CANLogShowRES && !frame.IsMasterFrame)
				return;
			if (Properties.Settings.Default.CANIDFilter?.Count > 0 && !Properties.Settings.Default.CANIDFilter.Contains(frame.ID))
				return;
			
			lock (mFrameDict)
			{
				// The bus goes in the upper 32 bits and the ID in the lower: bus 2 with ID 0x123
				// gives 0x200000123, and a newer frame with the same key replaces the older one.
				ulong uid = provider != null ? ((ulong)provider.UniqueBusID << 32) | frame.ID : (ulong)frame.ID;
				mFrameDict[uid] = frame;
			}
			addFrame(frame, (ushort)(provider?.UniqueBusID ?? 0));
		}
		
		public override void clear()
		{
			base.clear();
			lock (mFrameDict)
			{
				mFrameDict.Clear();
			}
		}
	}
}
