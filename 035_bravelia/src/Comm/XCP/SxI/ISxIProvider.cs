using System;

namespace bravelia.Comm.XCP.SxI {
    /// <summary>
    /// Serial transmit Interface Provider
    /// </summary>
    public interface ISxIProvider : IDisposable {

        string Port {
            get;
        }

        /// <summary>
        /// Per the getFrameFromData summary, implementations raise this from inside that call, so
        /// handlers run synchronously on the calling thread.
        /// </summary>
        event EventHandler<SxIEventArgs> SxIDataReceived;

        /// <summary>
        /// The interface also inherits IDisposable, so an implementation has to handle both close()
        /// and Dispose().
        /// </summary>
        bool isAvailable();
        
        /// <summary>
        /// Opens the session.
        /// </summary>
        bool open();

        /// <summary>
        /// Reset your serial Port here
        /// </summary>
        void reset();

        /// <summary>
        /// Close serial communication and dispose your serial port here.
        /// </summary>
        void close();

        /// <summary>
        /// Send raw data
        /// </summary>
        int send(byte[] data);

        /// <summary>
        /// Send with your message protocol
        /// </summary>
        int sendMsg(byte[] data);

        /// <summary>
        /// Raise SxIDataReceived(e) in here
        /// </summary>
        bool getFrameFromData(XCPType type, string source, byte[] data, out XCPFrame frame);
    }
}
