using bravelia.ASAP2If;

namespace bravelia.Comm.CAN
{
    /// <summary>
    /// Bus driver contract; send returns the bytes sent or -1, sendMsg returns the payload length
    /// or 0.
    /// </summary>
    public interface ICANProvider : IFrameProvider<CANEventArgs> 
    {
        int UniqueBusID { get; }

        /// <returns>true = hardware device available, false = not available</returns>
        new bool isAvailable();

        /// <returns>true = success, false = failed</returns>
        new bool open(CANConfiguration config);

        /// <returns>number of bytes sent, -1 on error</returns>
        int send(uint canID, byte[] data, bool sendAsCAN20);
        
        /// <summary>
        /// The default sends an FD frame with bit-rate switching.
        /// </summary>
        int send(uint canID, byte[] data, FrameType type = FrameType.FD | FrameType.BRS);

        /// <param name="maxDLC">messages smaller than max-dlc will be extended with filling byte</param>
        /// <returns>number of bytes sent, 0 on error</returns>
        int sendMsg(uint canID, byte[] data, bool sendAsCAN20 = false, int maxDLC = 0, byte fillbyte = 0);

        void getBusload(out double bitsPerSec, out int msgPerSec);
    }
}
