/*
 * A CCP DAQ list. It is built either from its number alone or with the event channel, CAN ID,
 * first PID, length and cycle time passed to the base.
 */
using bravelia.ASAP2;
using bravelia.ASAP2.CCP;

namespace bravelia.Comm
{
    internal sealed class DAQListCCP : DAQList
    {
        internal DAQListCCP(ushort daqNo) : base(daqNo, 0) { }

        internal DAQListCCP(ushort daqNo, ushort eventChannel, uint canId, byte firstPID, byte len, string cycleTime) :
            base(daqNo, eventChannel, 8, len, 7, 1, 1, cycleTime)
        {
            CANId = canId;
            FirstPID = firstPID;
        }
    }
}
