using bravelia.ASAP2If;

namespace bravelia.Comm.LIN
{
    /// <summary>
    /// LIN driver contract; send takes the frame ID and returns bytes sent or -1.
    /// </summary>
    public interface ILINProvider : IFrameProvider<LINEventArgs>
    {
        int UniqueBusID { get; }

        /// <returns>true = hardware device available, false = not available</returns>
        new bool isAvailable();

        /// <returns>true = success, false = failed</returns>
        new bool open(LINConfiguration config);

        /// <returns>number of bytes sent, -1 on error</returns>
        int send(byte id, byte[] data);
    }
}
