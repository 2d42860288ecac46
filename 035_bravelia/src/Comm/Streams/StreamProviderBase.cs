/*
 * Base for transports: subclasses implement send and may override enable, reset and close. Dispose
 * frees the received signal before calling close.
 */
using System;
using System.Threading;

namespace bravelia.Comm.Streams
{
    internal abstract class StreamProviderBase : IDisposable
    {
        internal readonly AutoResetEvent ReceivedEvent = new AutoResetEvent(false);
        internal string ExceptionMessage = string.Empty;

        internal abstract int send(byte[] data);
        internal virtual void enable()
        {
            // Clears any stale receive signal when the stream is enabled.
            this.ReceivedEvent.Reset();
        }
        protected virtual void close() {}

        internal virtual void reset() {}
        public virtual void Dispose()
        {
            ReceivedEvent.Dispose();
            close();
        }
    }
}
