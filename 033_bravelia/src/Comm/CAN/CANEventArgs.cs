/*
 * Wraps one CANFrame as EventArgs so frame handlers receive it.
 */
using System;

namespace bravelia.Comm.CAN
{
    public class CANEventArgs : EventArgs
    {
        public readonly CANFrame Frame;

        public CANEventArgs(CANFrame frame) => this.Frame = frame;
    }
}
