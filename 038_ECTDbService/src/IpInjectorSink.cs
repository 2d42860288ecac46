using System.IO;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;

namespace ECTDbService
{
    // Server channel sink between the formatter and the database manager: it hands the caller's
    // address (the transport's IPAddress header, none on an IPC channel) to the call context and
    // passes every message on unchanged.
    class IpInjectorSink : BaseChannelObjectWithProperties, IServerChannelSink
    {
        private readonly IServerChannelSink _nextSink;

        public IpInjectorSink(IServerChannelSink next)
        {
            _nextSink = next;
        }

        public IServerChannelSink NextChannelSink
        {
            get { return _nextSink; }
        }

        public ServerProcessing ProcessMessage(IServerChannelSinkStack sinkStack, IMessage requestMsg, ITransportHeaders requestHeaders, Stream requestStream, out IMessage responseMsg, out ITransportHeaders responseHeaders, out Stream responseStream)
        {
            CallContext.SetData("ClientIPAddress", requestHeaders[CommonTransportKeys.IPAddress]);
            sinkStack.Push(this, null);
            return _nextSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, out responseMsg, out responseHeaders, out responseStream);
        }

        public void AsyncProcessResponse(IServerResponseChannelSinkStack sinkStack, object state, IMessage msg, ITransportHeaders headers, Stream stream)
        {
            sinkStack.AsyncProcessResponse(msg, headers, stream);
        }

        public Stream GetResponseStream(IServerResponseChannelSinkStack sinkStack, object state, IMessage msg, ITransportHeaders headers)
        {
            return null;
        }
    }
}
