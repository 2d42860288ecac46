using System;
using System.Globalization;
using System.Text;
using bravelia.Helpers;

namespace bravelia.Comm
{
	/// <summary>
	/// Base of every bus frame (CAN, LIN, J1939, CCP, UDS, DoIP): the payload, the direction and the
	/// time the frame was taken, relative to the process time base.
	/// </summary>
	public abstract class Frame
	{
		public byte[] Data;
		public readonly bool IsMasterFrame;
		public TimeSpan Elapsed { get; protected set; }

		protected Frame(bool isMasterFrame)
		{
			IsMasterFrame = isMasterFrame;
			Elapsed = TimeBase.Elapsed;
		}

		/// <summary>
		/// One line for the CSV log file.
		/// </summary>
		public abstract string toCSV();

		/// <summary>
		/// One tab separated line for the clipboard.
		/// </summary>
		public abstract string toClipboard();

		/// <summary>
		/// Seconds since the time base started, less offset, with the configured decimals.
		/// </summary>
		protected string getTimeStr(double offset = 0)
		{
			return (Elapsed.TotalSeconds - offset).ToString("F" + ASAP2If.Properties.Settings.Default.LogTimeDecimalCount, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// "->" for a frame the master sent, "<-" for a received one.
		/// </summary>
		protected string getRWIndicator() => IsMasterFrame ? "->" : "<-";

		/// <summary>
		/// The payload as hex bytes separated by blanks.
		/// </summary>
		protected string getDataStr() => Data == null ? string.Empty : BitConverter.ToString(Data).Replace('-', ' ');

		/// <summary>
		/// The payload as ASCII; bytes that are not printable and the separator show as '.'.
		/// </summary>
		protected string getDataASCIIStr(char separator)
		{
			var sb = new StringBuilder();
			if (Data != null)
				foreach (var b in Data)
					sb.Append(b < 0x20 || b > 0x7E || b == separator ? '.' : (char)b);
			return sb.ToString();
		}
	}

	public class FrameEventArgs<T> : EventArgs where T : Frame
	{
		public readonly T Frame;
		public readonly ushort Channel;

		public FrameEventArgs(T frame, ushort channel)
		{
			Frame = frame;
			Channel = channel;
		}
	}
}
