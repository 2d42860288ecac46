using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
namespace bravelia.Comm
{
	/// <summary>
	/// Base for the CAN and LIN frame queues: keeps a bounded list of recent frames, a read
	/// position for unread frames, and an optional CSV log written by a background task.
	/// </summary>
	public abstract class FrameQueue <T> : IDisposable where T : Frame
	{
		/// <summary>
		/// The list may grow to QueueSize + 10000 before trimming, so the oldest frames are dropped
		/// in batches rather than on every add.
		/// </summary>
		private const int QueueSize = 100000;

		protected readonly List<T> mFrames;
		private int mReadIndex = 0;
		
		// logging
		private StreamWriter mSW = null;
		private string mLogFilePath = null;
		private readonly object mLock = new object();
		private readonly IList<T> mFrameLogList = new List<T>();
		private Task mTask;
		
		public abstract string LogFileName { get; }
		public abstract string LogFileCSVHeader { get; }

		public bool IsWritingToFile { get { lock (mLock) { return mSW != null; } } }

		// CTOR
		protected FrameQueue()
		{
			mFrames = new List<T>(QueueSize + 10000);
		}

		public event EventHandler<FrameEventArgs<T>> FrameEnqueued;
		
		protected void addFrame(T frame, ushort channel = 1)
		{
			// Listeners are raised before the lock is taken, so a slow handler does not block
			// readers of the frame list.
			FrameEnqueued?.Invoke(this, new FrameEventArgs<T>(frame, channel));
			
			lock (mFrames)
			{
				// add frame
				mFrames.Add(frame);

				// add to log
				if (mSW != null && FrameEnqueued == null)
				{
					// add frame to buffer for logging if no one responsible for it
					lock (mFrameLogList)
					{
						mFrameLogList.Add(frame);
					}
				}

				// limit count of frames in list
				if (mFrames.Count > QueueSize + 10000)
				{
					// Trims back to QueueSize, e.g. 110001 frames remove 10001; the read index
					// shifts by the same amount and is clamped at zero.
					int cnt = mFrames.Count - QueueSize;
					mFrames.RemoveRange(0, cnt);
					// set read idx acct to removed items
					mReadIndex -= cnt;
					if (mReadIndex < 0)
						mReadIndex = 0;
				}
			}
		}

		private void writeLogThread()
		{
			uint i = 0;
			bool b = true;
			try
			{
				// Only the first character of the path root is used as the drive name, so the
				// free-space check assumes a drive-letter path.
				DriveInfo di = new DriveInfo(Path.GetPathRoot(mLogFilePath).Substring(0, 1));
				
				// The loop ends when closeLogFile sets mSW to null; the buffer is swapped out
				// under its own lock so adders are not held during file writes.
				while (mSW != null)
				{
					// read frames
					IList<T> frames = null;
					lock (mFrameLogList)
					{
						frames = mFrameLogList.ToList();
						mFrameLogList.Clear();
					}

					// write frames to file
					lock (mLock)
					{
						// Once b is false, writing stops for good, but frames keep being drained
						// from the buffer until the file is closed.
						for (int k = 0; b && k < frames.Count; k++)
						{
							try
							{
								// write frame
								mSW.WriteLine(frames[k].toCSV());
								i++;
								// Size and disk checks run every 10000 lines: stop past
								// int.MaxValue bytes in the file or below 500 MB free.
								if (i % 10000 == 0)
								{
									if (mSW.BaseStream.Position > int.MaxValue || (di != null && di.AvailableFreeSpace < 524288000)) // 500 MB
									{
										b = false;
									}
								}
							}
							catch
							{
								b = false;
							}
						}
					}
					
					Thread.Sleep(1);
				}
			}
			catch
			{
			}
		}

		public virtual void clear()
		{
			lock (mFrames)
			{
				mFrames.Clear();
				mReadIndex = 0;
			}
		}

		public T[] getFrames(out int cntFrames)
		{
			lock (mFrames)
			{
				// Marks everything as read, so a later getUnreadFrames returns only frames added
				// after this call.
				mReadIndex = cntFrames = mFrames.Count;
				return mFrames.ToArray();
			}
		}
		
		public T[] getUnreadFrames(out int cntFrames)
		{
			lock (mFrames)
			{
				cntFrames = mFrames.Count;
				// Returns frames from the read index to the end and moves the index to the end.
				int cnt = mReadIndex < 0 ? mFrames.Count : (mFrames.Count - mReadIndex);
				T[] frames = new T[cnt];
				mFrames.CopyTo(mReadIndex, frames, 0, cnt);
				mReadIndex = mFrames.Count;
				return frames;
			}
		}
		
		public void updateFileLogSetting(bool logToFile, string logFilePath)
		{
			lock (mLock)
			{
				// Reopening with the same path, ignoring case, keeps the current file; any other
				// change closes it and, when logging, recreates the file from scratch.
				if (logToFile && mSW != null && mLogFilePath.Equals(logFilePath, StringComparison.OrdinalIgnoreCase))
					return;

				closeLogFile();
				
				if (!logToFile)
					return;

				mLogFilePath = logFilePath;
				try
				{
					// open
					var sw = new StreamWriter(new FileStream(Path.Combine(mLogFilePath, LogFileName), FileMode.Create, FileAccess.Write, FileShare.Read), System.Text.Encoding.UTF8);
					sw.WriteLine(LogFileCSVHeader);

					// clear log frame buffer
					lock (mFrameLogList)
						mFrameLogList.Clear();

					// apply
					mSW = sw;
					// mSW is set before the task starts because the write loop runs only while mSW
					// is non-null.
					mTask = Task.Factory.StartNew(writeLogThread);
				}
				catch
				{
				}
			}
		}

		private void closeLogFile()
		{
			lock (mLock)
			{
				if (mSW == null)
					return;

				StreamWriter sw = mSW;
				// Clearing mSW first lets the writer loop exit; the writer is disposed only after
				// the task has finished.
				mSW = null;
				mTask.Wait();
				sw.Dispose();
			}
		}
		
		// destruction
		public virtual void Dispose()
		{
			closeLogFile();
		}
	}
}
