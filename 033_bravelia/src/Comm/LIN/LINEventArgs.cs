/*
 * Carries one received LIN frame to the event handlers.
 */
using System;

namespace bravelia.Comm.LIN
{
	public class LINEventArgs : EventArgs
	{
		public readonly LINFrame Frame;
		
		public LINEventArgs(LINFrame frame)
		{
			Frame = frame;
		}
	}
}
