/*
 * Routes each frame parsed from received data by its first byte. Event and service frames go to
 * the master, response and error frames are queued for a waiting command, and all other frames are
 * passed on as DAQ frames. waitForResponse joins the queued frames into one reply. An event frame
 * whose second byte is 5 sets the pending-command event, which lets the wait go on past a timeout.
 */
using System.Collections.Generic;
using System.IO.Ports;
using System.Threading;
using bravelia.Comm.Channels;
using bravelia.Comm;
using bravelia.Comm.XCP;

namespace bravelia.Comm.Transport
{
	abstract class XCPTransport : ChannelBase
	{
		readonly AutoResetEvent cmdPendingEvent = new AutoResetEvent(false);
		readonly IList<XCPFrame> responseFrames = new List<XCPFrame>();
		protected readonly XCPMaster Master;
		public readonly bravelia.ASAP2.XCP.XCP_HEADER_LEN HeaderLen;

		protected abstract bool getFrameFromData(XCPType type, string source, byte[] data, out XCPFrame frame);

		internal XCPTransport(XCPMaster master, bravelia.ASAP2.XCP.XCP_HEADER_LEN headerLen)
		{
			Master = master;
			HeaderLen = headerLen;
		}

		internal sealed override void resetState()
		{
			base.resetState();
			cmdPendingEvent.Reset();
			lock (responseFrames)
				responseFrames.Clear();
		}

		internal bool waitForResponse(int timeout, int expectedLength, out List<byte> response)
		{
			response = new List<byte>();
			while (true)
			{
				// A timeout returns false unless the pending-command event was set meanwhile,
				// which restarts the wait.
				if (!responseEvent.WaitOne(timeout))
				{
					// reset due to timeout event
					if (cmdPendingEvent.WaitOne(0))
						continue;
					return false;
				}

				lock (responseFrames)
				{
					try
					{
						foreach (var x in responseFrames)
						{
							// The first frame is kept whole and later ones lose their first byte;
							// an expectedLength of 0 accepts the first frame alone.
							response.AddRange(response.Count <= 0 ? x.Data : System.Linq.Enumerable.Skip(x.Data, 1));
							if (expectedLength == 0)
								return true;
						}
					}
					finally
					{
						responseFrames.Clear();
					}
				}
				// The reply needs expectedLength bytes plus the leading byte; expectedLength 4
				// with 6 bytes gathered keeps 5.
				int e1 = expectedLength + 1;
				if (response.Count >= e1)
				{
					if (response.Count > e1)
						response.RemoveRange(e1, response.Count - e1);
					break;
				}
			}
			return true;
		}

		protected void processReceivedData(string source, byte[] data)
		{
			while (true)
			{
				if (!getFrameFromData(Master.Type, source, data, out var i))
					break;

				XCPFrameQueue.Instance.enqueueFrame(i);
				Master.countReceivedBytes(i.getRawFrameLength());
				// Later iterations pass null, so getFrameFromData is asked for further frames
				// without new data.
				data = null;

				byte pid = i.Data[0];
				switch (pid)
				{
					// evt
					case 0xFD:
						if (i.Data[1] == 5)
							cmdPendingEvent.Set();
						Master.onEventReceived(i);
						continue;
					// serv
					case 0xFC:
						Master.onServiceReceived(i);
						continue;
					// res, err
					case 0xFE:
					case 0xFF:
						lock (responseFrames)
							responseFrames.Add(i);
						responseEvent.Set();
						continue;
					// This break leaves only the switch, and the loop goes on to the next frame.
					default:
						Master.onDAQFrameReceived(i);
						break;
				}
			}
		}

		public override void Dispose()
		{
			cmdPendingEvent.Dispose();
			base.Dispose();
		}
	}
}
