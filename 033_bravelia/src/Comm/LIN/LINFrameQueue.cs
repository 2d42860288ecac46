/*
 * Keeps one shared LIN frame queue plus a static dictionary holding the latest frame per bus and
 * ID, guarded by a lock on that dictionary. A frame must pass the show-command, show-response and
 * ID filters from the settings before it is stored and queued. Unlike the CAN queue, no bus number
 * is passed to addFrame.
 */
using Properties = bravelia.ASAP2If.Properties;

namespace bravelia.Comm.LIN
{
	public sealed class LINFrameQueue : FrameQueue<LINFrame>
	{
		private static LINFrameQueue mInstance;
		private static LINFrameDict mFrameDict = new LINFrameDict();

		public override string LogFileName => "LINLog.csv";
		public override string LogFileCSVHeader => "Time[s];Source;ID;Len;Data;ASCII";
		
		//////////////////////////////////////////////////////////////////////////
		// singelton
		public static LINFrameQueue Instance => mInstance ?? (mInstance = new LINFrameQueue());
		//////////////////////////////////////////////////////////////////////////
		public LINFrameDict FrameDict
		{
			get
			{
				// Builds the copy entry by entry under the lock, so the caller can read it without
				// holding the lock.
				LINFrameDict frames = new LINFrameDict();
				lock (mFrameDict)
				{
					using (var enu = mFrameDict.GetEnumerator())
					{
						while (enu.MoveNext())
							frames[enu.Current.Key] = enu.Current.Value;
					}
					return frames;
				}
			}
		}

		public void enqueueFrame(LINFrame frame, LINProvider provider)
		{
			if (!Properties.Settings.Default.LINLogShowCMD && frame.IsMasterFrame)
				return;
			if (!Properties.Settings.Default.LINLogShowRES && !frame.IsMasterFrame)
				return;
			if (Properties.Settings.Default.LINIDFilter?.Count > 0 && !Properties.Settings.Default.LINIDFilter.Contains(frame.ID))
				return;

			lock (mFrameDict)
			{
				// The bus goes in the upper 32 bits and the ID below it: bus 1 with ID 0x3C gives
				// 0x10000003C.
				ulong uid = provider != null ? ((ulong)provider.UniqueBusID << 32) | frame.ID : (ulong)frame.ID;
				mFrameDict[uid] = frame;
			}
			addFrame(frame);
		}

		public override void clear()
		{
			base.clear();
			// This lock is on mFrameDict, the same as in enqueueFrame and FrameDict.
			lock (mFrameDict)
			{
				mFrameDict.Clear();
			}
		}
	}
}
