using bravelia.ASAP2If;
using System;
using System.Collections.Generic;
using System.Threading;

namespace bravelia.Comm.LIN
{
	public abstract partial class LINProvider : FrameProvider<LINFrame, LINEventArgs>, ILINProvider
	{
		/// <summary>
		/// The LIN configuration.
		/// </summary>
		protected LINConfiguration mConfig;

		/// <summary>
		/// Gets a Boolean value indicating whether the connected PEAK can transmit.
		/// </summary>
		public abstract bool isAvailable();

		/// <summary>
		/// Sends data to the LIN bus
		/// </summary>
		/// <param name="id">The LIN ID</param>
		/// <param name="data">The dataframe to send</param>
		public abstract int send(byte id, byte[] data);

		/// <summary>
		/// Ctor.
		/// </summary>
		protected LINProvider() : base(MediaType.LIN)
		{
		}

		public virtual bool open(LINConfiguration config)
		{
			mConfig = config;
			var appname = GetType().Assembly.GetName()?.Name;
			// The bus name is the assembly name, the media type and the 1-based channel, e.g.
			// channel 0 gives suffix 1.
			mConfig.BusId = $"{appname}/{mType}{config.Channel+1}";
			return true;
		}
		
		protected int hasSent(LINFrame frame)
		{
			// Sent frames are always counted, while received ones are counted only when they are
			// not master frames.
			mMsgTransferred++;
			LINFrameQueue.Instance.enqueueFrame(frame, this);
			return frame.Data.Length;
		}

		/// <summary>
		/// Receiving thread that executes in background
		/// Stopped by signaling the cancel event.
		/// </summary>
		protected internal sealed override void ReceiveThread()
		{
			List<LINFrame> framesList = new List<LINFrame>();
			while (true)
			{
				framesList.Clear();
				LINFrame frame;
				// Drains every pending frame before sleeping; each is queued and counted here as
				// it is read.
				while (OnReceive(out frame) == 0 && frame != null)
				{
					LINFrameQueue.Instance.enqueueFrame(frame, this);

					if (!frame.IsMasterFrame)
						mMsgTransferred++;

					framesList.Add(frame);
				}

				if (framesList.Count == 0)
				{
					// Waits 1 ms when idle, which also serves as the stop check.
					if (mCancelEvent.WaitOne(1))
						return;
					continue;
				}

				// notify
				lock (mNotifyFramesList)
				{
					// Hands the batch to NotifyThread under the shared list's lock and wakes it.
					mNotifyFramesList.AddRange(framesList);
					mNotifyEvent.Set();
				}
			}
		}
		
		/// <summary>
		/// Notify thread that notifies frames to registered event handlers
		/// This thread runs in background and is stopped by signaling the cancel event.
		/// </summary>
		protected internal sealed override void NotifyThread()
		{
			List<LINFrame> frames = new List<LINFrame>();
			WaitHandle[] handles = { mCancelEvent, mNotifyEvent };
			int index;
			// WaitAny returns 0 for the cancel event, which ends the loop; index 1 means frames
			// are waiting.
			while((index = WaitHandle.WaitAny(handles)) > 0)
			if (index == 1)
			{
				// copy receive buffer to local frame list
				lock (mNotifyFramesList)
				{
					frames.Clear();
					frames.AddRange(mNotifyFramesList);
					mNotifyFramesList.Clear();
				}
				
				// notify all
				lock (mNotifyHandlerDict)
				{
					List<EventHandler<LINEventArgs>> genericEventHandlers;
					// Handlers registered under key 255 get every frame, before the handlers for
					// that frame's ID.
					mNotifyHandlerDict.TryGetValue(255, out genericEventHandlers);
					List<EventHandler<LINEventArgs>> handlers;
					for (int j = 0; j < frames.Count; j++)
					{
						var frame = frames[j];
						var args = new LINEventArgs(frame);
						// generic handler
						if (genericEventHandlers != null)
						{
							foreach (EventHandler <LINEventArgs> handler in genericEventHandlers)
							{
								try
								{
									handler(this, args);
								}
								catch { }
							}
						}
						// specif handler
						if (mNotifyHandlerDict.TryGetValue(frame.ID, out handlers))
						{
							foreach (EventHandler <LINEventArgs> handler in handlers)
							{
								try
								{
									handler(this, args);
								}
								catch { }
							}
						}
					}
				}
			}			
		}
		
		/// <summary>
		/// Converts a LIN-ID Byte to a readable formated string
		/// </summary>
		/// <param name="id">The LIN-ID</param>
		/// <returns>The formated string (i.e. for 16 => 10)</returns>
		public static string toLINIDString (byte id)
		{
			// Uppercase hex with no padding, e.g. 10 gives "A".
			return id.ToString("X");
		}
		
		/// <summary>
		/// Gets all available hardware for selected media type.
		/// </summary>
		public IEnumerable<object> GetAvilableHardware() => GetAvailableHardware(MediaType.LIN);

		/// <summary>
		/// Before open, the assembly name is shown because no configuration exists yet.
		/// </summary>
		public override string ToString() => mConfig?.BusId ?? GetType().Assembly.GetName()?.Name;
	}
}
